' Stand-in for the engine's ESCore library: the fingerprint check of a form's field, on the users'
' templates in the store (es_fptmp, see ESSa10.Fp.vb).
Imports ESCommon

Namespace ESCore

    ''' <summary>Whose fingerprint a form's field asks for.</summary>
    Public Enum CESEnum_ScopeOfFpMatch
        ''' <summary>The user who acts on the work item (on a new form: the user filling it).</summary>
        FpMatchOwnerAct = 0
        ''' <summary>Any user.</summary>
        FpMatchAll = 1
        ''' <summary>The user that another cell of the form names (login or name).</summary>
        FpMatchSpecValue = 2
    End Enum

    Partial Public Class ESxlField
        ''' <summary>Whose fingerprint the field asks for, as its template sets it.</summary>
        Public ScopeOfFpMatch As CESEnum_ScopeOfFpMatch
        ''' <summary>For FpMatchSpecValue: the id of the field whose cell names the user.</summary>
        Public RtfIdForFpMatch As Integer
        ''' <summary>The field asks for a fingerprint (es_rtfld.fpSign).</summary>
        Public FpSign As Boolean
    End Class

    Partial Public Class ESM

        ''' <summary>
        ''' The users whose fingerprint the field fld asks for, and their templates: two parallel comma lists, the user
        ''' id of each template and the Base64 templates. isNew and wiId say whose the act is (FpMatchOwnerAct), filterVal
        ''' is the value of the cell that names the user (FpMatchSpecValue). Fails when none of them has a template.
        ''' </summary>
        Public Function GetFpTmp(ByVal fld As ESxlField, ByVal isNew As Boolean, ByVal wiId As String, ByVal filterVal As String, ByRef users As String, ByRef fpTmps As String) As Boolean
            If Not InSession() Then Return False
            Dim found As Boolean
            Select Case fld.ScopeOfFpMatch
                Case CESEnum_ScopeOfFpMatch.FpMatchAll
                    found = ESSa10.ESAgent.FpTemplates(fpTmps, users, "u.locked=0")
                Case CESEnum_ScopeOfFpMatch.FpMatchSpecValue
                    found = ESSa10.ESAgent.FpTemplates(fpTmps, users, "u.locked=0 and (u.login=@p0 or u.name=@p0)", If(filterVal, ""))
                Case Else
                    If isNew Then
                        found = ESSa10.ESAgent.FpTemplates(fpTmps, users, "u.id=@p0", UserId)
                    Else
                        found = ESSa10.ESAgent.FpTemplates(fpTmps, users, "u.id=(select userId from es_wi where id=@p0)", Val(wiId))
                    End If
            End Select
            If Not found Then Return Fail(24631, "None of the users whose fingerprint this field asks for has a fingerprint template.")
            Return True
        End Function
    End Class

End Namespace
