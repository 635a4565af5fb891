' Declares a public class with no members, fields or behavior.
Imports Microsoft.VisualBasic
Public Class ESObjects


End Class
