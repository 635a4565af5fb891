Namespace inc
    ''' <summary>
    ''' The list helpers under the name some pages import them by; they are PubWeb's.
    ''' </summary>
    Public Class pubfunc
        Inherits PubWeb
    End Class
End Namespace
