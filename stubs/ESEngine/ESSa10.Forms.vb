' Stand-in for the engine's ESSa10 library, the part that the forms' pre-save dialog uses to offer users for a next
' task (appfunc_SelGrid): users by a list of ids, and the users of a role (see ESSa10.vb and es_userrole).
Imports ESCommon

Namespace ESSa10

    Partial Public Class ESUser
        Public deptId As Integer
    End Class

    Partial Public Class ESUsers
        ''' <summary>The users whose ids the comma-separated list holds.</summary>
        Public Function GetAllInUsers(ByVal ids As String) As Boolean
            Return LoadUsers("select u.*, ifnull(d.name,'') as deptName from es_user u left join es_dept d on d.id=u.deptId where ',' || @p0 || ',' like '%,' || u.id || ',%' order by u.id", If(ids, ""))
        End Function

        ''' <summary>The users of role roleId (rtId: the template they are chosen for).</summary>
        Public Function GetAllInRole(ByVal roleId As Integer, ByVal rtId As String) As Boolean
            Return LoadUsers("select u.*, ifnull(d.name,'') as deptName from es_user u join es_userrole r on r.userId=u.id left join es_dept d on d.id=u.deptId where r.roleId=@p0 order by u.id", roleId)
        End Function

        Private Function LoadUsers(ByVal sql As String, ByVal arg As Object) As Boolean
            m_items.Clear()
            If Not InSession() Then Return False
            For Each r As DataRow In Store.Query(sql, arg).Rows
                Dim u As New ESUser
                u.conn(m_state)
                u.Load(r)
                u.deptId = CInt(r("deptId"))
                m_items.Add(u)
            Next
            Return True
        End Function

    End Class

End Namespace
