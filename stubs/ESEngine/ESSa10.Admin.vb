' Stand-in for the engine's ESSa10 library, the administration part: departments (with their administrators),
' users by department or role, and roles with their users, kept in the engine stand-in's SQLite store (see ESCommon.vb).
Imports ESCommon

Namespace ESSa10

    Partial Public Structure CESType_FilterUser
        Public roleName As String
        Public roleId As Integer
        Public deptId As Integer
        ''' <summary>Non-zero: the users of deptId's sub-departments too.</summary>
        Public withSubDept As Integer
        Public deptNo As String
    End Structure

    Public Interface _ESHome
        ReadOnly Property AllowOuter As Boolean
    End Interface

    Partial Public Class ESHome
        Implements _ESHome

        Private ReadOnly Property AllowOuter_ As Boolean Implements _ESHome.AllowOuter
            Get
                Return AllowOuter
            End Get
        End Property
    End Class

    Public Interface _ESDept
        ReadOnly Property Id As Integer
        ReadOnly Property superId As Integer
        ReadOnly Property Name As String
    End Interface

    ''' <summary>One department: GetOne (1: by id, 2: by name) loads it, Save adds (Id 0) or updates it.</summary>
    Partial Public Class ESDept
        Implements _ESDept

        Public Id, superId As Integer
        Public Name As String = "", no As String = ""
        Public IsOuter, isOrg As Boolean

        Private ReadOnly Property Id_ As Integer Implements _ESDept.Id
            Get
                Return Id
            End Get
        End Property

        Private ReadOnly Property superId_ As Integer Implements _ESDept.superId
            Get
                Return superId
            End Get
        End Property

        Private ReadOnly Property Name_ As String Implements _ESDept.Name
            Get
                Return Name
            End Get
        End Property

        Friend Sub Load(ByVal r As DataRow)
            Id = r("id") : superId = r("superId") : Name = r("name") : no = r("no")
            IsOuter = r("isOuter") <> 0 : isOrg = r("isOrg") <> 0
        End Sub

        Public Function GetOne(ByVal keyType As Integer, ByVal key As Object) As Boolean
            If Not InSession() Then Return False
            Dim r As DataRow = Store.Row("select * from es_dept where " & If(keyType = 1, "id", "name") & "=@p0", If(keyType = 1, CObj(Val(key)), CStr(key)))
            If r Is Nothing Then Return Fail(24640, "No such department: " & CStr(key))
            Load(r)
            Return True
        End Function

        ''' <summary>False (and the reason in msg) when another department has the name or the number.</summary>
        Public Function checkUnique(ByRef msg As String) As Boolean
            ClearErr()
            If Store.Scalar("select count(*) from es_dept where (name=@p0 or (no=@p1 and no<>'')) and id<>@p2", Name, no, Id) = 0 Then Return True
            msg = "A department with this name or number exists: " & Name
            Return False
        End Function

        Public Function Save(ByVal p1 As Object) As Boolean
            If Not InSession() Then Return False
            If Id = 0 Then
                Store.Exec("insert into es_dept (name, no, superId, isOuter, isOrg) values (@p0,@p1,@p2,@p3,@p4)", Name, no, superId, If(IsOuter, 1, 0), If(isOrg, 1, 0))
                Id = Store.Scalar("select max(id) from es_dept")
            Else
                Store.Exec("update es_dept set name=@p0, no=@p1, superId=@p2, isOuter=@p3, isOrg=@p4 where id=@p5", Name, no, superId, If(IsOuter, 1, 0), If(isOrg, 1, 0), Id)
            End If
            Return True
        End Function

        ''' <summary>Deletes an empty department: one that holds neither sub-departments nor users.</summary>
        Public Function Delete(ByVal deptId As Object) As Boolean
            If Not InSession() Then Return False
            If Store.Scalar("select (select count(*) from es_dept where superId=@p0) + (select count(*) from es_user where deptId=@p0)", Val(deptId)) > 0 Then
                Return Fail(24641, "The department still holds departments or users.")
            End If
            Store.Exec("delete from es_deptadmin where deptId=@p0", Val(deptId))
            Store.Exec("delete from es_dept where id=@p0", Val(deptId))
            Return True
        End Function

        ''' <summary>Deletes each of the departments ids ("1,2,..."); those that cannot go are given back in failIds.</summary>
        Public Function Delete_n(ByVal ids As String, ByRef failIds As String) As Boolean
            Dim fails As New List(Of String)
            For Each id As String In ids.Split(","c)
                If Not Delete(id) Then
                    If errNumber = vbObjectError + 3859 Then Return False
                    fails.Add(id)
                End If
            Next
            ClearErr()
            failIds = String.Join(",", fails)
            Return True
        End Function

        ''' <summary>The names of the department's administrators, joined by commas.</summary>
        Public Function GetAdmin(ByVal deptId As Integer) As String
            If Not InSession() Then Return ""
            Dim l As New List(Of String)
            For Each r As DataRow In Store.Query("select u.name from es_deptadmin a join es_user u on u.id=a.userId where a.deptId=@p0 order by u.id", deptId).Rows
                l.Add(r("name"))
            Next
            Return String.Join(",", l)
        End Function

        ''' <summary>Makes the users named (joined by commas) the department's administrators.</summary>
        Public Function SetAdmin(ByVal names As String, ByVal deptId As Integer) As Boolean
            If Not InSession() Then Return False
            Store.Exec("delete from es_deptadmin where deptId=@p0", deptId)
            For Each n As String In If(names, "").Split(","c)
                If n <> "" Then Store.Exec("insert or ignore into es_deptadmin (deptId, userId) select @p0, id from es_user where name=@p1", deptId, n)
            Next
            Return True
        End Function
    End Class

    ''' <summary>A list of departments.</summary>
    Public Class ESDepts
        Inherits EngineList(Of ESDept)

        Private Function Fill(ByVal where As String, ByVal ParamArray args As Object()) As Boolean
            m_items.Clear()
            ' A connection before sign-in (no session id) reads them too: the account request picks its department.
            If Not String.IsNullOrEmpty(m_state.sesId) AndAlso Not InSession() Then Return False
            ' Each department after its superior: by depth below the top, then superior and id.
            For Each r As DataRow In Store.Query("with recursive lv(deptId, n) as (select id, 0 from es_dept where superId not in (select id from es_dept) union all " &
                                                 "select d.id, lv.n + 1 from es_dept d join lv on d.superId=lv.deptId) " &
                                                 "select es_dept.* from es_dept join lv on lv.deptId=es_dept.id where " & where & " order by lv.n, superId, id", args).Rows
                Dim d As New ESDept
                d.conn(m_state)
                d.Load(r)
                m_items.Add(d)
            Next
            Return True
        End Function

        ''' <summary>
        ''' The departments: mode 1 the outer ones, -1 all, 0 (or False) the inner ones; with rootDeptId, only that
        ''' department and those below it.
        ''' </summary>
        Public Function GetAll(ByVal mode As Integer, ByVal rootDeptId As String) As Boolean
            Dim kind As String = If(mode = 1, "isOuter<>0", If(mode = 0, "isOuter=0", "1=1"))
            If String.IsNullOrEmpty(rootDeptId) Then Return Fill(kind)
            Return Fill(kind & " and id in (with recursive t(id) as (select @p0 union select d.id from es_dept d join t on d.superId=t.id) select id from t)", Val(rootDeptId))
        End Function

        ''' <summary>The departments whose ids ("1,2,...") are given; all of them when ids is empty.</summary>
        Public Function GetAllInDepts(ByVal ids As String, ByVal p2 As Object) As Boolean
            If String.IsNullOrEmpty(ids) Then Return Fill("1=1")
            Return Fill("instr(',' || @p0 || ',', ',' || id || ',') > 0", ids)
        End Function
    End Class

    Public Class ESDeptsClass
        Inherits ESDepts
    End Class

    Partial Public Class ESUser
        Public deptId As Integer
        Public BuiltIn, Locked As Boolean

        ''' <summary>Deletes the users ids ("1,2,..."); built-in users stay and are given back in failIds.</summary>
        Public Function Delete_n(ByVal ids As String, ByRef failIds As String) As Boolean
            If Not InSession() Then Return False
            Dim fails As New List(Of String)
            For Each id As String In ids.Split(","c)
                If Store.Scalar("select count(*) from es_user where id=@p0 and builtIn<>0", Val(id)) > 0 Then fails.Add(id) : Continue For
                For Each t As String In {"es_userrole", "es_deptadmin", "es_tmpacl", "es_tmpdesigner"}
                    Store.Exec("delete from " & t & " where userId=@p0", Val(id))
                Next
                Store.Exec("delete from es_user where id=@p0", Val(id))
            Next
            failIds = String.Join(",", fails)
            Return True
        End Function

        Public Function UnlockUser(ByVal userId As Object) As Boolean
            If Not InSession() Then Return False
            Store.Exec("update es_user set locked=0 where id=@p0", Val(userId))
            Return True
        End Function

        ''' <summary>Clears the password: the account then signs in with an empty one.</summary>
        Public Function ClearPwd(ByVal userId As Object) As Boolean
            If Not InSession() Then Return False
            Store.Exec("update es_user set pwd='', pwdChanged=@p0 where id=@p1", Store.Now(), Val(userId))
            Return True
        End Function
    End Class

    Partial Public Class ESUsers
        Private Const UserSql As String = "select u.*, ifnull(d.name,'') as deptName from es_user u left join es_dept d on d.id=u.deptId where "

        Private Function Fill(ByVal where As String, ByVal ParamArray args As Object()) As Boolean
            m_items.Clear()
            If Not InSession() Then Return False
            For Each r As DataRow In Store.Query(UserSql & where & " order by u.id", args).Rows
                Dim u As New ESUser
                u.conn(m_state)
                u.Load(r)
                m_items.Add(u)
            Next
            Return True
        End Function

        ''' <summary>
        ''' The users that the filter (setFilter) keeps: by manager, role (id or name) and department (id, or number),
        ''' with the departments below it when withSubDept is set. Department 0 is the company: all users.
        ''' </summary>
        Public Function GetAll() As Boolean
            Dim f As CESType_FilterUser = m_filter
            Dim dept As Object = f.deptId
            If Not String.IsNullOrEmpty(f.deptNo) Then dept = If(Store.Scalar("select id from es_dept where no=@p0", f.deptNo), -1)
            Dim w As String = "(@p0 is null or u.mgrId=@p0) and (@p1=0 or u.id in (select userId from es_userrole where roleId=@p1))" &
                " and (ifnull(@p2,'')='' or u.id in (select ur.userId from es_userrole ur join es_role r on r.id=ur.roleId where r.name=@p2))" &
                " and (@p3=0 or u.deptId=@p3"
            If f.withSubDept <> 0 Then w &= " or u.deptId in (with recursive t(id) as (select @p3 union select s.id from es_dept s join t on s.superId=t.id) select id from t)"
            Return Fill(w & ")", If(String.IsNullOrEmpty(f.mgrId), Nothing, CObj(Val(f.mgrId))), f.roleId, f.roleName, dept)
        End Function

        ''' <summary>The users whose ids ("1,2,...") are given.</summary>
        Public Function GetAllInUsers(ByVal ids As String, Optional ByVal p2 As Object = Nothing) As Boolean
            Return Fill("instr(',' || @p0 || ',', ',' || u.id || ',') > 0", If(ids, ""))
        End Function

        ''' <summary>The users of a role (rtId is not used).</summary>
        Public Function GetAllInRole(ByVal roleId As Integer, ByVal rtId As String) As Boolean
            Return Fill("u.id in (select userId from es_userrole where roleId=@p0)", roleId)
        End Function

        ''' <summary>The users who may design templates.</summary>
        Public Function GetAllDesigner(ByVal userId As Object, ByVal p2 As Integer, ByVal p3 As Integer) As Boolean
            Return Fill("u.isDesigner<>0")
        End Function
    End Class

    ''' <summary>One role: GetOne (1: by id, else by name) loads it; SetUsers replaces its users.</summary>
    Public Class ESRole
        Inherits EngineObject

        Public Id As Integer
        Public Name As String = ""
        Public BuiltIn As Boolean

        Friend Sub Load(ByVal r As DataRow)
            Id = r("id") : Name = r("name") : BuiltIn = r("builtIn") <> 0
        End Sub

        Public Function GetOne(ByVal keyType As Integer, ByVal key As Object, ByVal p3 As Boolean) As Boolean
            If Not InSession() Then Return False
            Dim r As DataRow = Store.Row("select * from es_role where " & If(keyType = 1, "id", "name") & "=@p0", If(keyType = 1, CObj(Val(key)), CStr(key)))
            If r Is Nothing Then Return Fail(24642, "No such role: " & CStr(key))
            Load(r)
            Return True
        End Function

        ''' <summary>Makes the users ids ("1,2,...") the users of the role roleId, and no others.</summary>
        Public Function SetUsers(ByVal roleId As Integer, ByVal ids As String) As Boolean
            If Not InSession() Then Return False
            Store.Exec("delete from es_userrole where roleId=@p0", roleId)
            Store.Exec("insert into es_userrole (userId, roleId) select id, @p0 from es_user where instr(',' || @p1 || ',', ',' || id || ',') > 0", roleId, If(ids, ""))
            Return True
        End Function
    End Class

    Public Class ESRoleClass
        Inherits ESRole
    End Class

    ''' <summary>A list of roles.</summary>
    Public Class ESRoles
        Inherits EngineList(Of ESRole)

        Private Function Fill(ByVal where As String, ByVal ParamArray args As Object()) As Boolean
            m_items.Clear()
            If Not InSession() Then Return False
            For Each r As DataRow In Store.Query("select * from es_role where " & where & " order by id", args).Rows
                Dim o As New ESRole
                o.conn(m_state)
                o.Load(r)
                m_items.Add(o)
            Next
            Return True
        End Function

        ''' <summary>All roles; withBuiltIn False leaves the built-in ones out.</summary>
        Public Function GetAll(ByVal withBuiltIn As Boolean) As Boolean
            Return Fill("@p0<>0 or builtIn=0", If(withBuiltIn, 1, 0))
        End Function

        ''' <summary>The roles whose ids ("1,2,...") are given; all roles when ids is empty.</summary>
        Public Function GetAllInRoles(ByVal ids As String, ByVal p2 As Object, ByVal p3 As Boolean) As Boolean
            Return Fill("ifnull(@p0,'')='' or instr(',' || @p0 || ',', ',' || id || ',') > 0", ids)
        End Function

        ''' <summary>The roles of a user.</summary>
        Public Function GetAllofUser(ByVal userId As Integer, ByVal p2 As Boolean) As Boolean
            Return Fill("id in (select roleId from es_userrole where userId=@p0)", userId)
        End Function
    End Class

    Public Class ESRolesClass
        Inherits ESRoles
    End Class

End Namespace

Namespace ESCommon

    Partial Public Structure CESType_LoginState
        ''' <summary>The department that the user administers (0: none).</summary>
        Public ReadOnly Property chargeDeptId As Integer
            Get
                Return If(Store.Scalar("select deptId from es_deptadmin where userId=@p0 order by deptId limit 1", userId), 0)
            End Get
        End Property
    End Structure

End Namespace
