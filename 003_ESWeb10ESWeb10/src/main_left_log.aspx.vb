Option Strict Off
Option Explicit On
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

''' <summary>
''' Builds the left log-search pane: a report dropdown, date pickers and a list of the current
''' user's subordinate users.
''' </summary>
Public Class main_left_log
    Inherits ESWeb10.ESBasePage

#Region "Web Form Designer Generated Code "

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents chkRptName As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents cboRptName As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkDesc As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtDesc As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkDate As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtStartDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents CalendarStart As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents txtEndDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents CalendarEnd As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents divSub2 As System.Web.UI.HtmlControls.HtmlGenericControl

#End Region

    ''' <summary>
    ''' DataBind runs on every request here, postbacks included, whenever mRm is set.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置初始化页的用户代码

        '-- Put user code to initialize the page here
        If Not (mRm Is Nothing) Then

            Me.Page.DataBind()
        End If

        If IsPostBack = False Then
            ' Each calendar icon passes its own id and its paired textbox id to calendarInit on
            ' mouse-over.
            Dim imgStart As System.Web.UI.HtmlControls.HtmlImage = Me.CalendarStart

            imgStart.Src = "../images/date.ico"
            imgStart.Border = 0
            imgStart.Style.Add("cursor", "pointer")
            imgStart.Attributes.Add("onmouseover", "javascript:calendarInit(""" & Me.txtStartDate.ID & """, """ & imgStart.ID & """)")

            imgStart = Nothing

            Dim imgEnd As System.Web.UI.HtmlControls.HtmlImage = Me.CalendarEnd

            imgEnd.Src = "../images/date.ico"
            imgEnd.Border = 0
            imgEnd.Style.Add("cursor", "pointer")
            imgEnd.Attributes.Add("onmouseover", "javascript:calendarInit(""" & Me.txtEndDate.ID & """, """ & imgEnd.ID & """)")

            imgEnd = Nothing
            Session("target") = "main"
            ' Both date boxes start at today's date. The date is converted to text implicitly
            ' under Option Strict Off.
            txtStartDate.Text = Now.Date
            txtEndDate.Text = Now.Date

            ' The report dropdown is filled only on the first request.
            setRts()

            Dim sClientScript As String = "clktd('1')"
            Call innerScript(Me, sClientScript, "JavaScript", "showMsgClientScript", False, 1)
        End If

        If IsNothing(Session("conn")) Then Exit Sub

        ' setTSub runs on every request where a session connection exists. It clears divSub2
        ' first, so its rows are not duplicated on postback.
        setTSub()
    End Sub

    ''' <summary>
    ''' Renders a table with a header cell that toggles divSub1/divSub2, followed by one clickable
    ''' row per user whose manager id is the current user.
    ''' </summary>
    Public Sub setTSub()
        divSub2.Controls.Clear()
        Dim thisTable As New Table
        Dim thisTR As TableRow
        Dim thisTD As TableCell
        Dim thisA As HtmlAnchor

        thisTR = New TableRow
        thisTD = New TableCell
        With thisTD
            .Text = "<img src='../images/icon_xiaji_click.gif' border='0'>" & mRm.GetString("S00041")
            .Attributes.Add("style", "COLOR: black;cursor:pointer")
            .Attributes.Add("onclick", "javascript:showdiv('divSub1','divSub2');")
            .Attributes.Add("background", "../images/search_bg.gif")
        End With
        thisTR.Cells.Add(thisTD)
        With thisTable
            .ID = "tSub"
            .Rows.Add(thisTR)
            .Attributes.Add("style", "BORDER: #666 1px;  WIDTH: 161px;")
            .Attributes.Add("border", "1")
            .BorderColor = Drawing.Color.FromName("black")
            .CellPadding = "0"
            .CellSpacing = "0"
        End With
        ' The table is attached to divSub2 before the user rows exist. Rows added later to the
        ' same object still render.
        divSub2.Controls.Add(thisTable)

        Dim sFilter As New ESSa10.CESType_FilterUser
        Dim thisUser As ESSa10.ESUser
        Dim thisUsers As ESSa10.ESUsers = New ESSa10.ESUsersClass
        thisUsers.conn(thisConn.m_state)
        sFilter.mgrId = thisConn.m_state.userId

        thisUsers.setFilter(sFilter)
        thisUsers.GetAll()
        ' Any non-zero errNumber counts as failure. The number is reported relative to
        ' vbObjectError, and the table keeps only its header row.
        If thisUsers.errNumber Then
            Call errDebug(Me, thisUsers.errNumber - vbObjectError, thisUsers.errDescription, True)
            thisUsers = Nothing
            Exit Sub
        End If
        If thisUsers.Count() = 0 Then
            thisUsers = Nothing
            Exit Sub
        End If

        ' The collection is 1-based. Cell ids run subtd1..subtdN, and each click passes that index
        ' and the user Id. For example, the third user gives subtd3 and clksubtd('3', id).
        For i As Integer = 1 To thisUsers.Count()
            thisUser = thisUsers.Item(i)

            thisTR = New TableRow
            thisTD = New TableCell
            thisA = New HtmlAnchor
            With thisA
                .InnerText = Space(4) & thisUser.Name & Space(4)
                .Attributes.Add("style", "TEXT-DECORATION: none")
            End With
            With thisTD
                .ID = "subtd" & i
                .Controls.Add(thisA)
                .Attributes.Add("onclick", "javascript:clksubtd('" & i & "','" & thisUser.Id & "')")
            End With
            thisTR.Cells.Add(thisTD)
            thisTable.Rows.Add(thisTR)
        Next
        thisUsers = Nothing
    End Sub
    '显示该用户可以访问的所有菜单类型为"T"和"R"的项:
    Public Sub setRts()
        Dim i As Integer, count As Integer
        Dim thisItem As ESCore.CESType_ESMenuItem
        Dim thisMenu As ESCore.ESMenu = New ESCore.ESMenuClass
        thisMenu.conn(thisConn.m_state)
        ' If GetAll fails, the error is reported and the dropdown stays empty.
        If Not thisMenu.GetAll(thisConn.m_state.userId, 0, False, Nothing) Then
            Call errDebug(Me, thisMenu.errNumber - vbObjectError, thisMenu.errDescription, True)
            Exit Sub
        End If

        Dim thisL As ListItem
        count = thisMenu.Count()
        For i = 1 To count
            thisItem = thisMenu.Item(i)
            If Not thisItem.itmType.IndexOf("T") = -1 Or Not thisItem.itmType.IndexOf("R") = -1 Then
                thisL = New ListItem(thisItem.Name, thisItem.Id)
                cboRptName.Items.Add(thisL)
            End If
        Next

        thisMenu = Nothing
    End Sub
End Class
