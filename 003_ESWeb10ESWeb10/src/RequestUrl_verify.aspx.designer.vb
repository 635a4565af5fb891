Option Strict On
Option Explicit On

Partial Public Class RequestUrl_verify
End Class
