''' <summary>
''' Opens the fingerprint gathering dialog for a calling program and hands back what it gathered.
''' The templates are Base64 strings; both are empty unless the user pressed OK.
''' </summary>
Public Class GatherFpTmpl
    Public Title As String
    Public Message As String
    Public m_sMainFpTemplate As String = ""
    Public m_sSndFpTemplate As String = ""
    Public m_OK As Boolean = False

    ''' <summary>Shows the dialog modally; gives m_OK.</summary>
    Public Function Show() As Boolean
        Using frm As New frmGatherFpTmpl
            frm.Title = Title
            frm.Message = Message
            frm.ShowDialog()
            m_sMainFpTemplate = frm.m_sMainFpTemplate
            m_sSndFpTemplate = frm.m_sSndFpTemplate
            m_OK = frm.m_OK
        End Using
        Return m_OK
    End Function
End Class
