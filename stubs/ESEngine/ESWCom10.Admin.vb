' Stand-in for the engine's ESWCom10 library, the administration of outer links: one link read, added, changed or
' deleted with the roles (and their departments) that may see it, in the engine stand-in's SQLite store (see ESCommon.vb).
Imports ESCommon

Namespace ESWCom10

    Partial Public Structure CESType_OuterLinkAci
        Public roleName As String
        Public deptIds As String
        Public deptNames As String
    End Structure

    Partial Public Class ESOuterLinkAcl
        Public Sub Add(ByVal aci As CESType_OuterLinkAci)
            Items.Add(aci)
        End Sub
    End Class

    Partial Public Class ESOuterLink
        Inherits EngineObject

        Public Desc As String = "", ClassName As String = ""
        Public ClassId As Integer
        Public CreUid As String = "", CreUName As String = ""
        Public CreTime As Date

        Friend Sub Load(ByVal r As DataRow, ByVal aclRows As DataTable)
            Id = r("id") : Name = r("name") : Url = r("url") : Paras = r("paras") : ClassFullName = r("classFullName")
            ifShow = r("ifShow") <> 0 : ifOpen = r("ifOpen") <> 0 : Desc = r("descr") : ClassId = r("classId")
            ClassName = r("className") : CreUid = CStr(r("creUid")) : CreUName = r("creUName")
            If r("creTime") <> "" Then CreTime = CDate(r("creTime"))
            Acl = New ESOuterLinkAcl
            For Each a As DataRow In aclRows.Select("linkId=" & Id)
                Dim aci As New CESType_OuterLinkAci
                aci.roleId = a("roleId") : aci.roleName = a("roleName") : aci.deptIds = a("deptIds") : aci.deptNames = a("deptNames")
                Acl.Items.Add(aci)
            Next
        End Sub

        ''' <summary>Loads a link by its id (keyType 1).</summary>
        Public Function GetOne(ByVal keyType As Integer, ByVal id As Integer) As Boolean
            If Not InSession() Then Return False
            Dim r As DataRow = Store.Row("select * from es_outerlink where id=@p0", id)
            If r Is Nothing Then Return Fail(24650, "No such link: " & id)
            Load(r, Store.Query("select * from es_outerlinkacl where linkId=@p0", id))
            Return True
        End Function

        Public Function Add() As Boolean
            If Not InSession() Then Return False
            Store.Exec("insert into es_outerlink (name, url) values ('', '')")
            Return Update(Store.Scalar("select max(id) from es_outerlink"))
        End Function

        ''' <summary>Writes the link's fields and its roles over the link id.</summary>
        Public Function Update(ByVal id As Integer) As Boolean
            If Not InSession() Then Return False
            If Store.Exec("update es_outerlink set name=@p0, url=@p1, paras=@p2, classFullName=@p3, ifShow=@p4, ifOpen=@p5, descr=@p6, classId=@p7, className=@p8, creUid=@p9, creUName=@p10, creTime=@p11 where id=@p12",
                          If(Name, ""), If(Url, ""), If(Paras, ""), If(ClassFullName, ""), If(ifShow, 1, 0), If(ifOpen, 1, 0), If(Desc, ""), ClassId, If(ClassName, ""),
                          Val(CreUid), If(CreUName, ""), CreTime.ToString("yyyy-MM-dd HH:mm:ss"), id) = 0 Then Return Fail(24650, "No such link: " & id)
            Me.Id = id
            Store.Exec("delete from es_outerlinkacl where linkId=@p0", id)
            For Each a As CESType_OuterLinkAci In Acl.Items
                Store.Exec("insert into es_outerlinkacl (linkId, roleId, roleName, deptIds, deptNames) values (@p0,@p1,@p2,@p3,@p4)", id, a.roleId, If(a.roleName, ""), If(a.deptIds, ""), If(a.deptNames, ""))
            Next
            Return True
        End Function

        Public Function Delete(ByVal id As Integer) As Boolean
            If Not InSession() Then Return False
            Store.Exec("delete from es_outerlinkacl where linkId=@p0", id)
            Store.Exec("delete from es_outerlink where id=@p0", id)
            Return True
        End Function
    End Class

    Public Class ESOuterLinkClass
        Inherits ESOuterLink
    End Class

End Namespace
