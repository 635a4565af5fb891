''' <summary>
''' COM-visible entry point that hosts the browser dialog. Callers first use LogIn to store the
''' connection details and create the shared settings, then set ServerListXML, then call Show. Show
''' stamps ImmediatelyPath onto the XML root, runs MainFrm modally and returns the form's operation
''' record XML.
''' </summary>
<ComClass(NFS_CUI.ClassId, NFS_CUI.InterfaceId, NFS_CUI.EventsId)> _
Public Class NFS_CUI
    Public Const ClassId As String = "bb96a74d-acfa-4396-92f2-270259bfbb13"
    Public Const InterfaceId As String = "cde291da-0d79-4b32-8fd4-3a897ec1a956"
    Public Const EventsId As String = "668e63e4-9f2e-4e8e-80c9-8a6e42202713"

    Private LoginServer As String
    Private port As Short
    Private sessionId As String
    Private user As String
    Private pwd As String

    Private XML As String
    Private DefaultWorkPath As String
    Public Sub LogIn(ByVal LoginServer As String, ByVal port As Short, ByVal sessionId As String, ByVal user As String, ByVal pwd As String, Optional ByVal userName As String = "")

        Me.LoginServer = LoginServer
        Me.port = port
        Me.sessionId = sessionId
        Me.user = user
        Me.pwd = pwd
        ' The optional user name goes only into the shared settings, not to the form.
        g_oClnSettings = New NFSClnSettings(userName)

    End Sub

    Public WriteOnly Property ServerListXML() As String
        Set(ByVal value As String)
            XML = value
        End Set
    End Property
    Public Function Show(Optional ByVal ImmediatelyPath As String = "") As String
        Dim frm As New MainFrm
        frm.LogIn(LoginServer, port, sessionId, user, pwd)


        Dim m_XmlDoc As New System.Xml.XmlDocument
        ' Throws if ServerListXML was never set, because XML is then Nothing.
        m_XmlDoc.LoadXml(XML)
        m_XmlDoc.DocumentElement.SetAttribute("ImmediatelyPath", ImmediatelyPath)

        frm.ServerListXML = m_XmlDoc.OuterXml
        frm.ShowDialog()
        Dim record As String = frm.OperationRecordXML
        frm.Dispose()
        Return record

    End Function
End Class
