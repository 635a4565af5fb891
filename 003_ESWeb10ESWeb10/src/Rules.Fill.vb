Imports System.Xml

''' <summary>The fill rules of an open workbook's regions.</summary>
Partial Public Class Rules
    Public errNumber As Integer
    Public errDesc As String = ""

    ''' <summary>The fill rules (comma-separated) that the template's regions carry (ts/t/f @rules); the template model holds none yet.</summary>
    Public Shared Sub GetRules(ByRef sRules As String, ByVal cellFields As String, ByVal tsNode As XmlElement)
        For Each f As XmlElement In tsNode.SelectNodes("t/f[@rules]")
            sRules &= If(sRules = "", "", ",") & f.GetAttribute("rules")
        Next
    End Sub

    ''' <summary>Applies fill rules to a region of the book; no template carries any yet, so none can be applied.</summary>
    Public Function Rule_Apply(ByVal useBy As String, ByVal sRules As String, ByVal p3 As Object, ByVal conn As connInfo, ByVal rm As Object,
                               ByVal book As BaseBook, ByRef need1 As Boolean, ByRef needExpand As Boolean, ByVal first As Boolean,
                               ByVal sh As Integer, ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer) As Boolean
        errNumber = 239
        errDesc = "The template model holds no fill rules."
        Return False
    End Function
End Class
