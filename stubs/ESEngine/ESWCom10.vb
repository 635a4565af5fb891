' Stand-in for the engine's ESWCom10 library: the outer links (user-defined URLs) of the left menu and the roles
' that may see them, read from the engine stand-in's SQLite store (see ESCommon.vb).
Imports ESCommon

Namespace ESWCom10

    Public Structure CESType_OuterLinkAci
        Public roleId As Integer
    End Structure

    ''' <summary>The roles that may see a link; Item is 1-based.</summary>
    Public Class ESOuterLinkAcl
        Friend ReadOnly Items As New List(Of CESType_OuterLinkAci)

        Public Function Count() As Integer
            Return Items.Count
        End Function

        Default Public ReadOnly Property Item(ByVal i As Integer) As CESType_OuterLinkAci
            Get
                Return Items(i - 1)
            End Get
        End Property
    End Class

    Public Class ESOuterLink
        Public Id As Integer
        Public Name As String
        Public Url As String
        Public Paras As String
        Public ClassFullName As String
        Public ifShow As Boolean
        Public ifOpen As Boolean
        Public Acl As New ESOuterLinkAcl
    End Class

    ''' <summary>All outer links with their roles.</summary>
    Public Class ESOuterLinks
        Inherits EngineList(Of ESOuterLink)

        Public Function GetAll() As Boolean
            m_items.Clear()
            If Not InSession() Then Return False
            Dim acl As DataTable = Store.Query("select * from es_outerlinkacl order by roleId")
            For Each r As DataRow In Store.Query("select * from es_outerlink order by classFullName, id").Rows
                Dim l As New ESOuterLink
                l.conn(m_state)
                l.Load(r, acl)
                m_items.Add(l)
            Next
            Return True
        End Function
    End Class

    Public Class ESOuterLinksClass
        Inherits ESOuterLinks
    End Class

End Namespace
