' Engine stand-in: a template field's formula (es_rtfld.formula).
Namespace ESCore
    Partial Public Class ESxlField
        ''' <summary>The formula of the field's cells; "" for none.</summary>
        Public Formula As String = ""
    End Class
End Namespace
