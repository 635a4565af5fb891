' Stand-in for the engine's ESSa10 library: sign-in with a fingerprint, on the users' templates in the
' store (es_fptmp). The press is matched in the browser (ESWeb10/matchFp.aspx); the server hands out the
' templates and signs in the user whose template matched.
Imports ESCommon

Namespace ESSa10

    Partial Public Class ESAgent

        ''' <summary>
        ''' The templates of the users that where selects (an SQL condition on es_user u, with @p0.. for args), in
        ''' two parallel comma lists: the Base64 templates (main, then backup) and the user id of each.
        ''' False when none of them has a template.
        ''' </summary>
        Friend Shared Function FpTemplates(ByRef tmps As String, ByRef userIds As String, ByVal where As String, ByVal ParamArray args As Object()) As Boolean
            Dim t As New List(Of String), ids As New List(Of String)
            For Each r As DataRow In Store.Query("select f.* from es_fptmp f join es_user u on u.id=f.userId where " & where & " order by u.id", args).Rows
                For Each tmp As String In {r("mainTmp"), r("sndTmp")}
                    If tmp = "" Then Continue For
                    t.Add(tmp)
                    ids.Add(CStr(r("userId")))
                Next
            Next
            tmps = String.Join(",", t)
            userIds = String.Join(",", ids)
            Return t.Count > 0
        End Function

        ''' <summary>The user whose template the browser matched: one with templates, and the account uid when given.</summary>
        Private Function FpMatchedUser(ByVal userId As Long, ByVal uid As String) As DataRow
            Return Store.Row("select u.* from es_user u join es_fptmp f on f.userId=u.id where u.id=@p0 and (@p1='' or u.login=@p1)", userId, If(uid, ""))
        End Function

        ''' <summary>
        ''' A wrong password. When it is empty and the account uid (or, with no uid, any account) has templates, the
        ''' answer is esIsNoFingerTemplate with the templates, to be matched against a press of the finger.
        ''' </summary>
        Private Function FpOrFail(ByVal uid As String, ByVal pwd As String, ByRef errCode As CESEnum_LoginErrResult, ByRef tmps As String, ByRef userIds As String) As Boolean
            If pwd = "" AndAlso FpTemplates(tmps, userIds, "(@p0='' or u.login=@p0)", If(uid, "")) Then
                errCode = CESEnum_LoginErrResult.esIsNoFingerTemplate
                Return Fail(24609, "Lay your finger on the reader.")
            End If
            Return Fail(24601, "Wrong user name or password.")
        End Function
    End Class

End Namespace
