' Serves a request for a block of spreadsheet rows and returns them as JSON. Page_Init takes the
' per-session book table. Page_Load reads the book key, sheet index, first row and row count from
' the query string, slices that sheet's row list and renders it. MakeHtmlMain turns each row into
' a table row whose class, visibility and content follow the sheet's hidden-row,
' non-standard-height and hidden-column tables, and MakeHtmlLeft, only when header=1, renders a
' matching column of row-number headers. Any error caught on the way is stored through pushErr,
' and the reply carries either the HTML pieces or the error number and message.
Imports ESBasic
Imports ESBasic.Helpers
Imports ESCal.Defines
Imports ESCore
Imports ESEnum
Imports ESWeb10.CellsHelper
Imports ESWeb10.ESWeb10.inc

Public Class RequestUrl_getRows1
    Inherits ESBasePage
    ''' <summary>
    ''' errNumber stays 0 unless pushErr runs; Page_Load uses it to choose between the HTML reply
    ''' and the error reply.
    ''' </summary>
    Private errNumber As Integer = 0
    Private errDesc As String = "unknow error"
    Private thisBookKey As String
    Private mhBookDatas As Hashtable
    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' Read in Init so the book table is ready when Page_Load indexes it by the k query value.
        mhBookDatas = Session("bookDatas")
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim OutParam As Hashtable
        Dim arr As ArrayList
        Dim sOutToc As String = ""
        Dim sOutLeft As String = ""
        Dim bHeader As Boolean = False
        Dim lBeginAbs As Long, lN As Long
        Dim sheetNo As Integer
        Try
            ' With no connection in session, the raised error is caught below and sent back as an
            ' error reply instead of HTML.
            If Session("conn") Is Nothing Then
                Err.Raise(-35, , mRm.GetString("S00272"))
            End If
            thisBookKey = Me.Request.QueryString("k")
            ' Query values are converted implicitly; a non-numeric value throws and is reported
            ' through the generic catch as -41.
            sheetNo = Me.Request.QueryString("sheetNo")
            lBeginAbs = Me.Request.QueryString("begin")
            lN = Me.Request.QueryString("n")
            ' Only the exact value "1" turns on the row-header column.
            bHeader = Me.Request.QueryString("header") = "1"
            With mhBookDatas(thisBookKey)
                    ' Rows begin to begin+n-1 of the sheet are taken, e.g. begin=20 and n=10 give
                    ' rows 20 to 29; a range past the end of the list throws, and that comes back
                    ' as error -41.
                    arr = .ArrV(sheetNo).GetRange(lBeginAbs, lN)
                    ' The hidden-row, non-standard-row and hidden-column tables are per sheet and
                    ' keyed by absolute index, so lBeginAbs is passed to let each slice row be
                    ' looked up by its absolute number.
                    Me.MakeHtmlMain(sOutToc, arr, lBeginAbs, sheetNo, .rowsHidden(sheetNo), .rowsNotstd(sheetNo), CInt(.rowsStd(sheetNo)), .colsHidden(sheetNo))
                    If bHeader Then
                        Me.MakeHtmlLeft(sOutLeft, arr, lBeginAbs, .rowsHidden(sheetNo), .rowsNotstd(sheetNo), .rowsStd(sheetNo))
                    End If
            End With
        Catch ex As Runtime.InteropServices.COMException
            ' COM errors keep their own code, and the message is prefixed with the declaring type
            ' and method that threw.
            pushErr(ex.ErrorCode, ex.TargetSite.DeclaringType.FullName & "." & ex.TargetSite.Name & ": " & ex.Message)
        Catch ex As Exception
            pushErr(-41, ex.Message)
        End Try
        OutParam = New Hashtable()
        ' isOk is true only when no error was pushed, and main and left are added only in that
        ' case.
        OutParam.Add("isOk", errNumber = 0)
        If errNumber <> 0 Then
            OutParam.Add("errNum", errNumber)
            OutParam.Add("errMsg", errDesc)
        Else
            OutParam.Add("main", sOutToc)
            If (bHeader) Then
                OutParam.Add("left", sOutLeft)
            End If
        End If
        Dim json As String = JsonTools.toJson(OutParam, False)
        Me.Response.Write(json)
        Response.Flush()
        Me.Response.End()
        Me.Response.Close()
    End Sub


    Private Sub pushErr(ByVal num As Integer, ByVal desc As String)
        errNumber = num
        errDesc = desc
    End Sub

    ''' <summary>
    ''' Convert.ToString turns Nothing into an empty string, and HtmlEncode escapes markup
    ''' characters before the value is placed inside an attribute.
    ''' </summary>
    Private Shared Function AttrText(ByVal o As Object) As String
        Return System.Web.HttpUtility.HtmlEncode(Convert.ToString(o))
    End Function

    ''' <summary> '生成行数据之后，前面的头以及和后面的单元格部分。
    ''' 
    ''' </summary>
    ''' <param name="begin">开始的行号，一般从零开始，如22就表示第二十三行。</param>
    ''' <param name="sh">要生成的表的index。</param>
    ''' <remarks></remarks>
    Private Sub MakeHtmlMain(ByRef sHtml As String, ByRef arrT As ArrayList, ByVal begin As Integer, ByVal sh As Integer, _
                             ByVal rowsHidden As Hashtable, ByVal rowsNotstd As Hashtable, ByVal stdHeight As Integer, ByVal colsHidden As Hashtable)
        ' Each element of arrT is one row, a list whose item 0 holds row-header data and whose
        ' items 1 onward hold cell hashtables. colsLen is therefore the last row index and rowsLen
        ' the last cell index, and row 0's length sets how many cells are read from every row. On
        ' every element x is the absolute row and y the column, with y=0 for the header cell.
        Dim s, i, j As Integer
        Dim js, js0 As Hashtable
        Dim bIsLineHidden0, bHidden1, bIsLineNotStd As Boolean '本列的第0列。 行隐藏、单元格隐藏、行为非标准行
        Dim sType As editStyle
        Dim colsLen As Integer = arrT.Count - 1
        Dim rowsLen As Integer = arrT(0).count - 1
        Dim sbHTML As New System.Text.StringBuilder()
        Dim sbBegin As New System.Text.StringBuilder()
        Dim sRow As String = ""
        Dim bHasRowspan As Boolean = False
        For i = 0 To colsLen
            Dim rowArr As ArrayList = arrT(i)
            js0 = rowArr(0)
            bIsLineHidden0 = rowsHidden.ContainsKey(begin + i)
            bIsLineNotStd = rowsNotstd.ContainsKey(begin + i)

            ' Hidden beats non-standard height, which beats the sheet's standard height; e.g. a
            ' visible row 25 listed in rowsNotstd with height 30 gets the class
            ' GetCssClsHeightName returns for 30.
            If bIsLineHidden0 Then
                sRow = "xlHidden"
            ElseIf bIsLineNotStd Then
                sRow = PubWeb.GetCssClsHeightName(rowsNotstd(begin + i), False)
            Else
                sRow = PubWeb.GetCssClsHeightName(stdHeight, False)
            End If

            sbHTML.Append("<tr")
            sbHTML.Append(" class='" & sRow & "' ")
            sbHTML.Append(">")

            '第0列。
            sbHTML.Append("<th name='th'")
            Dim style As String = ""
            ' The header cell repeats the row class, so it hides or sizes together with its row.
            sbHTML.Append(" class='" & sRow & "' ")
            If js0.ContainsKey("width") Then
                style &= " width:" & AttrText(js0.Item("width")) & ";"
            End If
            If style.Length > 0 Then
                sbHTML.Append(" style='")
                sbHTML.Append(style)
                sbHTML.Append("'")
            End If
            ' x is the absolute row begin+i, so item 3 of a slice starting at 22 carries x=25.
            sbHTML.Append(" x=" & (begin + i).ToString() & " y='0'")
            sbHTML.Append("></th>")

            For s = 1 To rowsLen
                js = rowArr(s)
                ' Cells whose "s" is DisplayNone skip the hidden branch below and reach the
                ' display:none output instead, even inside hidden rows or columns.
                bHidden1 = IIf(js.Contains("s") AndAlso js("s") = editStyle.DisplayNone, True, False)
                ' In a hidden row or hidden column, every other cell collapses to an empty
                ' xlHidden td that keeps only its coordinates and auto value.
                If Not bHidden1 AndAlso (bIsLineHidden0 OrElse colsHidden.ContainsKey(s)) Then
                    sbHTML.Append("<td x=" & (begin + i).ToString() & " y=" & s.ToString())
                    sbHTML.Append(" class='xlHidden' ") 'Hidden行中隐藏的单元格。IE和FireFox中，一个tr display:none，里面的td默认不显示。而bHiddenField1这种情况是：行可见，其中的一个td不可见。
                    If js.ContainsKey("auto") Then
                        sbHTML.Append(" auto='" & AttrText(js("auto")) & "'")
                    End If
                    sbHTML.Append(" />")
                Else
                    sbHTML.Append("<td x=" & (begin + i).ToString() & " y=" & s.ToString())

                    If js.ContainsKey("css") Then
                        sbHTML.Append(" class='" & AttrText(js("css")) & "'")
                    End If
                    If js.ContainsKey("s") Then
                        ' A missing "s" falls back to cantEdit, and the v attribute test below
                        ' then uses that style's value.
                        sType = CType(js("s"), editStyle)
                    Else
                        sType = editStyle.cantEdit
                    End If

                    If js.ContainsKey("auto") Then
                        sbHTML.Append(" auto='" & AttrText(js("auto")) & "'")
                    End If
                    ' DisplayNone and VisibitiHidden cells are emitted empty with only
                    ' coordinates, class and auto, while hiddenV cells also keep rowSpan, colSpan
                    ' and their style code.
                    If sType = editStyle.DisplayNone Then
                        sbHTML.Append(" style='display:none;' />") 'getRows的时候，所有隐藏的列呢！
                    ElseIf sType = editStyle.VisibitiHidden Then
                        sbHTML.Append(" style='visibility:hidden;' />")
                    ElseIf sType = editStyle.hiddenV Then
                        If js.ContainsKey("rowSpan") Then
                            sbHTML.Append(" rowSpan='" & AttrText(js("rowSpan")) & "'")
                        End If
                        If js.ContainsKey("colSpan") Then
                            sbHTML.Append(" colSpan='" & AttrText(js("colSpan")) & "'")
                        End If
                        If js.ContainsKey("s") Then
                            sbHTML.Append(" s='" & AttrText(js("s")) & "'")
                        End If
                        sbHTML.Append(" />")
                    Else
                        ' The value attribute is written only for non-negative edit styles.
                        If js.ContainsKey("v") AndAlso CInt(sType) >= 0 Then
                            sbHTML.Append(" v='" & AttrText(js("v")) & "'")
                        End If
                        ' Every attribute name in cell.moAtts that the cell carries is copied
                        ' through AttrText.
                        For k As Integer = 0 To cell.moAtts.Length - 1
                            If js.ContainsKey(cell.moAtts(k)) Then
                                sbHTML.Append(" " & cell.moAtts(k) & "='" & AttrText(js(cell.moAtts(k))) & "'")
                            End If
                        Next
                        sbHTML.Append(">")

                        '下面是加上内容： 以 html出去：
                        Dim bt As Integer
                        ' bt picks the content builder; a missing bt counts as BlockTypeNull and
                        ' falls to MakeTxt, as does any type other than image or the two link
                        ' kinds.
                        If js.ContainsKey("bt") Then
                            bt = js("bt")
                        Else
                            bt = BlockType.BlockTypeNull
                        End If
                        If bt = BlockType.BlockTypeIMG Then
                            ' MakeImg receives the whole slice and the row tables along with the
                            ' absolute position.
                            sbHTML.Append(ExcelView.MakeImg(js, sh, begin + i, s, arrT, mRm, rowsHidden, rowsNotstd, stdHeight))
                        ElseIf bt = BlockType.BlockTypeHref Then
                            sbHTML.Append(ExcelView.MakeHref(js, Me))
                        ElseIf bt = BlockType.BlockTypeHrefForUrl Then
                            sbHTML.Append(ExcelView.MakeHrefForUrl(js, Me))
                        Else
                            ' MakeTxt is told whether the row has standard height.
                            sbHTML.Append(ExcelView.MakeTxt(js, begin + i, s, Me.thisBookKey, Not bIsLineNotStd, rowsHidden, rowsNotstd, stdHeight))
                        End If

                        sbHTML.Append("</td>")

                    End If
                End If
            Next s
            sbHTML.Append("</tr>")
        Next i
        ' The ByRef sHtml receives the finished rows, which Page_Load sends as main.
        sHtml = sbHTML.ToString()
    End Sub

    Private Sub MakeHtmlLeft(ByRef sHtml As String, ByRef arr As ArrayList, ByVal begin As Integer, _
                               ByVal rowsHidden As Hashtable, ByVal rowsNotstd As Hashtable, ByVal stdHeight As Integer)
        ' Builds one tr per slice row holding only a th with the same row class MakeHtmlMain uses,
        ' so the header column lines up row for row with the main table.
        Dim bIsLineHidden0, bIsLineNotStd, bHidden1 As Boolean
        Dim colsLen As Integer = arr.Count - 1
        Dim rowsLen As Integer = arr(0).count - 1
        Dim j As Integer
        Dim sb As New System.Text.StringBuilder()
        Dim sbBegin As New System.Text.StringBuilder()
        Dim sType As editStyle
        Dim i As Integer
        Dim style As String
        Dim sRow As String

        For i = 0 To colsLen
            bIsLineHidden0 = rowsHidden.ContainsKey(begin + i)
            bIsLineNotStd = rowsNotstd.ContainsKey(begin + i)
            Dim rowArr As ArrayList = arr(i)
            Dim js0 As Hashtable = rowArr(0)

            If bIsLineHidden0 Then
                sRow = "xlHidden"
            ElseIf bIsLineNotStd Then
                sRow = PubWeb.GetCssClsHeightName(rowsNotstd(begin + i), False)
            Else
                sRow = PubWeb.GetCssClsHeightName(stdHeight, False)
            End If

            sb.Append("<tr")
            sb.Append(" class='" & sRow & "'")
            sb.Append(">")

            'th：
            sb.Append("<th name='th'")
            style = ""
            sb.Append(" class='" & sRow & "'")
            If style.Length > 0 Then
                sb.Append(" style='")
                sb.Append(style)
                sb.Append("'")
            End If
            sb.Append(" x=" & (begin + i).ToString() & " y='0'")
            sb.Append(">")
            ' Hidden rows get an empty header; other rows show their absolute zero-based index,
            ' e.g. 22 for the first row of a slice beginning at 22.
            If Not bIsLineHidden0 Then
                sb.Append((begin + i).ToString())
            End If
            sb.Append("</th>")
            sb.Append("</tr>")
        Next i
        ' Page_Load sends this as left.
        sHtml = sb.ToString()
    End Sub


End Class
