Option Strict Off

Imports ESWeb10.ESWeb10.inc.mainfunc
Imports System.Collections
Imports System
''' <summary>
''' Handles a posted request to apply a rule set to the book kept in session, then reports the
''' outcome as JSON. On success the reply holds the changed cells, plus any operations and any
''' redrawn chart image ids; on failure it holds an error number and message.
''' </summary>
Public Class RequestUrl_applyRules
    Inherits ESBasePage


    Private msT As String
    Private miSh, miR, miC As Integer
    Private moBaseBook As BaseBook
    Private mbHasError As Boolean = False
    Private miErrNum As Integer = -1
    Private msErrMsg As String = "error"
    Private thisBookKey As String
    Private mhBookDatas As Hashtable
    Protected Sub Page_Init1(sender As Object, e As EventArgs) Handles Me.Init
        ' The book data table is read from session during Init so that Page_Load can look up one
        ' book by the "k" query key.
        mhBookDatas = Session("bookDatas")
    End Sub

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' This default is always replaced at the end of Page_Load; only the early Exit Sub below
        ' leaves without writing any response.
        Dim sJson As String = "{isOk:false,errNum:-29,errMsg:'error'}"
        Dim bHasExtFunc As Boolean = False
        Dim bExpand As Boolean = False
        Dim objOps As Hashtable
        Dim al As New ArrayList
        If Session("conn") Is Nothing Then
            mbHasError = True
            miErrNum = 60
            msErrMsg = mRm.GetString("S00272")
        Else
            Dim res As String = ""
            Try
                thisBookKey = Request.QueryString("k")
                moBaseBook = New BaseBook(thisConn, mhBookDatas(thisBookKey), True, Nothing, False)
                ' Cell values posted in "data" are merged into the session copy, and the book
                ' computes from that merged array.
                moBaseBook.moArrV = joinClnArrvToSession(Request.Form("data"), Me.Page, thisBookKey, False)
                msT = Request.Form("t")
                ' The sheet number comes from the characters of "t" after the first four, plus
                ' one. With Option Strict Off, "t" = "abcd2" gives "2" + 1 = 3. A "t" shorter than
                ' four characters throws, and the outer Catch reports error 239.
                miSh = msT.Substring(4, msT.Length - 4) + 1
                miR = Request.Form("r")
                miC = Request.Form("c")

                Dim sRuleId As String = Request.Form("rules")
                Dim sInput As String = Request.Form("input")
                Dim objInputRoot As System.Xml.XmlElement  'allInputVars
                Dim xmlDoc As New Xml.XmlDocument
                Try
                    ' The book's own input tree is used when it has one; otherwise an empty
                    ' allInputVars element is created so the rule still receives a root.
                    If moBaseBook.moRulesInputsRoot Is Nothing Then
                        objInputRoot = xmlDoc.CreateElement("allInputVars")
                    Else
                        objInputRoot = moBaseBook.moRulesInputsRoot
                    End If
                Catch ex As Exception
                    errWindow.errDebug(Me, -1922, ex.Message, True)
                    Exit Sub
                End Try
                ' "input" holds entries of the form "id,name,value" separated by ";". For example,
                ' "g1,rate,5" sets InputVar "rate" under the InputVars group with id "g1" to "5".
                ' Entries with an empty value are skipped, as are entries with no matching node.
                ' An entry with fewer than three parts throws and is caught as error 239.
                If sInput <> "" Then
                    Dim arr, arrOne As Object
                    Dim i As Integer
                    Dim sRefer1, sRefer2, sResult As String
                    Dim objInput As System.Xml.XmlElement
                    arr = Split(sInput, ";")
                    For i = 0 To UBound(arr)
                        arrOne = Split(arr(i), ",")
                        sRefer1 = arrOne(0)
                        sRefer2 = arrOne(1)
                        sResult = arrOne(2)
                        If sResult <> "" Then
                            objInput = objInputRoot.SelectSingleNode("InputVars/InputVar[@name='" & sRefer2 & "' and ../@id='" & sRefer1 & "']")
                            If Not objInput Is Nothing Then
                                objInput.InnerText = sResult
                            End If
                        End If
                    Next
                End If
                Dim orul As New Rules
                ' When the rule fails, its error number and text are copied and control jumps to
                ' myEnd. The book is still saved to session there.
                If Not orul.Rule_Apply("manualApply", sRuleId, objInputRoot, thisConn, mRm, moBaseBook, bHasExtFunc, bExpand, False, -1, -1, -1, -1, -1) Then
                    miErrNum = orul.errNumber
                    msErrMsg = orul.errDesc
                    mbHasError = True
                    GoTo myEnd
                End If
                ' Operations are loaded only for a non-expanded result that uses external
                ' functions, and only then does the reply add "ops".
                If bExpand = False And bHasExtFunc = True Then
                    objOps = localDB.getOpsHash(thisConn.localDba, moBaseBook.BookProp.kk)
                End If
                ' An expanded result skips the chart and format updates, and the reply carries
                ' only expand:true.
                If bExpand = True Then
                    GoTo myEnd
                End If
                'update charts
                Dim objCharts As System.Xml.XmlElement = moBaseBook.moTpRoot.GetElementsByTagName("charts").Item(0)
                Dim hsChart As New Hashtable
                Dim chartNum As Integer = 0
                If Not objCharts Is Nothing Then
                    chartNum = objCharts.ChildNodes.Count
                End If
                Dim r, c, sheet As Integer
                Dim obj As Object
                Dim objcs As System.Xml.XmlNodeList
                Dim objc As System.Xml.XmlElement
                Dim sNo As String
                ' hsChart starts empty, so this test fails only when there are no charts. That
                ' also keeps objCharts from being used when it is Nothing.
                If moBaseBook.ArrVResult.Count > 0 And hsChart.Count < chartNum Then
                    For Each obj In moBaseBook.ArrVResult
                        ' The cell's zero-based "t" becomes the one-based sheet number used by
                        ' chart item attributes.
                        sheet = obj("t") + 1
                        r = obj("r")
                        c = obj("c")
                        ' This selects charts having a type-0 item whose r1..r2, c1..c2 range
                        ' contains the changed cell. For example, r=5, c=3 matches an item with
                        ' r1=2, r2=8, c1=1, c2=4.
                        objcs = objCharts.SelectNodes("chart[descendant::item[@type=0 and @sheet=" & sheet & " and @r1<=" & r & " and @r2>=" & r & " and @c1<=" & c & " and @c2>=" & c & "]]")
                        For Each objc In objcs
                            sNo = objc.GetAttribute("no")
                            ' Keying on the chart "no" means each chart is exported once, however
                            ' many changed cells fall inside it.
                            If hsChart.ContainsKey(sNo) = False Then
                                hsChart.Add(sNo, sNo)
                                Dim oFmt As New ESFormat(moBaseBook.moTpRoot.SelectSingleNode("WebContent").SelectSingleNode("sts"))
                                EsMsChart.ExprotOneChartImage(objc, moBaseBook.ArrV, oFmt, moBaseBook.moTpRoot)
                                ' The client receives the image id as "chartImg" + sheet + "_" +
                                ' no.
                                al.Add("chartImg" & objc.GetAttribute("sheet") & "_" & objc.GetAttribute("no"))
                                ' Once every chart has been exported, both loops stop early.
                                If hsChart.Count >= chartNum Then
                                    Exit For
                                End If
                            End If
                        Next
                        If hsChart.Count >= chartNum Then
                            Exit For
                        End If
                    Next
                End If

                'update conditional format
                Dim objConditionFmt As New Hashtable()
                Dim objFmtRoot As Xml.XmlElement = moBaseBook.moFcsAllRoot
                ' If the book has no conditional formats, the remaining update is skipped.
                If objFmtRoot Is Nothing OrElse objFmtRoot.ChildNodes.Count = 0 Then
                    GoTo myEnd
                End If
                If moBaseBook.ArrVResult.Count > 0 Then
                    For Each obj In moBaseBook.ArrVResult
                        sheet = obj("t") + 1
                        r = obj("r")
                        c = obj("c")
                        ' Format conditions touched by each changed cell are collected into
                        ' objConditionFmt and then applied together to the result table.
                        moBaseBook.moCalculator.getFmtConditionByParam(objFmtRoot, sheet, r, c, objConditionFmt)
                    Next
                End If
                If objConditionFmt.Count > 0 Then
                    moBaseBook.moCalculator.appFmtCondition(objConditionFmt, moBaseBook.mhResult)
                End If

            Catch ex As Exception
                mbHasError = True
                miErrNum = 239
                msErrMsg = ex.Message
            End Try
        End If
myEnd:
        ' The book is written back to session even after an error, as long as it was built.
        If Not (moBaseBook Is Nothing) Then
            EsWebCore.SaveBookToSession(Me, moBaseBook)
        End If
        Dim p As New Hashtable()
        p.Add("isOk", Not mbHasError)
        If mbHasError Then
            p.Add("errNum", miErrNum)
            p.Add("errMsg", msErrMsg)
        Else
            If bExpand Then
                p.Add("expand", True)
            Else
                p.Add("res", moBaseBook.ArrVResult)
                If bHasExtFunc Then
                    p.Add("ops", objOps)
                End If
                If al.Count > 0 Then
                    p.Add("charts", al)
                End If
            End If

        End If
        sJson = JsonTools.toJson(p, False)
        ' The xh-id header is computed from the request headers so the client can match this
        ' reply.
        Me.Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Request.Headers))
        Me.Response.Write(sJson)
        Me.Response.Flush()
        Me.Response.End()
        Me.Response.Close()
    End Sub
End Class
