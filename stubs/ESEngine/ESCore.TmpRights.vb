' Stand-in for the engine's ESCore library (see ESCommon.vb): what the template rights page (sys/sysTmpAuth.aspx)
' reads of a template's fields.
Namespace ESCore

    Partial Public Class ESxlFields
        ''' <summary>The i-th field, counted from 1 as the engine's collections are (sysTmpAuth's field tree).</summary>
        Default Public Overloads ReadOnly Property Item(ByVal i As Integer) As ESxlField
            Get
                Return MyBase.Item(i - 1)
            End Get
        End Property
    End Class

End Namespace
