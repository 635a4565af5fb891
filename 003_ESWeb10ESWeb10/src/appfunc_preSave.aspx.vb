Imports ESCore
Imports ESCommon
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.Web.HttpUtility
''' <summary>
''' Code-behind for the step that runs after a form's save is requested. On the first request it
''' copies query values into ViewState and, where the work item has next tasks, fills a grid of
''' tasks. It then does one of four things: temp-saves, sends the work item back, saves at once, or
''' shows the dialog and waits for btnSave. Each path ends by writing client script that calls
''' functions on the parent window.
''' </summary>
Public Class Appfunc_preSave
    Inherits ESBasePage
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents btnSave As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents PanelGen As System.Web.UI.WebControls.Panel
    Protected WithEvents txtRtId As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtUserName As System.Web.UI.WebControls.TextBox
    Protected WithEvents PanelTime As System.Web.UI.WebControls.Panel
    Protected WithEvents txtTimeDesc As System.Web.UI.WebControls.TextBox
    Protected WithEvents PanelWf As System.Web.UI.WebControls.Panel
    Protected WithEvents GridUser As System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' Holds "1" only after setInterface has bound next tasks into GridUser; getNextWfts returns an
    ''' empty list for any other value, and the temp-save and send-back paths set it to 0.
    ''' </summary>
    Protected WithEvents hidMbHasNextTask As System.Web.UI.HtmlControls.HtmlInputHidden

    Private moRcXml As New XmlDocument
    Private thisBookData As BookData
    Private thisBook As BookProp
    ''' <summary>
    ''' Session hashtable of book data keyed by the "k" query value; case_saveLast writes the
    ''' current entry back into it.
    ''' </summary>
    Private mhBookDatas As Hashtable

    Private m_oEm As New ESM
    ''' <summary>
    ''' Connected in Page_Load before setInterface runs, because NewRcInfo loads the template
    ''' through it and Page_Load then reads its Prop values.
    ''' </summary>
    Dim moTmp As New ESTmp
    ''' <summary>
    ''' Filled with the template name by NewRcInfo.
    ''' </summary>
    Public a_sRptName As String = ""

    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' Init runs before Load, so the session table is in place when Page_Load looks up the book
        ' by key.
        mhBookDatas = Session("bookDatas")

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without a connection in session the page reports an error and does nothing else.
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If
        Dim script As String

        If IsPostBack = False Then
            ' The key is read from the query only on the first request; on the btnSave postback it
            ' comes back from ViewState, so both requests work on the same book.
            Me.ViewState("thisBookKey") = Request.QueryString.Item("k")
        End If
        ' Runs on postbacks too, so btnSave_Click and case_save see the same thisBook as the first
        ' request.
        thisBookData = CType(mhBookDatas.Item(Me.ViewState("thisBookKey")), BookData)

        thisBook = thisBookData.thisBook
        If IsPostBack = False Then

            If Not (mRm Is Nothing) Then
                Me.Page.DataBind()
            End If
            Me.ViewState("repref") = Request.QueryString.Item("repref")
            Me.ViewState("rcId") = Request.QueryString.Item("rcId")
            Me.ViewState("wiNo") = Request.QueryString.Item("wiNo")
            If Not (Request.QueryString.Item("wiId")) Is Nothing Then
                Me.ViewState("wiId") = Request.QueryString.Item("wiId")
            Else
                Me.ViewState("wiId") = ""
            End If

            ' Keeps the raw query string for case_saveLast, minus the submit pair; for example
            ' "k=1&repref=R&submit=x" becomes "k=1&repref=R".
            Me.ViewState("para") = Request.ServerVariables("QUERY_STRING")
            Me.ViewState("para") = Me.ViewState("para").replace("&submit=" & Request.QueryString("submit"), "")

            Dim hideStr As Boolean = False

            ' hide=1 forces the no-dialog branch below, the same as a template that does not pop a
            ' window on save.
            If Not (Request.QueryString.Item("hide") Is Nothing) Then
                If Request.QueryString.Item("hide") = "1" Then
                    hideStr = True
                End If
            End If
            If Not (Request.QueryString.Item("aepUrl") Is Nothing) Then
                Me.ViewState("aepUrl") = Request.QueryString.Item("aepUrl")
            Else
                Me.ViewState("aepUrl") = ""
            End If
            If Not (Request.QueryString.Item("flag") Is Nothing) Then
                Me.ViewState("flag") = Request.QueryString.Item("flag")
            Else
                Me.ViewState("flag") = ""
            End If
            ' The connection must come before setInterface, since NewRcInfo calls moTmp.GetOne.
            moTmp.conn(thisConn.m_state, "")
            setInterface()
            ' The template flags are cached in ViewState because case_saveLast may run on the
            ' btnSave postback, where moTmp is a new object that has not been loaded.
            Me.ViewState("popMsgOnSave") = moTmp.Prop.PromptNext
            Me.ViewState("tmpPropPromptPrint") = moTmp.Prop.PromptPrint

            Me.ViewState("tmpPropNoPromptAfterSave") = moTmp.Prop.noPromptAfterSave

            ' Temp save skips task selection; with the hidden flag at 0, getNextWfts sends no
            ' handlers to CaseSave.
            If Request.QueryString.Item("submit") = "btnSaveTempWi" Then
                PanelWf.Visible = False '暂存不允许选择下一任务
                hidMbHasNextTask.Value = 0
                case_saveTempWi()
                Exit Sub
            End If

            If Request.QueryString.Item("submit") = "btnUntreadWi" Then
                PanelWf.Visible = False
                hidMbHasNextTask.Value = 0
                case_UntreadWi()
                Exit Sub
            ElseIf Not moTmp.Prop.PopWinOnSave OrElse hideStr Then '无弹框出现
                If PanelWf.Visible = False Then
                    case_save()
                    Exit Sub
                End If
            End If

            ' Reached only when the dialog must stay open: the parent is told it is showing and
            ' the waiting overlay is removed, and the save then waits for btnSave.
            script = script & "window.parent.preSaveDialogIsShow();"
            script = script & putOffDiv()
            errWindow.innerScript(Me, script, "javascript", "showMsgClientScript", True, 0)

        End If

    End Sub

    '设置界面：
    Public Sub setInterface()
        ' The header text boxes are filled first, so they are set even when the task panel is
        ' hidden below.
        NewRcInfo()
        ' With no work item id there is no workflow step to pass on, so no task choice is offered.
        If Me.ViewState("wiId") = "" Or Me.ViewState("wiId") Is Nothing Then
            PanelWf.Visible = False
            Exit Sub
        End If
        '绑定可流转的Task：
        Dim NextWfts As String = ""

        Call m_oEm.connect(thisConn.m_state, thisConn.localDBKey, 1)
        ' CheckNextWfts returns the next tasks as an XML string through NextWfts; a failed call is
        ' raised as an error.
        If Not m_oEm.CheckNextWfts(thisBook.kk, thisBook.RtId, thisBook.RcId, thisBook.piId, thisBook.wftId, NextWfts) Then
            Err.Raise(m_oEm.errNumber, , m_oEm.errDescription)
        End If

        ' An empty result hides the panel and leaves hidMbHasNextTask unset, so no handlers are
        ' sent on save.
        If NextWfts.Trim() = "" Then
            PanelWf.Visible = False
            Exit Sub
        End If

        Dim oNextWfts As XmlDocument = New XmlDocument()
        Try
            ' Unparsable task XML is reported with its position, and the save button is hidden.
            oNextWfts.LoadXml(NextWfts)
        Catch ex As XmlException
            errWindow.errDebug(Me, ex.LinePosition, ex.Message, True)
            btnSave.Visible = False
            Exit Sub
        End Try

        Dim oTaskElement As XmlElement = oNextWfts.DocumentElement
        ' Expects a root element whose Task children carry the Name, ExceptCom, Roles, Depts, Id
        ' and AssignedUsers attributes; GetAttribute gives "" for any that are missing.
        Dim oNodes As XmlNodeList = oTaskElement.SelectNodes("Task")
        Dim nodeCount As Integer = oNodes.Count


        If nodeCount = 0 Then
            PanelWf.Visible = False
            Exit Sub
        End If

        '构建下一步可选任务
        Dim dTbl As DataTable = New DataTable
        Dim dCol As DataColumn

        ' The name column is "fld0" and is written by index 0 in the loop.
        dCol = New DataColumn("fld" & 0) '名称
        dTbl.Columns.Add(dCol)
        dCol = New DataColumn("ExceptCom") '排除的组织
        dTbl.Columns.Add(dCol)
        dCol = New DataColumn("Roles") '可发送的角色
        dTbl.Columns.Add(dCol)
        dCol = New DataColumn("Depts") '可发送的组织
        dTbl.Columns.Add(dCol)
        ' The column is created as "rtId" but written as "RtId"; DataTable column lookup ignores
        ' case here, so both name the same column, which GridUser_ItemDataBound reads as "rtId".
        dCol = New DataColumn("rtId")
        dTbl.Columns.Add(dCol)
        dCol = New DataColumn("tId")
        dTbl.Columns.Add(dCol)
        '增加 可指定的用户列,按样式结构增加，模版中会用到
        dCol = New DataColumn("AssignedUsers")
        dTbl.Columns.Add(dCol)

        Dim nodeItem As XmlElement, wftName As String

        ' One grid row per Task element, in document order.
        For i As Integer = 0 To nodeCount - 1

            Dim drNew As DataRow = dTbl.NewRow
            nodeItem = CType(oNodes.Item(i), XmlElement)
            wftName = nodeItem.GetAttribute("Name")
            drNew(0) = wftName
            Dim etype As String = nodeItem.GetAttribute("ExceptCom")
            drNew.Item("ExceptCom") = etype
            Dim roles As String = nodeItem.GetAttribute("Roles")
            drNew.Item("Roles") = roles
            Dim deps As String = nodeItem.GetAttribute("Depts")
            drNew.Item("Depts") = deps
            drNew.Item("RtId") = thisBook.RtId
            drNew.Item("tId") = nodeItem.GetAttribute("Id")

            Dim iValue As String = nodeItem.GetAttribute("AssignedUsers")
            drNew.Item("AssignedUsers") = iValue

            dTbl.Rows.Add(drNew)
        Next

        '24810: ES10 表单点保存后，弹出的下一步界面不悬浮
        With GridUser
            ' The grid markup must define at least two columns for these header assignments.
            .Columns(0).HeaderText = mRm.GetString("S00048")       '任务 
            .Columns(1).HeaderText = mRm.GetString("S00149")  '可指定处理人
            .HeaderStyle.BackColor = Drawing.Color.FromName(Application.Item("thBgColor"))
            .DataSource = dTbl
            .DataBind()
            .Attributes.Add("style", "border:1px;border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid;width:96%;")
        End With
        ' Posted back in the hidden input, this tells getNextWfts on the btnSave request to read
        ' the grid.
        hidMbHasNextTask.Value = 1
    End Sub
    Public Sub NewRcInfo()

        ' Loads the template chosen by repref; on failure the error is shown, and the fields below
        ' are still set from moTmp.
        If moTmp.GetOne(Me.ViewState("repref"), 1) = False Then
            errWindow.errDebug(Me, moTmp.errNumber - vbObjectError, moTmp.errDescription, True)
        End If

        a_sRptName = moTmp.rtName
        txtRtId.Text = moTmp.rtName


        txtUserName.Text = thisConn.m_state.userName

        ' Today's server date in the server culture's short format.
        txtTimeDesc.Text = Today.ToShortDateString
    End Sub
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.ServerClick
        case_save()
    End Sub

    ''' <summary>
    ''' Returns True only when CaseSave succeeds; updId and savePrompt are filled by CaseSave
    ''' through ByRef and passed on to case_saveLast.
    ''' </summary>
    Private Function case_saveBook(Optional ByVal saveTempWi As Boolean = False, Optional ByRef updId As String = "", Optional ByRef savePrompt As String = "") As Boolean
        Dim retValue As Boolean = False

        '入口时确认连接状态
        Call m_oEm.connect(thisConn.m_state, thisConn.localDBKey, 1)

        Dim bWiIsAvalidity As Boolean = False '工作项是否可用
        '还要判断工作项是否被其他人　提交
        If thisBook.IsNew = False AndAlso Not String.IsNullOrEmpty(thisBook.WiId) Then
            ' checkoutState reports through bWiIsAvalidity whether this session may still submit
            ' the work item; a failed call is raised as an error.
            If m_oEm.checkoutState(thisBook.RcId, thisBook.WiId, thisConn.m_state.sesId, bWiIsAvalidity) = False Then
                Err.Raise(m_oEm.errNumber,, m_oEm.errDescription)
            Else
                If bWiIsAvalidity = False Then
                    Dim script As String = String.Empty
                    script &= "alert('" & mRm.GetString("S24575") & "');"
                    ' The parent is sent back to the decoded aepUrl with "?" and an empty message;
                    ' JavaScriptStringEncode keeps quotes in the URL from ending the script
                    ' string.
                    script &= "parent.handleSaveResponse(""" & System.Web.HttpUtility.JavaScriptStringEncode(Server.UrlDecode(Me.ViewState("aepUrl")) & "?") & """,""" & "" & """);" & vbCrLf

                    errWindow.innerScript(Me, script, "javascript", "poplist", True, 0)
                    retValue = False
                    Exit Function

                End If
            End If
        End If

        Dim NextWfts As String = ""
        ' Chosen handlers as "taskId-user" items, or "" when there is no task grid.
        Dim iNextWfts As String = getNextWfts()

        ' saveTempWi is passed through to CaseSave, and the next-task list passes through
        ' iNextWfts.
        If m_oEm.CaseSave(thisBook.kk, thisBook.RtId, thisBook.RcId, thisBook.IsNew, thisBook.WiId _
                          , thisBook.wftId, thisBook.wftName, _
                          saveTempWi, 0 _
                          , iNextWfts _
                          , Nothing, NextWfts, False, savePrompt, updId, Nothing, False, "", thisBook.bWiIsReadOnly) = False Then

            ' Subtracting vbObjectError turns the COM-style error number into the page's own
            ' numbering.
            errWindow.errDebug(Me, m_oEm.errNumber - vbObjectError, m_oEm.errDescription, True)
            Return False
        End If

        retValue = True

        Return retValue
    End Function
    '调用第三方服务，接收回写的服务返回的doto,doing信息，向第三方传值
    ''appConfig 配置文件的相对路径，格式 ~/***/... 根目录下，有标识
    Private Function Invoke3PartyWS(ByVal isNew As Boolean, ByVal appConfig As String, ByVal oDotoList As XmlDocument) As Boolean
        Dim wsSourceMethodName As String
        Dim wsInput As XmlElement
        Dim wsInputList As XmlNodeList

        Dim wsOutputList As XmlNodeList

        Dim wsEle As XmlElement

        Dim protocol As String
        Dim ws_url As String
        If isNew Then   '新建
            '取得oDotoList中新建的工作项
            wsOutputList = oDotoList.SelectNodes("todo/wi")
        Else
            '取得oDotoList中所有工作项
            wsOutputList = oDotoList.SelectNodes("doing/wi")
        End If
        If wsOutputList Is Nothing Then Exit Function

        '读取配置文件中的配置信息
        Dim xddoc As Object = PubWeb.GetAppConfigXml(Me.Page.Server.MapPath("~") & "\" & appConfig)
        If xddoc Is Nothing Then Exit Function
        Dim wsElement As XmlElement = xddoc.DocumentElement
        ' The absolute path "/ws" means the config document's root element must itself be named
        ' ws.
        wsElement = wsElement.SelectSingleNode("/ws")
        If wsElement Is Nothing Then Exit Function

        ws_url = wsElement.Attributes.Item("url").Value()

        protocol = wsElement.Attributes.Item("protocol").Value

        If isNew Then   '新建
            wsEle = wsElement.SelectSingleNode("methods/method[@std='insert']")
            If wsEle Is Nothing Then Exit Function
            wsSourceMethodName = wsEle.GetAttribute("name")

            wsInput = wsEle
            wsInputList = wsInput.SelectNodes("inparams/param") '程序中代码处理接受的参数
        Else
            wsEle = wsElement.SelectSingleNode("methods/method[@std='update']")
            If wsEle Is Nothing Then Exit Function
            wsSourceMethodName = wsEle.GetAttribute("name")

            wsInput = wsEle
            wsInputList = wsInput.SelectNodes("inparams/param")
        End If
        For Each wi As XmlElement In wsOutputList
            Dim param As New Hashtable
            '遍历用户配置参数
            For Each inParam As XmlElement In wsInputList
                '构建相应参数
                If inParam.GetAttribute("field") = String.Empty Then
                    ' Parameter names must be unique within a method, because Hashtable.Add throws
                    ' on a repeated key.
                    param.Add(inParam.GetAttribute("name"), inParam.GetAttribute("def"))
                Else
                    param.Add(inParam.GetAttribute("name"), wi.GetAttribute(inParam.GetAttribute("field")))
                End If

            Next
            '调用第三方webservices
            Try
                ' An exception from one call does not stop the remaining work items from being
                ' sent.
                publicCls.InvokeWebServices(ws_url, wsSourceMethodName, protocol, param)
            Catch
            End Try

        Next

    End Function
    ''' <summary>
    ''' Both outcomes remove the waiting overlay. On failure the batch page (saveByXl.aspx) is also
    ''' given an error response, and on success the post-save script is built.
    ''' </summary>
    Private Sub case_save()
        Dim updId As String = "", savePrompt As String = ""
        If case_saveBook(, updId, savePrompt) = False Then
            errWindow.innerScript(Me, putOffDiv(), "javascript", "showMsgClientScript", True, 0)
            If Me.ViewState("aepUrl") = "saveByXl.aspx" Then
                Dim str As String = "parent.handleSaveResponse('', '保存出错');"
                errWindow.innerScript(Me, str, "javascript", "errorOnSaveCase", True, 0)
            End If
            Exit Sub
        Else
            errWindow.innerScript(Me, putOffDiv(), "javascript", "showMsgClientScript", True, 0)
            case_saveLast(, updId, savePrompt)
        End If

    End Sub

    ''' <summary>
    ''' Any exception is reported with code -852 and the client is sent back through doCancel; on
    ''' success case_saveLast runs with its own message and isTempSave set, so no print window is
    ''' offered.
    ''' </summary>
    Private Sub case_saveTempWi()
        Try

            Dim updId As String = "", savePrompt As String = ""
            If case_saveBook(True, updId, savePrompt) = False Then
                errWindow.innerScript(Me, putOffDiv(), "javascript", "showMsgClientScript", True, 0)
                goBackAtClient()
                Exit Sub
            Else
                errWindow.innerScript(Me, putOffDiv(), "javascript", "showMsgClientScript", True, 0)
            End If

        Catch ex As Exception
            errWindow.innerScript(Me, putOffDiv(), "javascript", "showMsgClientScript", True, 0)
            errWindow.errDebug(Me, -852, ex.Message, True)
            goBackAtClient()
            Exit Sub
        End Try
        case_saveLast(mRm.GetString("S00316"), , , True)
    End Sub

    Private Sub case_UntreadWi()
        Dim bWiIsAvalidity As Boolean = False '工作项是否可用 
        Dim wiId As String = Me.ViewState("wiId")

        Try
            Dim savePrompt As String

            '入口时确认连接状态
            Call m_oEm.connect(thisConn.m_state, thisConn.localDBKey, 1)
            ' Sends the work item back; failures hide the overlay, report the error and cancel on
            ' the client before any post-save script is written.
            If m_oEm.BackWorkItem(thisBook.WiId, "", thisBook.RcId, thisBook.RtId, thisBook.kk, thisBook.bSaveRetData, savePrompt) = False Then
                errWindow.innerScript(Me, putOffDiv(), "javascript", "showMsgClientScript", True, 0)
                errWindow.errDebug(Me, m_oEm.errNumber, m_oEm.errDescription, True)
                goBackAtClient()
                Exit Sub
            Else
                errWindow.innerScript(Me, putOffDiv(), "javascript", "showMsgClientScript", True, 0)
            End If

        Catch ex As Exception
            errWindow.innerScript(Me, putOffDiv(), "javascript", "showMsgClientScript", True, 0)
            errWindow.errDebug(Me, -852, ex.Message, True)
            goBackAtClient()
            Exit Sub
        End Try
        ' With no savePrompt passed, this message is the one shown after the send-back.
        case_saveLast(mRm.GetString("S00317"))

    End Sub
    ''' <summary>
    ''' Message order: a non-empty savePrompt from CaseSave wins, then msg, then the default
    ''' resource text. For example, the send-back path passes its text with no savePrompt, so that
    ''' text is shown.
    ''' </summary>
    Private Sub case_saveLast(Optional ByVal msg As String = "", Optional ByVal updId As String = "", Optional ByVal savePrompt As String = "", Optional ByVal isTempSave As Boolean = False)
        '转到主界面
        Dim stay As Boolean
        Dim script As String, url As String = ""
        '-- 24109
        If savePrompt = "" Then
            If msg = "" Then
                msg = mRm.GetString("S00146")
            End If
        Else '可能处于2种状态：无提示再保存 & 保存后仍有提示 & 还存在case_saveLast("xxx")情况呢
            msg = savePrompt
        End If

        '保存后动作
        script = ""
        ' Builds the return query from the saved one, dropping ifBack, wiId and wiNo so the next
        ' page does not reopen this work item; "k=1&repref=R&wiId=9&wiNo=2" becomes
        ' "k=1&repref=R".
        url = Me.ViewState("para")
        url = url.Replace("&ifBack=1", "")
        url = url.Replace("ifBack=1", "")
        url = url.Replace("&wiId=" & Me.ViewState("wiId"), "")
        url = url.Replace("&wiNo=" & Me.ViewState("wiNo"), "")

        ' repref is also dropped when the session holds no repref.
        If Session("repref") = "" Then
            url = url.Replace("&repref=" & Me.ViewState("repref"), "")
            url = url.Replace("repref=" & Me.ViewState("repref"), "")
        End If

        ' A removal at the front can leave a leading "&", which is trimmed here.
        If Microsoft.VisualBasic.Left(url, 1) = "&" Then
            url = Mid(url, 2)
        End If
        If Me.ViewState("popMsgOnSave") Is Nothing Then
            Me.ViewState("popMsgOnSave") = True
        End If

        ' stay goes to checkInAtLeave; it is cleared for a new book that prompts after save, and
        ' that book's kk and repref are remembered in session.
        stay = True

        If thisBook.IsNew AndAlso Me.ViewState("popMsgOnSave") Then '保存后仍然有提示
            Session("lastKK") = thisBook.kk '记录何时何处保存了一个表单，便于后来更改模式比较
            Session("lastRepref") = Me.ViewState("repref")
            stay = False
        End If

        ' The outer-login flag is used once and cleared at once.
        Dim om As String = Session("OuterLoginState")
        Session("OuterLoginState") = Nothing
        ' HTML-encodes the text, then turns line breaks into <br> (CRLF before LF and CR, so one
        ' CRLF yields one tag) and spaces into &nbsp;.
        msg = System.Web.HttpUtility.HtmlEncode(msg). _
            Replace(vbCrLf, "<br>"). _
            Replace(" ", "&nbsp;"). _
            Replace(vbLf, "<br>"). _
            Replace(vbCrLf, "<br>"). _
            Replace(vbCr, "<br>")
        ' Repeats until no pairs remain: "<br><br><br>" gives "<br><br>" on the first pass and
        ' "<br>" on the second.
        Do While InStr(msg, "<br><br>") > 0
            msg = msg.Replace("<br><br>", "<br>")
        Loop
        Dim etmp1 = thisBook.bLogoutAfterCommit

        '模板级的提交后直接退出
        If (om = "1") Or etmp1 Then       '外登录中的直接退出 ,模板级的提交后直接退出

            Dim oXmlDoc As XmlDocument = New XmlDocument, xn As XmlElement

            ' The template XML is kept encrypted in the book data, and its popNext attribute must
            ' parse as an integer for CInt.
            oXmlDoc.LoadXml(PubWeb.Decrypt(thisBookData.TpXml, PubWeb.esSec_op.Tpxml))
            xn = oXmlDoc.DocumentElement
            Dim strPopNext As Integer = CInt(xn.GetAttribute("popNext"))
            ' Only a new book outside the batch page can offer a follow-up; every other case just
            ' leaves through handleSaveOut.
            If thisBookData.thisBook.IsNew And Me.ViewState("aepUrl") <> "saveByXl.aspx" Then
                If strPopNext = 0 Then '选择了“直接退出到主界面”
                    btnSave.Visible = False
                    script = script & "parent.handleSaveOut();" & vbCrLf
                ElseIf strPopNext <> 0 Then '选择了“继续创建一个同类任务”

                    msg = msg & "<br>" & mRm.GetString("S00148")
                    ' op=newCase with the same repref lets the parent open a fresh case of this
                    ' template inside Framemain.aspx.
                    url = url & "&op=newCase"
                    url = url & "&repref=" & Me.ViewState("repref")
                    script = script & "parent.handleSaveResponse(""../index.aspx"",""" & msg & """,""" & "" & """" & ",""" & System.Web.HttpUtility.JavaScriptStringEncode("../Main/Framemain.aspx?" & url) & """);" & vbCrLf
                End If
            Else
                script = script & "parent.handleSaveOut();" & vbCrLf
            End If
        Else
            Dim tmpPropPromptPrint As Integer = Me.ViewState("tmpPropPromptPrint")

            ' The print prompt needs all of these: not the batch page, a printable book, a nonzero
            ' PromptPrint and not a temp save.
            Dim bPopPrintWindow As Boolean = If(Me.ViewState("aepUrl") <> "saveByXl.aspx" AndAlso thisBook.canPrintCase AndAlso tmpPropPromptPrint <> 0 AndAlso isTempSave = False, True, False)

            Dim bPopNextWfForTempl As Boolean = If(thisBookData.thisBook.IsNew And Me.ViewState("aepUrl") <> "saveByXl.aspx" AndAlso Me.ViewState("popMsgOnSave"), True, False)
            ' The decoded aepUrl joined with the cleaned query, already quoted as a JavaScript
            ' string.
            Dim strEncodeAEP As String = "'" & System.Web.HttpUtility.JavaScriptStringEncode(Server.UrlDecode(Me.ViewState("aepUrl")) & "?" & url) & "'"

            ' 24723:模板属性中设置“保存时不提示继续创建”后，表单保存时仍然刷新父页面
            Dim strEncodeUrl As String = "''"

            ''增加判断条件 saveByXl.aspx
            If bPopNextWfForTempl Then '不在批量保存界面且是新建表单且弹出提示
                msg = msg & "<br>" & mRm.GetString("S00148")
                strEncodeUrl = "'" & System.Web.HttpUtility.JavaScriptStringEncode("main.aspx?" & url) & "'"
            Else
                ' The template can turn off the message after save, which blanks it.
                If Me.ViewState("tmpPropNoPromptAfterSave") Then
                    msg = ""
                End If
            End If

            If bPopPrintWindow Then
                stay = False
                ' OpenPrint takes the same arguments as handleSaveResponse, plus the print setting
                ' and a 1/0 flag for the new-case prompt.
                script = script & "parent.OpenPrint(" & strEncodeAEP & ",'" & msg & "','" & updId & "'," & strEncodeUrl & ",'" & CStr(tmpPropPromptPrint) & "','" & IIf(bPopNextWfForTempl, 1, 0) & "');" & vbCrLf
            Else
                script = script & "parent.handleSaveResponse(" & strEncodeAEP & ",'" & msg & "','" & updId & "'," & strEncodeUrl & ");" & vbCrLf
            End If
        End If

        errWindow.innerScript(Me, script, "javascript", "poplist", True, 0)

        ' The book data is stored back under its key so later pages in the session see its state
        ' after the save.
        mhBookDatas.Item(Me.ViewState("thisBookKey")) = thisBookData
        Session("bookDatas") = mhBookDatas

        '32486: ES10 保存之后一直有离开窗口的提示
        EsWebCore.checkInAtLeave(Me, Me.ViewState("thisBookKey"), stay, False)

    End Sub

    ''' <summary>
    ''' Hides the parent's notifier and waiting overlay, except when the parent is the batch page
    ''' saveByXl.aspx.
    ''' </summary>
    Private Function putOffDiv() As String
        Dim script As String = ""
        script &= "if(parent==null || parent==undefined) reutrn;"
        script &= "if(parent.location.href.indexOf('saveByXl.aspx')==-1){parent.getNotifier().hide();parent.ES.hidWaiting(false);}"

        Return script
    End Function

    Private Sub goBackAtClient()
        ' Runs the client-side doCancel function to leave the dialog.
        errWindow.innerScript(Me, "doCancel();", "JavaScript", "doCancel", False, 1)
    End Sub

    ''' <summary>
    ''' Each grid row gives one item of its hidden task id and chosen user joined by "-", so task
    ''' "T1" with user "u1" gives "T1-u1"; items are joined with "|" through PubWeb.f_appItemToList.
    ''' </summary>
    Private Function getNextWfts(Optional ByVal saveTemp As Boolean = False) As String
        If hidMbHasNextTask.Value <> "1" Then
            Return ""
        End If

        '普通保存
        Dim nextWfts As String = ""
        Dim i As Integer, userName As String, tId As String
        Dim itemCount As Integer = GridUser.Items.Count

        For i = 0 To itemCount - 1
            tId = CType(GridUser.Items.Item(i).FindControl("txtTId"), System.Web.UI.HtmlControls.HtmlInputHidden).Value
            userName = CType(GridUser.Items.Item(i).FindControl("txtUser"), System.Web.UI.HtmlControls.HtmlInputHidden).Value
            Call PubWeb.f_appItemToList(tId & "-" & userName, nextWfts, "|", True)
        Next
        Return nextWfts

    End Function

    '在绑定数据给Datagrid的子控件时，设置这些子控件的属性：
    Private Sub GridUser_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridUser.ItemDataBound
        ' Rows without the txtUser control, such as the header, are skipped.
        If e.Item.FindControl("txtUser") Is Nothing Then Exit Sub

        Dim txtUser As System.Web.UI.HtmlControls.HtmlInputHidden = CType(e.Item.FindControl("txtUser"), System.Web.UI.HtmlControls.HtmlInputHidden)
        Dim txtUserName As System.Web.UI.WebControls.TextBox = CType(e.Item.FindControl("txtUserName"), System.Web.UI.WebControls.TextBox)

        ' Rewritten for each row, so after binding it holds the AssignedUsers value of the last
        ' row bound.
        Session("AssignedUsers") = e.Item.DataItem("AssignedUsers")

        Dim s As String

        ' The select button opens popUp with the client ids of this row's hidden user field and
        ' name box, plus the row's ExceptCom, Roles, Depts and rtId; getNextWfts later reads the
        ' hidden field on postback.
        s = "javascript:var a=popUp(""" & txtUser.ClientID & """, """ & txtUserName.ClientID & """,""" & _
            e.Item.DataItem("ExceptCom") & """,""" & e.Item.DataItem("Roles") & """,""" & e.Item.DataItem("Depts") & """,""" & e.Item.DataItem("rtId") & """);"
        CType(e.Item.FindControl("btnSelect"), System.Web.UI.HtmlControls.HtmlInputButton).Attributes.Add("onclick", s)
        Dim hid As System.Web.UI.HtmlControls.HtmlInputHidden = CType(e.Item.FindControl("txtTId"), System.Web.UI.HtmlControls.HtmlInputHidden)
        If hid IsNot Nothing Then
            ' The task id is stored in the row so it posts back next to the chosen user.
            hid.Value = e.Item.DataItem("tId")
        End If

    End Sub

    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        moTmp = Nothing
    End Sub

End Class
