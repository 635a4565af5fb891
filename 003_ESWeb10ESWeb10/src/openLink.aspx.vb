Imports System.Web.UI
Imports System.Xml
Imports ESWeb10.ESWeb10.inc

Partial Public Class openLink
    Inherits ESBasePage

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' This is the session book chosen by the "k" query value. GetVal reads cell values from its
    ''' ArrV.
    ''' </summary>
    Private thisBookData As BookData
    Private thisBook As BookProp
    Private thisBookKey As String
    Private mhBookDatas As Hashtable
    ''' <summary>
    ''' This is the root of the decrypted template. GetVal looks up field positions in it.
    ''' </summary>
    Private moTpRoot As XmlElement
    Private moBaseBook As BaseBook
    ''' <summary>
    ''' r1 and c1 are the row and column of the clicked link, taken from the "r" and "c" query
    ''' values.
    ''' </summary>
    Private r1 As String
    Private c1 As String

    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' The session book table is read before Load, because Page_Load indexes it with the "k"
        ' key.
        mhBookDatas = Session("bookDatas")
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim bLinkReadOnly As Boolean
        Dim oFld As ESCore.ESxlField
        Dim oTable As ESCore.ESxlTable
        Dim fldId As Long = CLng(Request.QueryString("fld"))
        Dim flag, rcId, rtId As String
        Dim url As String = ""
        Dim arrPara, arrKv As Object
        Dim arrLink(,) As Object
        Dim arrItem As Object
        Dim bReadOnly As Boolean
        Dim oLinkFld As ESCore.ESxlField
        Dim idx, readOnlyFlag, cnt As Integer
        Dim linkFldId As Long
        Dim oTpDom As XmlDocument
        Dim ub As Integer
        Dim oEsm As ESCore.ESM
        Dim oLinkTable As ESCore.ESxlTable
        Dim linkRcId, clnV As String
        Dim ex As Exception
        Dim hasTrans As Boolean
        Dim ids() As String
        Dim linkId, idPara As String
        Dim oWorkItem As ESCore.ESWorkItem
        Dim oRepCase As ESCore.ESRepCase

        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, CStr(3859), mRm.GetString("S00272"), True)
        Else
            ' Without "id", the link comes from a field of the open book "k". With "id", a work
            ' item or case is opened directly further down.
            If Request.QueryString("id") Is Nothing Then
                thisBookKey = Request.QueryString("k")
                Me.thisBookData = mhBookDatas(thisBookKey)
                thisBook = thisBookData.thisBook
                ' moBaseBook wraps the same session book data, so the column values merged below
                ' become visible to it.
                Me.moBaseBook = New BaseBook(thisConn, mhBookDatas(thisBookKey), False, Nothing, False)
                If Request("v") IsNot Nothing Then
                    clnV = Request("v")
                    ' Any "v" value is URL-decoded and merged into the session book through
                    ' joinClnArrvToSession. Any exception here is swallowed, and the link resolves
                    ' from the values already stored.
                    If clnV.Length > 0 Then
                        Try
                            clnV = Server.UrlDecode(clnV)
                            moBaseBook.moArrV = mainfunc.joinClnArrvToSession(clnV, Me.Page, thisBookKey, False)
                        Catch ex
                        End Try
                    End If
                End If
                If fldId > 0 Then
                    r1 = Request.QueryString("r")
                    c1 = Request.QueryString("c")
                    ' Both "r" and "c" must be numeric, because GetVal converts them to Long row
                    ' and column indexes.
                    If r1 Is Nothing OrElse Not IsNumeric(r1) OrElse c1 Is Nothing OrElse Not IsNumeric(c1) Then
                        errWindow.errDebug(Me, CStr(3859), "未指定链接位置。", True)
                    Else
                        linkRcId = ""
                        oEsm = New ESCore.ESM
                        oEsm.connect(thisConn.m_state, thisConn.localDBKey, 1)
                        oTpDom = New XmlDocument
                        ' The template XML is decrypted and kept in moTpRoot. GetVal needs it
                        ' before the parameter loop runs.
                        oTpDom.LoadXml(PubWeb.Decrypt(thisBookData.TpXml, PubWeb.esSec_op.Tpxml))
                        moTpRoot = oTpDom.DocumentElement
                        ' The link is resolved only when the field is found and either its
                        ' linkType is not 3 or GetRealRt accepts it.
                        If getFldObj(oTable, oFld, fldId) AndAlso (oFld.linkType <> 3 OrElse GetRealRt(oFld)) Then
                            ' LinkPara is a comma list of "name=fieldId" items, each with an
                            ' optional ":x:y" suffix. For example, "a=12:1:0,b=15" gives two
                            ' items, and the first has name "a", field 12 and flags 1 and 0.
                            arrPara = Split(oFld.LinkPara, ",")
                            If Not IsArray(arrPara) Then
                                errWindow.errDebug(Me, CStr(112), "链接参数无效。", True)
                            Else
                                rtId = oFld.linkRtId
                                ub = UBound(arrPara)
                                ' Splitting an empty LinkPara yields one empty element. Setting ub
                                ' to -1 makes the loop below run zero times.
                                If ub = 0 Then
                                    If arrPara(0).length = 0 Then
                                        ub = -1
                                    End If
                                End If
                                cnt = 0
                                ' arrLink has one column per parameter. Row 0 holds the name, row
                                ' 1 the base type, row 2 the cell value, rows 3 and 4 the flags,
                                ' and row 5 the name again as the key for GetTransPara.
                                ReDim arrLink(5, ub)
                                ' cnt is the index of the last filled column. A skipped field
                                ' leaves its column empty, and only columns 0 to cnt are used
                                ' below.
                                cnt = -1
                                oLinkTable = Nothing
                                For idx = 0 To ub
                                    arrItem = Split(arrPara(idx), ":")
                                    arrKv = Split(arrItem(0), "=")
                                    linkFldId = arrKv(1)
                                    ' The field is searched for in the link's own table first.
                                    ' Failing that, getFldObj finds it and sets oLinkTable to its
                                    ' table, and fields found in neither place are skipped.
                                    oLinkFld = oTable.Fields.Item("F" & linkFldId)
                                    If oLinkFld Is Nothing Then
                                        If Not getFldObj(oLinkTable, oLinkFld, linkFldId) Then
                                            Continue For
                                        End If
                                    Else
                                        oLinkTable = oTable
                                    End If
                                    If oLinkFld IsNot Nothing Then
                                        cnt = cnt + 1
                                        arrLink(0, cnt) = arrKv(0)
                                        arrLink(1, cnt) = oLinkFld.BaseType
                                        ' The value is read at the clicked row and column,
                                        ' adjusted for the table's style inside GetVal.
                                        arrLink(2, cnt) = GetVal(oLinkFld, oLinkTable.style, CLng(r1), CLng(c1))
                                        arrLink(5, cnt) = arrKv(0)
                                        ' Explicit ":x:y" flags win. Otherwise LinkEditMode below
                                        ' 2 gives flags (1,0) and 2 or more gives (0,1); row 4 set
                                        ' to 1 marks the value for transfer to a new case.
                                        If UBound(arrItem) > 0 Then
                                            arrLink(3, cnt) = arrItem(1)
                                            arrLink(4, cnt) = arrItem(2)
                                        ElseIf oFld.LinkEditMode < 2 Then
                                            arrLink(3, cnt) = 1
                                            arrLink(4, cnt) = 0
                                        Else
                                            arrLink(3, cnt) = 0
                                            arrLink(4, cnt) = 1
                                        End If
                                    End If
                                Next
                                ' linkType 2 opens an external address. For example, linkUrl
                                ' "p.aspx" with a=5 and b=7 becomes "p.aspx?a=5|b=7", which is
                                ' passed on to openLinkBlank.
                                If oFld.linkType = 2 Then
                                    url = oFld.linkUrl
                                    If cnt >= 0 Then
                                        url &= "?"
                                    End If
                                    For idx = 0 To cnt
                                        If idx = 0 Then
                                            url = url & arrLink(0, idx) & "=" & arrLink(2, idx)
                                        Else
                                            url = url & "|" & arrLink(0, idx) & "=" & arrLink(2, idx)
                                        End If
                                    Next
                                    Server.Transfer("openLinkBlank.aspx?newUrl=" & Server.UrlEncode(url))
                                    Return
                                End If
                                rcId = ""
                                ' GetLinkCaseRcId looks up the target case from the collected
                                ' parameters. It fills rcId and bLinkReadOnly, and on failure its
                                ' errDescription is shown.
                                If Not oEsm.GetLinkCaseRcId(linkRcId, arrLink, cnt, oFld.linkRtId, rcId, bLinkReadOnly, oFld.LinkEditMode) Then
                                    errWindow.errDebug(Me, CStr(112), oEsm.errDescription, True)
                                ElseIf Not (Len(rcId) = 0 And oFld.LinkEditMode < 2) Then
                                    ' This runs when a case was found, or when none was found but
                                    ' LinkEditMode is 2 or more, which opens a new case. With no
                                    ' case and a lower mode, url stays empty and the window just
                                    ' closes.
                                    bReadOnly = False
                                    ' The case opens read-only when the lookup says so, when
                                    ' LinkEditMode is 0, or when the user lacks template right 4
                                    ' on rtId.
                                    If bLinkReadOnly OrElse oFld.LinkEditMode = 0 Then
                                        bReadOnly = True
                                    ElseIf Not oEsm.GetTmpAcl_withUser(rtId, thisConn.m_state.userId, CType(4, ESCore.Enum_TmpAcl)) Then
                                        bReadOnly = True
                                    End If
                                    If Not bReadOnly Then
                                        ' main.aspx receives "B" with isReadOnly 0 for editing,
                                        ' and "R" with 1 for viewing.
                                        flag = "B"
                                        readOnlyFlag = 0
                                    Else
                                        flag = "R"
                                        readOnlyFlag = 1
                                    End If
                                    Session("isLink") = True
                                    If rcId <> "" Then
                                        url = String.Format("../Appfunc/main.aspx?repref={0}&rcId={1}&flag={2}&aepUrl=rcFrame.aspx&isReadOnly={3}&isLink=1", rtId, rcId, flag, readOnlyFlag)
                                    Else
                                        ' A new case is always opened editable. Values flagged for
                                        ' transfer go to Session("TransPara"), and hasTransData
                                        ' tells main.aspx whether any exist.
                                        hasTrans = Me.GetTransPara(arrLink)
                                        url = String.Format("../Appfunc/main.aspx?repref={0}&rcId={1}&flag={2}&aepUrl=rcFrame.aspx&isReadOnly={3}&isLink=1&hasTransData={4}", rtId, "", "B", 0, IIf(hasTrans, 1, 0))
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                idPara = Request.QueryString("id")
                If Not String.IsNullOrEmpty(idPara) Then
                    linkId = ""
                    ' "id" takes the form "caseId" or "x:workItemId". For example, "12:34" opens
                    ' work item 34, while "12" or "12:" opens case 12.
                    ids = idPara.Split(":"c)
                    If ids.Length <> 0 Then
                        If ids.Length > 1 AndAlso ids(1).Length > 0 Then
                            linkId = ids(1)
                            oWorkItem = New ESCore.ESWorkItem
                            oWorkItem.connect(thisConn.m_state)
                            ' The template and case ids come from the loaded work item.
                            ' Session("dowi") is set before moving on to main.aspx.
                            oWorkItem.GetOne(linkId, Nothing)
                            rtId = oWorkItem.rtId
                            rcId = oWorkItem.RcId
                            Session("dowi") = True
                            url = String.Format("../Appfunc/main.aspx?repref={0}&wiId={1}&flag={2}&aepUrl=rcFrame.aspx&isReadOnly={3}&rcid={4}", rtId, linkId, "B", 0, rcId)
                        Else
                            oRepCase = New ESCore.ESRepCase
                            oRepCase.connect(thisConn.m_state)
                            linkId = ids(0)
                            ' A case id that can't be loaded, or that has no template, leaves url
                            ' empty, so the window is closed.
                            If oRepCase.GetOne(linkId) Then
                                If Not String.IsNullOrEmpty(oRepCase.rtId) Then
                                    rtId = oRepCase.rtId
                                    url = String.Format("../Appfunc/main.aspx?repref={0}&rcId={1}&flag={2}&aepUrl=rcFrame.aspx&isReadOnly={3}&isLink=1&showErr={4}", rtId, linkId, "B", 0, True)
                                End If
                            End If
                            oRepCase = Nothing
                        End If
                    End If
                End If
            End If
            ' Server.Transfer ends the current response. The closing script below is therefore
            ' written only when no target URL was produced.
            If Not String.IsNullOrEmpty(url) Then
                Server.Transfer(url)
                Return
            End If
        End If
        ' This script clears the opener and closes the pop-up window that was opened for the link.
        Response.Write("<script type='text/javascript' language='javascript'>window.opener=null;window.close()</script>")
    End Sub

    ''' <summary>
    ''' The function groups flagged values by parameter name and stores the groups in the session
    ''' for the new case. For example, (a,5,flag 1), (a,6,flag 1) and (b,7,flag 0) give {a: [5,6]}
    ''' and return True.
    ''' </summary>
    Private Function GetTransPara(ByRef arrPara As System.Array) As Boolean
        Dim hsTrans As Hashtable = New Hashtable
        Dim i As Integer
        ' The loop spans the full width of the array, including unfilled columns. Their row 4 is
        ' Nothing, which never equals 1, so they are ignored.
        Dim cnt As Integer = arrPara.GetLength(1) - 1
        Dim lst As ArrayList
        For i = 0 To cnt
            If arrPara(4, i) = 1 Then
                If hsTrans.ContainsKey(arrPara(5, i)) Then
                    lst = hsTrans(arrPara(5, i))
                Else
                    lst = New ArrayList
                    hsTrans.Add(arrPara(5, i), lst)
                End If
                lst.Add(arrPara(2, i))
            End If
        Next
        ' Session("TransPara") is written only when at least one value was flagged. With none, any
        ' earlier entry is left as it is.
        If hsTrans.Count > 0 Then
            Session("TransPara") = hsTrans
        End If
        Return hsTrans.Count > 0
    End Function

    ''' <summary>
    ''' GetVal returns the stored "v" of a field's cell, or vbEmpty when the template has no entry
    ''' for the field.
    ''' </summary>
    Public Function GetVal(ByRef f As ESCore.ESxlField, ByVal style As ESCore.CESEnum_TabStyle, ByVal r As Long, ByVal c As Long) As Object
        Dim oValue As Object
        Dim hm As String
        Dim col, row As Long
        Dim oFXe As XmlElement
        ' SheetId counts from 1, while ArrV is indexed from 0.
        Dim sheetIdx As Integer = f.SheetId - 1
        row = r
        col = c
        oFXe = moTpRoot.SelectSingleNode("t/f[@i=" & f.Id & "]")
        If oFXe Is Nothing Then
            Return vbEmpty
        End If
        ' Style 1 takes both row and column from the template, style 2 only the column, and style
        ' 3 only the row. For example, style 2 with r=5, c=9 and template c=3 reads row 5, column
        ' 3.
        If style = 1 Then
            row = CLng(oFXe.GetAttribute("r"))
            col = CLng(oFXe.GetAttribute("c"))
        ElseIf style = 2 Then
            col = CLng(oFXe.GetAttribute("c"))
        ElseIf style = 3 Then
            row = CLng(oFXe.GetAttribute("r"))
        ElseIf style = 4 Then
            ' For style 4, the template's "hm" value picks which index is fixed: 1 fixes the
            ' column and 2 fixes the row. Other values keep the clicked cell.
            hm = oFXe.GetAttribute("hm")
            If CDbl(hm) = 1 Then
                col = CLng(oFXe.GetAttribute("c"))
            ElseIf CDbl(hm) = 2 Then
                row = CLng(oFXe.GetAttribute("r"))
            End If
        End If
        oValue = thisBookData.ArrV(sheetIdx)(row)(col).item("v")
        Return oValue
    End Function
End Class
