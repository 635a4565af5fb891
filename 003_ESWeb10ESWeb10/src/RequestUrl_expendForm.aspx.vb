' Adds rows or columns to an expandable area of a cached workbook next to a given cell. It merges
' the posted cell values, recalculates the affected formulas, applies "manualFill" rules and saves
' the book back to the session. Page_Init1 loads the session's book table, and Page_Load picks the
' book by query key "k". Errors are recorded in mbHasError, miErrNum and msErrMsg. makeResult
' turns them into the JSON reply and ends the response, so each path calls it once.
Imports ESWeb10.ESWeb10.inc
Imports System
Imports System.Text
Imports System.Web
Imports System.Collections

Public Class RequestUrl_expendForm
    Inherits ESBasePage


    Private mbHasError As Boolean = False
    Private miErrNum As Integer = -1
    Private msErrMsg As String = "error"

    ''' <summary>
    ''' Falls back to an empty table when the session has none, so an unknown key gives BaseBook a
    ''' Nothing book.
    ''' </summary>
    Protected Sub Page_Init1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        If Not Me.Session("bookDatas") Is Nothing Then
            Me.mhBookDatas = Me.Session("bookDatas")
        Else
            Me.mhBookDatas = New Hashtable
        End If
    End Sub

    Private thisBookKey As String
    Private mhBookDatas As Hashtable
    Private moBaseBook As BaseBook
    Dim mArrResult As New ArrayList
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Without a session connection the reply is errNum 64 with message S00272.
        If Me.Session("conn") Is Nothing Then
            Me.mbHasError = True
            Me.miErrNum = 64
            Me.msErrMsg = mRm.GetString("S00272")
            Call Me.makeResult()
            Return
        End If

        Dim confirmed As Boolean = False

        Try
            Me.thisBookKey = Me.Request.QueryString("k")


            Me.moBaseBook = New BaseBook(Me.thisConn, Me.mhBookDatas(Me.thisBookKey))

            Me.sParams = Me.Request.Form("data")
            Me.sCS = Me.Request.Form("cs")

            Me.sCR = Me.Request.Form("cr")
            Me.sCC = Me.Request.Form("cc")
            Me.sAddNum = Me.Request.Form("num")
            Me.iFillRows = Me.Request.Form("fillnum")
            Dim cellFields As String = Me.Request.Form("flds")
            Dim Sequence As String = "r" '默认是添加到行
            '查找单元格所在行列对象
            Dim dCR As Double = CDbl(Me.sCR)
            Dim dCC As Double = CDbl(Me.sCC)
            ' Finds the f element on sheet cs+1 whose row range r1..r2 and column range c1..c2
            ' contain the cell. For example, cs=0, cr=5, cc=3 needs sh='1', r1<=5<=r2 and
            ' c1<=3<=c2. If nothing matches, the attribute read below throws and is reported as
            ' error 239.
            Dim _elcol As Xml.XmlElement = moBaseBook.moTsNode.SelectSingleNode("t/f[@sh='" & (CDbl(Me.sCS) + 1) & "' and @r1<=" & dCR & " and " & dCR & "<=@r2 and @c1<=" & dCC & " and " & dCC & "<=@c2 ]")
            '查找表头尾,默认加行时获取表头的剩余数，加列时为总列数
            Dim tagCount As Integer = _elcol.GetAttribute("r2")
            Dim titem As Xml.XmlElement = _elcol.ParentNode

            '行表头或格头
            If titem.GetAttribute("s") = 3 Then
                Sequence = "c"
                tagCount = _elcol.GetAttribute("c2")
            ElseIf titem.GetAttribute("s") = 4 AndAlso _elcol.GetAttribute("hm") = "2" Then
                Sequence = "c"
                tagCount = _elcol.GetAttribute("c2")
            End If


            ' The end row or column is reduced by one before it is handed to expandForm, so r2=10
            ' gives 9.
            tagCount -= 1
            moBaseBook.expandForm(Sequence, CLng(Me.sAddNum), tagCount, titem, True)
            Dim cellArr As ArrayList = Nothing
            ' The posted values are merged into moArrV, and cellArr collects the touched cells
            ' that decide which formula cells need recalculation.
            moBaseBook.moArrV = joinClnArrV(moBaseBook.moArrV, Me.sParams, , , cellArr, True, moBaseBook)

            moBaseBook.moCalculator.getNeedCalCellsByArrParam(cellArr, moBaseBook.mhFormulaCells)



            If moBaseBook.NeedCalFormulas Then
                moBaseBook.CalFormulas()
            End If

            Dim sRules As String = ""
            ' Rules linked to the posted field list flds are gathered, and they are applied only
            ' when that list is not empty.
            Rules.GetRules(sRules, cellFields, moBaseBook.moTsNode)
            If (sRules.Length > 0) Then
                '扩展区域
                Dim oRules As New Rules

                Dim cellCol1 As Integer = CDbl(Me.sCS) + 1
                Dim row1 As Integer = CDbl(Me.sCR)
                Dim col1 As Integer = CDbl(Me.sCC)
                Dim addNumBeforeRow As Integer = row1
                Dim addNumBeforeCol As Integer = col1

                ' The end of the fill range is the start plus fillnum minus one. With cr=5 and
                ' fillnum=3 the rows run from 5 to 7, and columns follow the same rule.
                If (Sequence = "r") Then
                    row1 = addNumBeforeRow + Me.iFillRows - 1
                Else
                    col1 = addNumBeforeCol + Me.iFillRows - 1
                End If


                If Not oRules.Rule_Apply("manualFill", sRules, Nothing, _
                                  thisConn, mRm, Me.moBaseBook, False, False, False, cellCol1, addNumBeforeRow, addNumBeforeCol, row1, col1) Then
                    ' A rule failure copies the rule's error number and text, but the expanded
                    ' book is still saved below.
                    Me.miErrNum = oRules.errNumber
                    Me.msErrMsg = oRules.errDesc
                    Me.mbHasError = True
                End If
            End If

        Catch ex As Exception
            ' After an exception the book is not saved back to the session.
            Me.mbHasError = True
            Me.miErrNum = 239
            Me.msErrMsg = ex.Message
            Call Me.makeResult()
            Return
        End Try

        Call SaveBookToSession(Me, Me.moBaseBook)

        Call Me.makeResult()

    End Sub

    Private iFillRows As Integer
    Dim sParams As String
    Dim sCS, sCR, sCC, sAddNum As String
    ''' <summary>
    ''' A successful reply adds expand and expandForm, both True, for the client.
    ''' </summary>
    Private Sub makeResult()
        Dim sRet As String = "{isOk:false,errNum:-29,errMsg:'error'}"
        Dim oResult As New Hashtable
        oResult.Add("isOk", Not Me.mbHasError)
        If Me.mbHasError Then
            oResult.Add("errNum", Me.miErrNum)
            oResult.Add("errMsg", Me.msErrMsg)
        Else
            oResult.Add("expand", True)
            oResult.Add("expandForm", True)
        End If
        sRet = JsonTools.toJson(oResult)
        Response.AppendHeader("xh-id", getXHID(Request.Headers))
        Response.Write(sRet)
        Response.Flush()
        Response.End()
        Response.Close()
    End Sub

End Class
