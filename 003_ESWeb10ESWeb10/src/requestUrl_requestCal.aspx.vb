' Answers an asynchronous recalculation request for a workbook held in session under the query key
' "k". It rebuilds a BaseBook from the stored data and merges the posted cell values into it.
' Then, as the request asks, it recalculates formulas, applies the rule attached to the edited
' cell, exports chart images, and refreshes conditional formats and data validation. Every path,
' including errors, reaches l_return, which saves any built book back to session and writes one
' JSON object. A "second" call ignores the "auto" flags and only runs rule application, which
' always produces an expand reply.
Imports ESCommon
Imports System.Web.UI
Imports System.Xml
Imports ESSystem
Imports ESWeb10.ESWeb10.inc
Imports System.Web
Imports ESDBINST

Public Class RequestUrl_requestCal
    Inherits ESBasePage

    Dim msT As String
    Dim mbHasError As Boolean = False
    Dim miErrNum As Int32 = -1
    Dim msErrMsg As String = "error"
    ''' <summary>
    ''' Passed to Rule_Apply; it stays True except on "second" calls.
    ''' </summary>
    Dim mbFirst As Boolean = True
    Dim thisBookKey As String
    ''' <summary>
    ''' Book data keyed by book key, loaded from session in Page_Init1; when the session has none,
    ''' the empty table makes every key lookup fail with error 64.
    ''' </summary>
    Dim mhBookDatas As Hashtable
    Dim moBaseBook As BaseBook

    Protected Sub Page_Init1(sender As Object, e As EventArgs) Handles Me.Init
        If Session("bookDatas") IsNot Nothing Then
            mhBookDatas = Session("bookDatas")
        Else
            mhBookDatas = New Hashtable
        End If
    End Sub

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim arChart As ArrayList
        Dim need1 As Boolean
        Dim needExpand As Boolean
        Dim needOpers As Hashtable
        Dim useBy As String

        ' With no session connection no book is built, so l_return skips the save and only writes
        ' the error.
        If Session("conn") Is Nothing Then
            mbHasError = True
            miErrNum = 64
            msErrMsg = mRm.GetString("S00272")
        Else
            Dim isAutoCal As Boolean
            Dim postback As Boolean
            Dim doc As XmlElement
            Dim dataString As String
            Dim calTp As Int32
            Dim calSt As Int32
            Dim calCol As Int32
            Dim calSh As Int32
            Dim r1 As Int32
            Dim c1 As Int32
            Dim needrefreshConditionFormatting As Boolean
            Dim needrefreshDataValidation As Boolean
            Dim needCal As Boolean
            Dim numParam As Int32
            Dim fcs, result, charts As Hashtable
            Dim canGetChart As Int32
            Dim chart As XmlElement
            Dim one As Object
            Dim number As String
            Dim nodes As XmlNodeList
            Dim dvNode As XmlElement
            Dim fcsNode As XmlElement
            Dim ruleText As String
            Dim rule As Rules
            Dim formater, fmter As ESFormat
            Dim r2 As Int32 = -1
            Dim c2 As Int32 = -1

            need1 = False
            needExpand = False
            arChart = New ArrayList
            useBy = ""

            Try
                '准备用于计算的参数
                thisBookKey = Request.QueryString.Item("k")
                If mhBookDatas.ContainsKey(thisBookKey) = False Then
                    mbHasError = True
                    miErrNum = 64
                    msErrMsg = mRm.GetString("S00272")
                    GoTo l_return
                End If

                moBaseBook = New BaseBook(thisConn, mhBookDatas(thisBookKey), True, Nothing, False)
                useBy = Request.Form.Item("useBy")
                isAutoCal = False
                postback = False
                needCal = False
                needrefreshConditionFormatting = False
                needrefreshDataValidation = False
                dataString = Request.Form.Item("data")
                ' The posted "data" is merged into the book's value array before any calculation,
                ' so formulas see the client's latest values.
                moBaseBook.moArrV = mainfunc.joinClnArrvToSession(dataString, Page, thisBookKey, False)

                If useBy = "second" Then
                    mbFirst = False
                    isAutoCal = False
                    postback = True
                Else
                    ' "auto" is a bit mask: 1 autocalc, 2 rule postback, 4 charts for the edited
                    ' cell, 8 conditional formats, 16 data validation. For example auto=13 (1+4+8)
                    ' recalculates, redraws charts covering the cell and refreshes its formats,
                    ' but skips rules and validation. A non-numeric value throws and is reported
                    ' as 239.
                    numParam = Request.Form.Item("auto")
                    isAutoCal = ((numParam And 1) = 1)
                    postback = ((numParam And 2) = 2)
                    needCal = ((numParam And 4) = 4)
                    needrefreshConditionFormatting = ((numParam And 8) = 8)
                    needrefreshDataValidation = ((numParam And 16) = 16)
                End If
                ' The posted sheet index is zero-based; adding 1 matches the one-based sh and
                ' sheet attributes used in the XPath queries below, as the "t"+1 on result entries
                ' does.
                calSh = Request.Form.Item("t") + 1
                r1 = Request.Form.Item("r")
                c1 = Request.Form.Item("c")

                '先看数据自动计算相关
                If isAutoCal Then
                    ' Gathers the formulas affected by the edited cell; CalFormulas runs only when
                    ' NeedCalFormulas reports work.
                    moBaseBook.moCalculator.getNeedCalCellsByParam(calSh, r1, c1, moBaseBook.mhFormulaCells)
                    If moBaseBook.NeedCalFormulas Then
                        moBaseBook.CalFormulas()
                    End If
                End If

                If postback Then
                    ruleText = ""
                    ' Picks the t/f element on this sheet whose r1..r2 and c1..c2 rectangle
                    ' contains the edited cell. With no match the request ends as a success
                    ' carrying the current results, and charts, formats and validation are
                    ' skipped.
                    doc = moBaseBook.moTsNode.SelectSingleNode("t/f[@sh='" & calSh & "' and @r1<=" & r1 & " and @r2>=" & r1 & " and @c1<=" & c1 & " and @c2>=" & c1 & "]")
                    If doc Is Nothing Then
                        GoTo l_return
                    End If
                    If (Not doc.Attributes.GetNamedItem("rules") Is Nothing) Then
                        ruleText = doc.GetAttribute("rules")
                    End If

                    If Not ruleText = "" Then
                        If useBy = "second" Then
                            ' r2 and c2 are read only on second calls; a missing or non-numeric
                            ' value becomes -1.
                            If IsNumeric(Request.Form.Item("r2")) Then
                                r2 = Request.Form.Item("r2")
                            Else
                                r2 = -1
                            End If
                            If IsNumeric(Request.Form.Item("c2")) Then
                                c2 = Request.Form.Item("c2")
                            Else
                                c2 = -1
                            End If
                        End If
                        rule = New Rules
                        ' need1 and needExpand are tested after this call; a failed rule copies
                        ' its error number and text into the reply.
                        If Not rule.Rule_Apply(useBy, ruleText, Nothing, thisConn, mRm, moBaseBook, need1, needExpand, mbFirst, calSh, r1, c1, r2, c2) Then
                            miErrNum = rule.errNumber
                            msErrMsg = rule.errDesc
                            mbHasError = True
                            GoTo l_return
                        End If
                        ' A second call always replies with expand (and postback), so the later
                        ' stages never run for it.
                        If useBy = "second" Then
                            needExpand = True
                        End If
                        If needExpand = False And need1 Then
                            ' Operations are loaded only when the rule set need1 and no expand is
                            ' pending; they go out as "ops".
                            needOpers = localdb.getOpsHash(thisConn.localDba, moBaseBook.BookProp.kk)
                        End If
                    End If
                End If

                If needExpand Then GoTo l_return

                ' Uses the first "charts" element of the template. canGetChart, its child count,
                ' caps how many distinct charts are exported. With no charts element it stays 0,
                ' so both chart loops are skipped and chart is never queried.
                chart = moBaseBook.moTpRoot.GetElementsByTagName("charts").Item(0)
                charts = New Hashtable
                canGetChart = 0
                If (Not chart Is Nothing) Then
                    canGetChart = chart.ChildNodes.Count
                End If
                ' For each recalculated cell, exports every chart having a type-0 item whose range
                ' covers that cell. The charts table keys on "no", so a chart touched by several
                ' cells is exported once. For example, with canGetChart=2 and the first cell
                ' hitting charts 1 and 2, both are exported and both loops exit.
                If moBaseBook.ArrVResult.Count > 0 And charts.Count < canGetChart Then
                    For Each one In moBaseBook.ArrVResult
                        calTp = one("t") + 1
                        calSt = one("r")
                        calCol = one("c")
                        nodes = chart.SelectNodes("chart[descendant::item[@type=0 and @sheet=" & calTp & " and @r1<=" & calSt & " and @r2>=" & calSt & " and @c1<=" & calCol & " and @c2>=" & calCol & "]]")
                        For Each doc In nodes
                            number = doc.GetAttribute("no")
                            If Not charts.ContainsKey(number) Then
                                charts.Add(number, number)
                                formater = New ESFormat(moBaseBook.moTpRoot.SelectSingleNode("WebContent").SelectSingleNode("sts"))
                                EsMsChart.ExprotOneChartImage(doc, moBaseBook.ArrV, formater, moBaseBook.moTpRoot)
                                ' Client element id, such as "chartImg1_3" for chart 3 on sheet 1.
                                arChart.Add("chartImg" & doc.GetAttribute("sheet") & "_" & doc.GetAttribute("no"))
                                If charts.Count >= canGetChart Then
                                    Exit For
                                End If
                            End If
                        Next
                        If charts.Count >= canGetChart Then
                            Exit For
                        End If
                    Next
                End If

                ' Flag 4 adds charts covering the edited cell itself; the shared charts table
                ' stops charts already exported above from being redone.
                If needCal And charts.Count < canGetChart Then
                    nodes = chart.SelectNodes("chart[descendant::item[@type=0 and @sheet=" & calSh & " and @r1<=" & r1 & " and @r2>=" & r1 & " and @c1<=" & c1 & " and @c2>=" & c1 & "]]")
                    For Each doc In nodes
                        number = doc.GetAttribute("no")
                        If Not charts.ContainsKey(number) Then
                            charts.Add(number, number)
                            fmter = New ESFormat(moBaseBook.moTpRoot.SelectSingleNode("WebContent").SelectSingleNode("sts"))
                            EsMsChart.ExprotOneChartImage(doc, moBaseBook.ArrV, fmter, moBaseBook.moTpRoot)
                            arChart.Add("chartImg" & doc.GetAttribute("sheet") & "_" & doc.GetAttribute("no"))
                        End If
                    Next
                End If

                fcs = New Hashtable
                fcsNode = moBaseBook.moFcsAllRoot
                If (Not fcsNode Is Nothing) AndAlso (fcsNode.ChildNodes.Count <> 0) Then
                    '20110728 条件格式可能依赖于其他单元格运算结果，但是这个时候结果可能还没有计算，所以先计算所有的，否则结果颜色不对
                    If moBaseBook.ArrVResult.Count > 0 Then
                        ' Conditions for every changed cell, plus the edited cell when flag 8 is
                        ' set, are collected into fcs and applied once to mhResult.
                        For Each one In moBaseBook.ArrVResult
                            calTp = one("t") + 1
                            calSt = one("r")
                            calCol = one("c")
                            moBaseBook.moCalculator.getFmtConditionByParam(fcsNode, calTp, calSt, calCol, fcs)
                        Next
                    End If
                    If needrefreshConditionFormatting Then
                        moBaseBook.moCalculator.getFmtConditionByParam(fcsNode, calSh, r1, c1, fcs)
                    End If
                    If fcs.Count > 0 Then
                        moBaseBook.moCalculator.appFmtCondition(fcs, moBaseBook.mhResult)
                    End If
                End If

                dvNode = moBaseBook.moDvsAllRoot
                result = New Hashtable
                ' With no validation rules the request ends here as a success.
                If (dvNode Is Nothing) OrElse (dvNode.ChildNodes.Count = 0) Then
                    GoTo l_return
                End If

                If needrefreshDataValidation Then
                    moBaseBook.moCalculator.getDataValidationByParam(dvNode, calSh, r1, c1, result)
                    If result.Count > 0 Then
                        moBaseBook.moCalculator.appDataValidation(result, moBaseBook.mhResult)
                    End If
                End If
            Catch ex As Exception
                ' Any exception becomes error 239 with its message; a book already built is still
                ' saved at l_return.
                mbHasError = True
                miErrNum = 239
                msErrMsg = ex.Message
            End Try

        End If
l_return:
        ' The book is saved even when an error occurred after it was built.
        If Not Me.moBaseBook Is Nothing Then
            EsWebCore.SaveBookToSession(Me, moBaseBook)
        End If
        Dim strResult As String = "{isOk:false,errNum:-29,errMsg:'error'}"
        Dim hash As Hashtable
        hash = New Hashtable
        ' isOk is always present and is the inverse of mbHasError.
        hash.Add("isOk", Not mbHasError)

        If mbHasError Then
            hash.Add("errNum", miErrNum)
            hash.Add("errMsg", msErrMsg)
        Else
            If needExpand Then
                hash.Add("expand", True)
                If useBy = "second" Then
                    hash.Add("postback", True)
                End If
            Else
                '       res:Result
                '       ops:Operations
                '       charts:Changed Charts
                hash.Add("res", moBaseBook.ArrVResult)
                If need1 Then
                    hash.Add("ops", needOpers)
                End If
                If arChart.Count > 0 Then
                    hash.Add("charts", arChart)
                End If
            End If
        End If
        strResult = JsonTools.toJson(hash, False)
        ' Echoes the xh-id value derived from the request headers, then writes the JSON.
        ' Response.End stops page processing, so no page markup follows.
        Response.AppendHeader("xh-id", mainfunc.getXHID(Request.Headers))
        Response.Write(strResult)
        Response.Flush()
        Response.End()
        Response.Close()
    End Sub

End Class
