' Stand-in for the engine's ESCore library, the administration of templates: their list, their folders, who may
' do what with them (ACL) and who may design them, kept in the engine stand-in's SQLite store (see ESCommon.vb).
Imports ESCommon

Namespace ESCore

    ''' <summary>One right on a template: for a role (AuthType 0, within DeptIds when given) or a user (AuthType 1).</summary>
    Public Class ESTmpAci
        Public authId, AuthType, RoleId, userId, DeptScope As Integer
        Public roleName As String = "", userName As String = "", DeptIds As String = "", DeptNames As String = ""
        Public c, u, d, r, prt, saveLocal, export, partInProc, fillBySub, fillBySuper, SelfUpd As Boolean
        Public readScope As String = "", fldsEditable As String = "", fldsHidden As String = ""
        Public byFlds As String = "", expSpec As String = "", expDesc As String = ""
    End Class

    ''' <summary>The rights on a template; Item is 1-based.</summary>
    Public Class ESTmpAcl
        Friend ReadOnly Items As New List(Of ESTmpAci)

        Public Function Count() As Integer
            Return Items.Count
        End Function

        Default Public ReadOnly Property Item(ByVal i As Integer) As ESTmpAci
            Get
                Return Items(i - 1)
            End Get
        End Property

        Public Sub Add(ByVal aci As ESTmpAci)
            Items.Add(aci)
        End Sub
    End Class

    Public Structure CESType_TmpDesigner
        Public userName As String
        Public userId As Integer
        Public r, w, Map, dgn As Short
    End Structure

    ''' <summary>The designers of a template, by user name; a name not held gives an empty entry.</summary>
    Public Class ESTmpDesigners
        Friend ReadOnly Items As New List(Of CESType_TmpDesigner)

        Public Function Count() As Integer
            Return Items.Count
        End Function

        Default Public ReadOnly Property Item(ByVal userName As String) As CESType_TmpDesigner
            Get
                Return Items.Find(Function(x) x.userName = userName)
            End Get
        End Property

        Public Sub Add(ByVal designer As CESType_TmpDesigner)
            Items.RemoveAll(Function(x) x.userId = designer.userId)
            Items.Add(designer)
        End Sub
    End Class

    Partial Public Class ESTmp
        Public rtId As String = "", className As String = "", ClassFullName As String = ""
        Public Acl As New ESTmpAcl
        Public ReadOnly designers As New ESTmpDesigners

        Private Shared ReadOnly AciCols As String() = {"authType", "roleId", "userId", "deptScope", "deptIds", "deptNames", "c", "u", "d", "r", "prt", "saveLocal", "export",
            "readScope", "partInProc", "fillBySub", "fillBySuper", "fldsEditable", "fldsHidden", "selfUpd", "byFlds", "expSpec", "expDesc"}

        ''' <summary>Loads the template's rights into Acl.</summary>
        Public Function GetAcl(ByVal rtId As String) As Boolean
            Acl = New ESTmpAcl
            If Not InSession() Then Return False
            For Each x As DataRow In Store.Query("select a.*, ifnull(o.name,'') as roleName, ifnull(u.name,'') as userName from es_tmpacl a left join es_role o on o.id=a.roleId left join es_user u on u.id=a.userId where a.rtId=@p0 order by a.id", rtId).Rows
                Dim a As New ESTmpAci
                a.authId = x("id") : a.AuthType = x("authType") : a.RoleId = x("roleId") : a.userId = x("userId")
                a.roleName = x("roleName") : a.userName = x("userName") : a.DeptScope = x("deptScope")
                a.DeptIds = x("deptIds") : a.DeptNames = x("deptNames")
                a.c = x("c") <> 0 : a.u = x("u") <> 0 : a.d = x("d") <> 0 : a.r = x("r") <> 0 : a.prt = x("prt") <> 0
                a.saveLocal = x("saveLocal") <> 0 : a.export = x("export") <> 0 : a.partInProc = x("partInProc") <> 0
                a.fillBySub = x("fillBySub") <> 0 : a.fillBySuper = x("fillBySuper") <> 0 : a.SelfUpd = x("selfUpd") <> 0
                a.readScope = x("readScope") : a.fldsEditable = x("fldsEditable") : a.fldsHidden = x("fldsHidden")
                a.byFlds = x("byFlds") : a.expSpec = x("expSpec") : a.expDesc = x("expDesc")
                Acl.Add(a)
            Next
            Return True
        End Function

        ''' <summary>Replaces the template's rights with those in Acl.</summary>
        Public Function SetAcl(ByVal rtId As String) As Boolean
            If Not InSession() Then Return False
            Store.Exec("delete from es_tmpacl where rtId=@p0", rtId)
            For Each a As ESTmpAci In Acl.Items
                Store.Exec("insert into es_tmpacl (rtId, " & String.Join(", ", AciCols) & ") values (@p0" & String.Concat(Enumerable.Range(1, AciCols.Length).Select(Function(i) ",@p" & i)) & ")",
                           rtId, a.AuthType, a.RoleId, a.userId, a.DeptScope, a.DeptIds, a.DeptNames, a.c, a.u, a.d, a.r, a.prt, a.saveLocal, a.export,
                           a.readScope, a.partInProc, a.fillBySub, a.fillBySuper, a.fldsEditable, a.fldsHidden, a.SelfUpd, a.byFlds, a.expSpec, a.expDesc)
            Next
            Return True
        End Function

        ''' <summary>Loads the template's designers into designers.</summary>
        Public Function GetDesigners(ByVal rtId As String, ByVal p2 As Object) As Boolean
            designers.Items.Clear()
            If Not InSession() Then Return False
            For Each x As DataRow In Store.Query("select d.*, u.name from es_tmpdesigner d join es_user u on u.id=d.userId where d.rtId=@p0 order by d.userId", rtId).Rows
                Dim g As New CESType_TmpDesigner
                g.userId = x("userId") : g.userName = x("name") : g.r = x("r") : g.w = x("w") : g.Map = x("map") : g.dgn = x("dgn")
                designers.Items.Add(g)
            Next
            Return True
        End Function

        ''' <summary>Replaces the template's designers with those in designers.</summary>
        Public Function SetDesigners(ByVal rtId As String, ByVal p2 As Object) As Boolean
            If Not InSession() Then Return False
            Store.Exec("delete from es_tmpdesigner where rtId=@p0", rtId)
            For Each g As CESType_TmpDesigner In designers.Items
                Store.Exec("insert into es_tmpdesigner (rtId, userId, r, w, map, dgn) values (@p0,@p1,@p2,@p3,@p4,@p5)", rtId, g.userId, g.r, g.w, g.Map, g.dgn)
            Next
            Return True
        End Function
    End Class

    Public Class ESTmpClass_2
        Inherits ESTmp
    End Class

    Public Structure CESType_FilterTmp
        Public userId As String
        Public canFill As Integer
    End Structure

    ''' <summary>The templates: all of them for an administrator (or with no user in the filter), else those the user may use.</summary>
    Public Class ESTmps
        Inherits EngineList(Of ESTmp)

        Private m_filter As CESType_FilterTmp

        Public Sub setFilter(ByVal filter As CESType_FilterTmp)
            m_filter = filter
        End Sub

        Public Function GetAll() As Boolean
            m_items.Clear()
            If Not InSession() Then Return False
            For Each x As DataRow In Store.Query("select t.*, ifnull(p.canDownLoad, 0) as canDownLoad from es_rt t left join es_rtprop p on p.rtId=t.id where ifnull(@p0,'')='' or (select isAdmin from es_user where id=@p0)<>0 or t.id in (select rtId from es_rtacl where userId=@p0) order by t.menuPath, t.name", m_filter.userId).Rows
                Dim t As New ESTmp
                t.conn(m_state)
                t.rtId = x("id") : t.rtName = x("name") : t.ClassFullName = x("menuPath")
                t.className = t.ClassFullName.Split(","c).Last()
                t.Prop.canDownLoad = x("canDownLoad")
                m_items.Add(t)
            Next
            Return True
        End Function
    End Class

    Public Class ESTmpsClass
        Inherits ESTmps
    End Class

    Partial Public Class CESType_TmpClass
        Public superId As Integer
    End Class

    Partial Public Class ESTmpClass
        Public Function GetAll() As Boolean
            Return GetAll(0, False)
        End Function
    End Class

    Public Class ESTmpClassClass
        Inherits ESTmpClass
    End Class

    Public Class ESxlTablesClass
        Inherits ESxlTables
    End Class

End Namespace
