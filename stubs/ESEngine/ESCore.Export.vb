' Stand-in for the product's COM engine (ESCore): the files that it writes for download – a template's workbook
' (ESTmp.GetTmpFile) and the rows of a query view (ESQry.getTxTFile) – written for real as xlsx (ClosedXML) or text.
Imports ClosedXML.Excel
Imports ESCommon

Namespace ESCore

    Partial Public Class ESTmp
        ''' <summary>
        ''' Writes template rtId as a workbook to path plus "." and ext (ext set to "xlsx"): one worksheet per sheet,
        ''' each field's name beside its cell (left of a one-row table's cell, above a repeating table's column).
        ''' </summary>
        Public Function GetTmpFile(ByVal rtId As String, ByVal path As String, ByVal p3 As String, ByVal p4 As Object, ByVal p5 As Object,
                                   ByRef ext As String, ByVal p7 As Boolean, ByVal p8 As Integer) As Boolean
            If Not InSession() Then Return False
            path = LocalPath(path)
            If Store.Scalar("select count(*) from es_rt where id=@p0", rtId) = 0 Then Return Fail(24630, "No such template: " & rtId)
            Using wb As New XLWorkbook
                For Each sh As DataRow In Store.Query("select no, name from es_rtsheet where rtId=@p0 order by no", rtId).Rows
                    Dim ws As IXLWorksheet = wb.Worksheets.Add(CStr(sh("name")))
                    For Each f As DataRow In Store.Query("select f.name, f.r, f.c, t.style from es_rtfld f join es_rttab t on t.rtId=f.rtId and t.id=f.tabId where f.rtId=@p0 and t.sheet=@p1", rtId, sh("no")).Rows
                        Dim r As Integer = CInt(f("r")), c As Integer = CInt(f("c"))
                        If CInt(f("style")) = 1 Then c = Math.Max(1, c - 1) Else r = Math.Max(1, r - 1)
                        ws.Cell(r, c).Value = CStr(f("name"))
                    Next
                Next
                If wb.Worksheets.Count = 0 Then wb.Worksheets.Add(CStr(Store.Scalar("select name from es_rt where id=@p0", rtId)))
                ext = "xlsx"
                wb.SaveAs(path & "." & ext)
            End Using
            Return True
        End Function
    End Class

    Friend Module ExportPaths
        ''' <summary>A path that the pages give in Windows form (folders split by "\"), in this system's form.</summary>
        Friend Function LocalPath(ByVal path As String) As String
            Return path.Replace("\"c, IO.Path.DirectorySeparatorChar)
        End Function
    End Module

    Partial Public Class ESQry
        ''' <summary>
        ''' Writes the rows of the view that para names ("viewId|id;iPageSize|n;CurrentPageIndex|n;sFilter|..;sGrpFilter|..;
        ''' OrdByFld|..;OrdBy|n", as view.aspx keeps it) into dir: this page or all of them, as text (fileType 1, tab
        ''' separated) or a workbook (xlsx); name gets the file's name.
        ''' </summary>
        Public Function getTxTFile(ByVal para As String, ByVal dir As String, ByVal all As Boolean, ByVal fileType As Integer, ByRef name As String) As Boolean
            If Not InSession() Then Return False
            dir = LocalPath(dir)
            Dim p As New Dictionary(Of String, String)
            For Each kv As String In para.Split(";"c)
                Dim i As Integer = kv.IndexOf("|"c)
                If i > 0 Then p(kv.Substring(0, i)) = kv.Substring(i + 1)
            Next
            Dim v As String = Nothing
            If Not p.TryGetValue("viewId", v) Then Return Fail(24697, "No view to export.")
            Dim rs As IRecordset = GetData(v, If(all, 0, CInt(Val(p("iPageSize")))), If(all, 1, CInt(Val(p("CurrentPageIndex")))), p("sFilter"), p("sGrpFilter"),
                                           False, "", p("OrdByFld"), CInt(Val(p("OrdBy"))), 0, "", 0)
            If rs Is Nothing Then Return False
            name &= If(fileType = 1, ".txt", ".xlsx")
            Dim rows As New List(Of Object())
            ' The view's own columns: those named with "_" (_rcId) the view does not show.
            Dim cols As Integer() = Enumerable.Range(0, rs.FieldCount).Where(Function(i) Not rs.FieldName(i).StartsWith("_")).ToArray()
            rows.Add(cols.Select(Function(i) CObj(rs.FieldName(i))).ToArray())
            While Not rs.EOF
                rows.Add(cols.Select(Function(i) rs.Fields(i)).ToArray())
                rs.moveNext()
            End While
            If fileType = 1 Then
                IO.File.WriteAllLines(dir & name, rows.Select(Function(r) String.Join(vbTab, r.Select(Function(x) If(IsDBNull(x), "", CStr(x))))))
                Return True
            End If
            Using wb As New XLWorkbook
                Dim ws As IXLWorksheet = wb.Worksheets.Add("View " & v)
                For r As Integer = 0 To rows.Count - 1
                    For c As Integer = 0 To rows(r).Length - 1
                        If Not IsDBNull(rows(r)(c)) Then ws.Cell(r + 1, c + 1).Value = rows(r)(c)
                    Next
                Next
                wb.SaveAs(dir & name)
            End Using
            Return True
        End Function
    End Class

End Namespace
