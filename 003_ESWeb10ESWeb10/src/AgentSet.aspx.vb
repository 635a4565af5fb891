''' <summary>
''' Lets the signed-in user view, edit, save and revoke the agent users stored for them, with an
''' optional date range and a per-agent scope of process templates. On the first request InitData
''' resets the form, then showData loads the stored setting through ESCore.ESAgentSet, and
''' SetTableData parses its AgentUsers XML into one table row per agent. The agent list travels
''' between server and browser in hidden fields. Ids, names, departments and scope values are joined
''' by commas, and per-agent template id lists are joined by "|" because each list is itself comma
''' separated. btn_save_Click rebuilds the XML from those hidden fields and saves it, while
''' tbn_revoke_Click revokes the setting and reloads the form.
''' </summary>
Public Class AgentSet
    Inherits ESBasePage

    Dim thisstyle As inc.styleInfo
    Dim KeyNameStyle As inc.esKeyNameForGet

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without a connection in session the page reports an error and stops before any data
        ' access.
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If
        If mRm Is Nothing = False Then Page.DataBind()
        ' Only the first request loads from storage; on postbacks the hidden fields keep the
        ' values the browser sends back, which the button handlers read.
        If IsPostBack = False Then
            ViewState("CurrentPageIndex") = 0

            Call InitData()
            Call showData()

        End If
    End Sub

    Private Sub InitData()
        ' Starts from an empty agent list with no end date; the begin calendar icon is shown and
        ' the end one hidden to match the no-date option.
        hidIds.Value = ""
        hidNames.Value = ""
        hidDepts.Value = ""
        hidDeptNames.Value = ""
        hidTmpIds.Value = ""
        hidTmps.Value = ""
        hidSphere.Value = ""
        rdoNoDate.Checked = True

        txtBeginDate.Text = Now().Date
        txtEndDate.Text = Now().Date
        SetImg()

        CalendarBegin.Style.Add("display", "")
        CalendarEnd.Style.Add("display", "none")

    End Sub

    Private Sub SetImg()
        With Me.CalendarBegin
            .Src = "../images/date.ico"
            .Border = 0
            .Style.Add("cursor", "pointer")
            ' Each icon's mouseover passes its own textbox id and icon id to calendarInit, so the
            ' begin and end icons fill different boxes.
            .Attributes.Add("onmouseover", "javascript:calendarInit(""" & Me.txtBeginDate.ID & """, """ & .ID & """)")
        End With
        With Me.CalendarEnd
            .Src = "../images/date.ico"
            .Border = 0
            .Style.Add("cursor", "pointer")
            .Attributes.Add("onmouseover", "javascript:calendarInit(""" & Me.txtEndDate.ID & """, """ & .ID & """)")
        End With
    End Sub
    Private Sub showData()
        Dim objAgentSet As New ESCore.ESAgentSet
        Dim strAgentUsers As String
        Dim table As New System.Web.UI.HtmlControls.HtmlTable
        Try

            ' The header row goes into divAgents before the stored setting is read, so the header
            ' still shows when GetCurrent fails or no agents are stored.
            Call SetTableTitle(table)

            objAgentSet.conn(thisConn.m_state)
            If objAgentSet.GetCurrent(thisConn.m_state.userId, True) = False Then Exit Sub
            strAgentUsers = objAgentSet.AgentUsers

            ' An empty AgentUsers string leaves nothing to revoke, so the revoke button is
            ' disabled and the date controls keep InitData's values.
            If strAgentUsers = "" Then
                tbn_revoke.Enabled = False

                Exit Sub
            End If
            With objAgentSet
                txtBeginDate.Text = .BeginTime
                ' A DueTime equal to 1900/1/1 leaves the end box with its current text.
                If .DueTime <> CDate("1900/1/1") Then txtEndDate.Text = .DueTime
                CalendarBegin.Visible = False
                ' Style 0 is the no-date option and 1 the dated one; the end calendar icon is
                ' hidden for style 0, matching btn_save_Click, which only sets DueTime for style
                ' 1.
                rdoNoDate.Checked = .style = 0
                rdoAuto.Checked = .style = 1
                Dim strStyle As String
                If rdoNoDate.Checked Then strStyle = "none" Else : strStyle = ""
                CalendarEnd.Style.Add("display", strStyle)
            End With
            Call SetTableData(strAgentUsers, table)
        Catch ex As Exception
            ' Rethrows as a plain Exception whose message carries the full text of the original,
            ' so callers no longer see the original exception type.
            Throw New Exception(ex.ToString)
        Finally
            objAgentSet = Nothing
        End Try
    End Sub
    Private Sub SetTableTitle(ByRef table As System.Web.UI.HtmlControls.HtmlTable)

        table.CellPadding = 0
        table.CellSpacing = 0
        table.Width = "100%"
        table.ID = "tbAgent"

        Dim row As System.Web.UI.HtmlControls.HtmlTableRow
        Dim cell As System.Web.UI.HtmlControls.HtmlTableCell

        row = New System.Web.UI.HtmlControls.HtmlTableRow

        row.ID = "AGTitle"

        Dim i As Integer
        ' Seven cells: cells 0 and 1 hold hidden ids, 2 to 5 take captions, and 6 stays empty
        ' above each row's delete button, so SetTableData builds rows with the same layout.
        For i = 0 To 6
            cell = New System.Web.UI.HtmlControls.HtmlTableCell
            row.Cells.Add(cell)
        Next
        row.Cells(0).InnerHtml = "AgentUserId"
        row.Cells(0).Style.Add("display", "none")
        row.Cells(1).InnerHtml = "AgentTmpIds"
        row.Cells(1).Style.Add("display", "none")
        row.Cells(2).InnerHtml = mRm.GetString("S00328") 'Department Name
        row.Cells(3).InnerHtml = mRm.GetString("S00321") 'User Name
        row.Cells(4).InnerHtml = mRm.GetString("S00578")  '授权模式
        row.Cells(5).InnerHtml = mRm.GetString("S00589") '流程模板
        row.BgColor = "#c9d7e4"
        row.Height = "24px"
        table.Rows.Add(row)
        divAgents.Controls.Add(table)
    End Sub

    Private Sub SetTableData(ByVal sAgentInfo As String, ByRef table As System.Web.UI.HtmlControls.HtmlTable)

        Dim xmlDoc As New Xml.XmlDocument
        Dim objSa As New ESSa10.ESUser

        Dim i, j, nCount As Integer
        Dim sDeptName, sDeptNameT, sUserId, sUserIds, sUserName, sUserNameT, sAgentStyle, sAgentStyleT, sAgentSphere, sAgentSphereT, sTmpNames, sTmpNamesT, sTmpIdsT, sTmpNamesAll As String

        Try
            xmlDoc.LoadXml(sAgentInfo)
            Dim xmlEle As Xml.XmlElement = xmlDoc.DocumentElement
            objSa.conn(thisConn.m_state)

            nCount = xmlEle.ChildNodes.Count

            For i = 0 To nCount - 1
                With xmlEle.ChildNodes(i)

                    ' Attributes are read by position, not name. The first is the user id, the
                    ' second is kept as sAgentStyle, and the third, a comma-separated template id
                    ' list, is kept in sAgentSphere. This is the order in which btn_save_Click
                    ' writes AgentUserID, AgentSphere and TmpIDs.
                    sUserId = .Attributes(0).InnerText.Trim
                    sAgentStyle = .Attributes(1).InnerText.Trim
                    sAgentSphere = .Attributes(2).InnerText.Trim
                    sTmpNames = Me.GetTmpNames(sAgentSphere)
                End With

                ' A failed user lookup reports the error and leaves the loop, so later agents get
                ' no row and the hidden fields are not filled.
                If objSa.GetOne(1, CInt(sUserId), Nothing, False, False, False, False) = False Then
                    errWindow.errDebug(Me, objSa.errNumber, objSa.errDescription, True)
                    Exit Sub
                End If
                sUserNameT = objSa.Name
                sDeptNameT = objSa.deptName

                Dim row As New System.Web.UI.HtmlControls.HtmlTableRow
                ' Row ids are "AG" plus the user id; the delete button passes this id to DelAgent.
                row.ID = "AG" & sUserId

                For j = 0 To 6

                    Dim cel As New System.Web.UI.HtmlControls.HtmlTableCell
                    row.Cells.Add(cel)
                Next

                row.Cells(0).InnerHtml = sUserId
                row.Cells(0).Style.Add("display", "none")
                row.Cells(1).InnerHtml = sAgentSphere
                row.Cells(1).Style.Add("display", "none")
                row.Cells(2).InnerHtml = objSa.deptName
                row.Cells(3).InnerHtml = objSa.Name

                If sAgentSphere = "" Or sTmpNames = "" Then
                    ' Rows are numbered from 1 because row 0 is the header. When both the template
                    ' ids and their names are present, they are passed as extra arguments, e.g.
                    ' OpenSeleteTmps(2,"3,5","A,B").
                    sAgentSphereT = "<select id='T" & sUserId & "' onchange='OpenSeleteTmps(" & i + 1 & ")'>"
                Else
                    sAgentSphereT = "<select id='T" & sUserId & "' onchange='OpenSeleteTmps(" & i + 1 & ",""" & sAgentSphere & """,""" & sTmpNames & """)'>"
                End If
                ' A stored value of "1" selects the "all" option; any other value, empty included,
                ' selects "part".
                If sAgentStyle = "1" Then
                    sAgentSphereT &= "<option value='all' selected>" & mRm.GetString("S00580") & "</option><option value='part'>" & mRm.GetString("S00581") & "</option></select>"
                Else
                    sAgentSphereT &= "<option value='all'>" & mRm.GetString("S00580") & "</option><option value='part' selected>" & mRm.GetString("S00581") & "</option></select>"
                End If

                row.Cells(4).InnerHtml = sAgentSphereT  '授权模式

                sTmpNamesT = ""


                If sAgentSphere = "" Or sTmpNames = "" Then
                    sTmpNamesT = "<input type='button' value='...' onclick='OpenSeleteTmps(" & i + 1 & ")'>"
                Else
                    sTmpNamesT = "<input type='button' value='...' onclick='OpenSeleteTmps(" & i + 1 & ",""" & sAgentSphere & """,""" & sTmpNames & """)'>"
                End If
                row.Cells(5).InnerHtml = sTmpNames & sTmpNamesT '流程模板

                row.Cells(6).InnerHtml = "<input type='button' value='" & mRm.GetString("S00087") & "' class='btn' onclick=DelAgent('" & row.ID & "')>" '删除

                table.Rows.Add(row)
                ' Each list is built with a leading separator that is cut off after the loop;
                ' agents 12 and 34 give ",12,34", then "12,34". Template lists use "|" because
                ' each already contains commas, so "3,5" and "" give "|3,5|", then "3,5|".
                sUserIds = sUserIds & "," & sUserId
                sUserName = sUserName & "," & sUserNameT
                sDeptName = sDeptName & "," & sDeptNameT
                sTmpIdsT = sTmpIdsT & "|" & sAgentSphere
                sTmpNamesAll = sTmpNamesAll & "|" & sTmpNames
                sAgentStyleT = sAgentStyleT & "," & sAgentStyle
            Next
            Call divAgents.Controls.Add(table)
            If sUserIds <> "" Then sUserIds = sUserIds.Substring(1)
            If sUserName <> "" Then sUserName = sUserName.Substring(1)
            If sDeptName <> "" Then sDeptName = sDeptName.Substring(1)
            If sTmpIdsT <> "" Then sTmpIdsT = sTmpIdsT.Substring(1)
            If sTmpNamesAll <> "" Then sTmpNamesAll = sTmpNamesAll.Substring(1)
            If sAgentStyleT <> "" Then sAgentStyleT = sAgentStyleT.Substring(1)

            hidIds.Value = sUserIds
            hidNames.Value = sUserName
            hidDepts.Value = sDeptName
            hidTmpIds.Value = sTmpIdsT
            hidTmps.Value = sTmpNamesAll
            hidSphere.Value = sAgentStyleT

            ' hidAllTmpIds gets the same template lists as hidTmpIds and is the field that
            ' btn_save_Click reads.
            hidAllTmpIds.Value = sTmpIdsT
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    Private Function GetTmpNames(ByVal sTmpIds As String) As String

        ' An empty id list returns Nothing, which VB compares equal to "" in SetTableData's
        ' checks.
        If sTmpIds = "" Then Exit Function

        Dim objTmp As New ESCore.ESTmp
        Dim i As Integer
        Dim sAry() As String = Split(sTmpIds, ",")
        Dim sT As String = ""
        Try
            objTmp.conn(thisConn.m_state, "")
            For i = 0 To sAry.Length - 1
                ' Any failed template lookup reports the error and returns Nothing rather than the
                ' names found so far.
                If objTmp.GetOne(sAry(i), 1) = False Then
                    errWindow.errDebug(Me, objTmp.errNumber, objTmp.errDescription, True)
                    Exit Function
                End If
                ' Names are joined by commas in the order of the ids, so "3,5" yields the name of
                ' template 3, a comma, then the name of template 5.
                sT = IIf(sT = "", objTmp.rtName, sT & "," & objTmp.rtName)
            Next
            Return sT
        Catch ex As Exception
            GetTmpNames = ""
            Throw New Exception(ex.ToString)
        Finally
            objTmp = Nothing
        End Try
    End Function

    Private Sub btn_save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_save.Click
        Dim objAgentSet As New ESCore.ESAgentSet
        Dim xmlDoc As New Xml.XmlDocument
        Dim xmlDocEle As Xml.XmlElement
        Dim xmlEle As Xml.XmlElement

        Dim strUserIds As String = hidIds.Value
        Dim strUserNames As String = hidNames.Value
        Dim strSphere As String = hidSphere.Value
        Dim strTmpIds As String = hidAllTmpIds.Value

        Dim I As Integer
        Try
            With objAgentSet
                .conn(thisConn.m_state)
                .ClientID = thisConn.m_state.userId
                ' The no-date option stores style 0 and skips DueTime; the dated option stores 1
                ' and copies the end date text.
                .style = CShort(IIf(Me.rdoNoDate.Checked = True, 0, 1))
                .BeginTime = txtBeginDate.Text
                If .style = 1 Then
                    .DueTime = Me.txtEndDate.Text
                End If
                .CreateTime = Now.Date
                .State = 0

                xmlDocEle = xmlDoc.CreateElement("AgentUsers")

                ' An empty agent list is not saved; the user gets an alert and the stored setting
                ' is unchanged.
                If strUserIds = "" Or strUserNames = "" Then

                    Response.Write("<Script type='text/javascript' language='javascript'>alert('" & mRm.GetString("S00595") & "')</script>")

                    Exit Sub
                End If

                Dim ids, names, tmps, sphere
                ids = strUserIds.Split(",")
                names = strUserNames.Split(",")
                tmps = strTmpIds.Split("|")
                sphere = strSphere.Split(",")

                ' The loop runs over the ids and reads sphere and tmps by the same index. Each
                ' hidden list therefore needs at least one entry per id, in the same order; a
                ' shorter list raises an index error that is caught and rethrown below.
                For I = 0 To UBound(ids)
                    xmlEle = xmlDoc.CreateElement("AgentUser")
                    With xmlEle
                        .SetAttribute("AgentUserID", ids(I))
                        .SetAttribute("AgentSphere", sphere(I))
                        .SetAttribute("TmpIDs", tmps(I))
                    End With
                    xmlDocEle.AppendChild(xmlEle)
                Next
                ' The whole list is stored as one XML string, such as <AgentUsers><AgentUser
                ' AgentUserID="12" AgentSphere="1" TmpIDs="3,5"/></AgentUsers>.
                .AgentUsers = xmlDocEle.OuterXml
                If .Save() = False Then
                    errWindow.errDebug(Me, .errNumber, .errDescription, True)
                    Exit Sub
                End If
            End With
            Response.Write("<Script type='text/javascript' language='javascript'>alert('" & mRm.GetString("S00554") & "')</script>")
            ' After the alert, the page is reloaded as a fresh non-postback request, so showData
            ' reads the saved setting back.
            errWindow.innerScript(Me, "window.location='../Sa/AgentSet.aspx';", "JavaScript", "showMsgClientScript", True, 0)

        Catch ex As Exception
            Throw New Exception(ex.ToString)

        Finally
            objAgentSet = Nothing
            xmlDoc = Nothing
            xmlDocEle = Nothing
        End Try
    End Sub

    Private Sub tbn_revoke_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbn_revoke.Click
        Dim objAgentSet As New ESCore.ESAgentSet
        objAgentSet.conn(thisConn.m_state)
        With objAgentSet
            .ClientID = thisConn.m_state.userId

            ' On success showData rebuilds the table from the revoked setting; on failure the
            ' error is reported.
            If .Revoke = False Then
                errWindow.errDebug(Me, .errNumber, .errDescription, True)
            Else
                Call showData()
            End If
        End With
        ' InitData runs after showData on both paths. The form therefore ends with empty hidden
        ' lists, today's dates and the no-date option, even where showData had filled them; the
        ' table that showData built stays.
        Call Me.InitData()
    End Sub

End Class
