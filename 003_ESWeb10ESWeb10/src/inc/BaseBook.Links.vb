Namespace inc
    Partial Public Class BaseBook
        ''' <summary>The book as a page that follows a link reads it (openLink): no calculator, rules or formats are set up.</summary>
        Public Sub New(ByVal thisConn As connInfo, ByVal data As BookData, ByVal withCalc As Boolean, ByVal rules As Object, ByVal withFormat As Boolean)
            Me.New(thisConn, data)
        End Sub
    End Class
End Namespace
