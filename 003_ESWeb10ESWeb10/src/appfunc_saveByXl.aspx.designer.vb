Option Strict On
Option Explicit On


Partial Public Class Appfunc_saveByXl
End Class
