' Accepts posted sheet data for one book, picked by the "k" query value. It loads that data into
' the book's local store and can run the not-null check on it. It always answers with a JSON
' object and an "xh-id" header. Page_Init pulls the session's table of book data, which Page_Load
' then indexes to build the BaseBook. makeErrMsg turns the failing-cell records from the check
' into an HTML message grouped by sheet.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports ESWeb10.inc
Imports ESWeb10.ESWeb10.inc
Imports ESWeb10.inc.Session
Imports ESBSON_NET10
Imports System.Web
Imports System.Web.UI

Partial Public Class RequestUrl_verify
    Inherits ESBasePage
    Private moBaseBook As inc.BaseBook
    Private msReturn As String = ""
    Private thisBookData As BookData  '缓存中的账套数据，存储了本账套操作所需信息（会随时更新的）
    Private thisBookKey As String
    Private mhBookDatas As Hashtable
    ''' <summary>
    ''' errNum sent when the session has no connection or when any exception is caught; a plain
    ''' validation failure reports -1 instead.
    ''' </summary>
    Const ExceptionErrNo As Integer = -2

    Protected Sub Page_Init1(sender As Object, e As EventArgs) Handles Me.Init
        ' Runs before Page_Load, which looks up this table with the "k" value; a missing table
        ' makes the lookup throw, and the Catch reports that as error -2.
        mhBookDatas = CType(HttpContext.Current.Session.Item("bookDatas"), Hashtable)
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim mhResult As New Hashtable   '返回结果
        Dim vData1 As String = "{isOk:false,errNum:" & ExceptionErrNo.ToString & ",errMsg:'error'}"
        ' With no "conn" in the session, the error reply is written here and Response.End stops
        ' the request before the book is touched.
        If IsNothing(HttpContext.Current.Session.Item("conn")) Then
            mhResult.Add("isOk", False)
            mhResult.Add("errNum", ExceptionErrNo)
            mhResult.Add("errMsg", mRm.GetString("S00272"))
            vData1 = JsonTools.toJson(mhResult, False)
            Response.AppendHeader("xh-id", mainfunc.getXHID(Request.Headers))
            Response.Write(vData1)
            Response.Flush()
            Response.End()
            Response.Close()
        End If
        thisBookKey = Request.QueryString("k")
        Dim bFail As Boolean = False
        Dim iSheetNo As Integer = -1
        Dim iErrNo As Integer = -1
        Dim sErrMsg As String = "error"
        Dim arrErrSpec As New ArrayList ' 格式为哈希数组 
        Dim needVerify As Boolean = True
        Dim bFullVerify As Boolean = True
        Try
            moBaseBook = New inc.BaseBook(thisConn,
                                                  mhBookDatas.Item(thisBookKey))
            Dim sBookData As String = Request.Form("data")
            moBaseBook.moArrV = mainfunc.joinClnArrvToSession(sBookData, Me.Page, thisBookKey)
            '判断核校的范围，verify是全部核校，verifynull是非空核校，默认全部核校，是全部核校就全部单元格核非空
            If (Not Request.Form.Item("verify") Is Nothing) Then
                ' Only the literal "false" changes anything; "verify" wins when both fields are
                ' posted, and "verify=false" turns off the check just as "verifynull=false" does.
                If (Request.Form("verify") = "false") Then
                    needVerify = False
                    bFullVerify = False
                End If
            ElseIf (Not Request.Form.Item("verifynull") Is Nothing) Then
                If (Request.Form("verifynull") = "false") Then
                    needVerify = False
                End If
            End If
            ' The posted values must reach the local store before ValidNotNull_ reads them, so a
            ' load failure aborts the whole request.
            If Not moBaseBook.xl_2_localDb() Then
                Throw New Exception(moBaseBook.ErrDescription)
            End If
            If needVerify Then
                '非空核校
                Dim bSuc As Boolean
                ' The return value signals an internal failure, which becomes an exception, while
                ' bSuc carries the check result and the ByRef arguments receive the failing sheet
                ' and cell records.
                If Not moBaseBook.ValidNotNull_(bSuc, iSheetNo, arrErrSpec) Then
                    Throw New Exception(moBaseBook.ErrDescription)
                End If
                If Not bSuc Then
                    bFail = True
                End If

            End If
            '----写入结果----
            mhResult.Add("isOk", Not bFail)
            If bFail Then
                mhResult.Add("errSheetNo", iSheetNo)
                mhResult.Add("errSpec", arrErrSpec)
                mhResult.Add("errNum", iErrNo)
                sErrMsg = makeErrMsg(arrErrSpec)
                mhResult.Add("errMsg", sErrMsg)
            End If

            vData1 = JsonTools.toJson(mhResult, False)

        Catch ex As Exception
            ' The exception text goes through toJSON_execTranslate before it is placed inside the
            ' hand-built double-quoted JSON string.
            vData1 = "{isOk:false,errNum:" & ExceptionErrNo.ToString & ",errMsg:""" & JsonTools.toJSON_execTranslate(ex.Message) & """}"
        Finally
            ' Runs on every path, so whichever vData1 was last assigned is what the client
            ' receives.
            Response.AppendHeader("xh-id", mainfunc.getXHID(Request.Headers))
            Response.Write(vData1)
            Response.Flush()
            Response.End()
            Response.Close()
        End Try
    End Sub

	''' <summary>
	''' Returns "error" for Nothing and an empty string for anything not an ArrayList. Records with
	''' "pp" add distinct text lines, "trequired" records add a formatted range line, and all other
	''' records are grouped by sheet ("t") and error kind ("err").
	''' </summary>
	Private Function makeErrMsg(ByVal arrErrSpec As Object) As String
		If arrErrSpec Is Nothing Then Return "error"
		Dim rStr As String = ""
		If arrErrSpec.GetType().Name.ToLower() <> "arraylist" Then Return rStr
		Dim nStr As String = ""
		Dim pp As String = ""
		Dim item As Hashtable
		Dim iError As Integer
		Dim cells_all As New Hashtable
		Dim sheetCells As Hashtable
		For Each item In arrErrSpec
			iError = CInt(item("t"))
			If item.ContainsKey("pp") Then
				pp = CStr(item("pp"))
				If nStr.IndexOf(pp) < 0 Then
					nStr &= pp & vbCrLf
				End If
			ElseIf item.ContainsKey("trequired") Then
				pp = PubWeb.rmFunc(mRm.GetString("S28626"), CStr(item.Item("rng")))
				nStr &= pp & vbCrLf
			Else
				' 短信格式现在没有必要段落，直接 单元格：xxxx 失败
				If cells_all.ContainsKey(iError.ToString) Then
					sheetCells = cells_all(iError.ToString)
				Else
					sheetCells = New Hashtable
					' Only these three kinds are printed below; any other "err" value collects
					' cells under its own key that never reaches the output.
					sheetCells.Add("*", "")
					sheetCells.Add("#", "")
					sheetCells.Add("d", "")
					cells_all.Add(iError.ToString, sheetCells)
				End If
				' Each cell is added with a leading comma, so cells A then B give ",A,B", and
				' Substring(1) later prints "A,B".
				sheetCells(item("err")) &= "," & PubWeb.CellCombiner(CInt(item("r")), CInt(item("c")))
			End If
		Next
		If nStr <> "" Then
			rStr = vbCrLf & nStr & vbCrLf
		End If
		Dim strError As XmlElement
		strError = moBaseBook.moTpRoot.SelectSingleNode("WebContent/bk") ' 这是固定节点
		Dim sheetNode As XmlElement
		For Each cells In cells_all
			' "t" is zero-based while the template's sh nodes number from one, so t=0 reads the
			' name from sh[@i=1].
			sheetNode = strError.SelectSingleNode("sh[@i=" & (CInt(cells.key) + 1) & "]")
			rStr &= vbCrLf & Space(2) & PubWeb.rmFunc1(mRm.GetString("S00414"), sheetNode.GetAttribute("n")) & vbCrLf
			sheetCells = cells.value ' 使用自己的 Hashtable 查找
			' Each non-empty group becomes one line indented six spaces, followed by that group's
			' resource text.
			If sheetCells.Item("*") <> "" Then
				rStr &= (Space(6) & sheetCells.Item("*").Substring(1) & Space(1) & mRm.GetString("S00415") & vbCrLf)
			End If
			If sheetCells("#") <> "" Then
				rStr &= (Space(6) & sheetCells("#").Substring(1) & Space(1) & mRm.GetString("S00416") & vbCrLf)
			End If
			If sheetCells("d") <> "" Then
				rStr &= (Space(6) & sheetCells("d").Substring(1) & Space(1) & mRm.GetString("S00417") & vbCrLf)
			End If
		Next
		' Encode first, so the inserted <br> and &nbsp; are not escaped. Replacing spaces keeps
		' the Space(2) and Space(6) indentation in HTML.
		rStr = System.Web.HttpUtility.HtmlEncode(rStr).Replace(vbCrLf, "<br>").Replace(" ", "&nbsp;")
		Return rStr
	End Function
	
End Class
