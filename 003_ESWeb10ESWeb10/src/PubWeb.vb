Imports System.Runtime.InteropServices

''' <summary>
''' General helpers of the web pages: releasing engine objects, message texts with {0}
''' placeholders, delimited lists, cell properties and the chart folder.
''' </summary>
Partial Public Class PubWeb
    ''' <summary>Releases an engine object: a COM object is released, a disposable one disposed.</summary>
    Public Shared Sub ReleaseComObject(ByVal obj As Object)
        If obj Is Nothing Then Return
        If Marshal.IsComObject(obj) Then
            Marshal.ReleaseComObject(obj)
        ElseIf TypeOf obj Is IDisposable Then
            CType(obj, IDisposable).Dispose()
        End If
    End Sub

    ''' <summary>Fills the {0}, {1} ... placeholders of a resource text.</summary>
    Public Shared Function rmFunc(ByVal fmt As String, ByVal ParamArray args() As Object) As String
        Dim s As String = If(fmt, "")
        For i As Integer = 0 To args.Length - 1
            s = s.Replace("{" & i & "}", CStr(args(i)))
        Next
        Return s
    End Function

    ''' <summary>An XPath string literal for any text, using concat() when it holds both quote kinds.</summary>
    Public Shared Function XPathLiteral(ByVal s As String) As String
        If s.IndexOf("'") < 0 Then Return "'" & s & "'"
        If s.IndexOf("""") < 0 Then Return """" & s & """"
        Return "concat('" & s.Replace("'", "',""'"",'") & "')"
    End Function

    ''' <summary>True when item is one of the sep-separated entries of list.</summary>
    Public Shared Function f_itemExists(ByVal item As String, ByVal list As String, ByVal sep As String) As Boolean
        If list Is Nothing OrElse item Is Nothing Then Return False
        Return Array.IndexOf(Split(list, sep), item) >= 0
    End Function

    ''' <summary>Appends item to the sep-separated list; with unique, an item already there is not added again.</summary>
    Public Shared Sub f_appItemToList(ByVal item As String, ByRef list As String, ByVal sep As String, Optional ByVal unique As Boolean = False)
        If unique AndAlso f_itemExists(item, list, sep) Then Return
        list = If(String.IsNullOrEmpty(list), item, list & sep & item)
    End Sub

    ''' <summary>A cell property, or defaultV when the cell has none.</summary>
    Public Shared Function getProp(ByVal h As Hashtable, ByVal key As String, ByVal defaultV As Object) As Object
        If h IsNot Nothing AndAlso h.ContainsKey(key) Then Return h(key)
        Return defaultV
    End Function

    ''' <summary>Sets a cell property, adding it when the cell has none.</summary>
    Public Shared Sub appendProp(ByVal h As Hashtable, ByVal key As String, ByVal v As Object)
        h(key) = v
    End Sub

    ''' <summary>
    ''' The css class of a row height: "h" and the height in whole points, e.g. 15.75 gives "h16";
    ''' with isStd, "std".
    ''' </summary>
    Public Shared Function GetCssClsHeightName(ByVal height As String, ByVal isStd As Boolean) As String
        If isStd Then Return "std"
        Return "h" & CInt(Math.Round(Val(height)))
    End Function

    ''' <summary>Splits a cell address such as "B3" into its column (2) and row (3).</summary>
    Public Shared Sub CellInterpreter(ByVal cell As String, ByRef colNo As Integer, ByRef rowNo As Integer)
        Dim i As Integer = 0
        colNo = 0
        cell = UCase(Trim(cell))
        Do While i < cell.Length AndAlso Char.IsLetter(cell(i))
            colNo = colNo * 26 + (AscW(cell(i)) - AscW("A"c) + 1)
            i += 1
        Loop
        rowNo = CInt(Val(cell.Substring(i)))
    End Sub

    ''' <summary>Deletes the files of a work folder (charts, pictures and local data of old sessions) that are older than a day.</summary>
    Public Shared Sub DeleteOldFileInDir(ByVal path As String)
        If Not IO.Directory.Exists(path) Then Return
        For Each f As String In IO.Directory.GetFiles(path)
            Try
                If IO.File.GetLastWriteTime(f) < Now.AddDays(-1) Then IO.File.Delete(f)
            Catch ex As IO.IOException
            End Try
        Next
    End Sub
End Class
