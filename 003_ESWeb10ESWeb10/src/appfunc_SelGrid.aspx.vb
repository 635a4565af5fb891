' Fills a list box with users chosen either by department or by role, from settings passed in the
' query string. On first load the query string is copied into ViewState, and the value of p picks
' which of the two fill routines runs. Both routines read the id list and the exclude-self switch
' from that ViewState, and the role routine also reads a department filter. Each added item shows
' the user name and carries the user id as its value.
Option Explicit On 

Imports System.Web.UI
Imports ESCore
Imports ESSa10
Imports System.Resources
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class SelGrid
    Inherits ESBasePage

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lstUsers As System.Web.UI.WebControls.ListBox
    Protected WithEvents hiduserid As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidusername As System.Web.UI.HtmlControls.HtmlInputHidden

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        If Session("conn") Is Nothing Then
            ' Without a connection in Session the page reports the error and stops before anything
            ' is loaded.
            errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If
        If Not mRm Is Nothing Then
            Me.Page.DataBind()
        End If
        If Not IsPostBack Then
            InitData()
            ' Only "Dept" or "Role" fills the list; any other value of p leaves it empty.
            If Me.ViewState("DRflag") = "Dept" Then
                showDeptUsers()
            ElseIf Me.ViewState("DRflag") = "Role" Then
                showRoleUsers()
            End If
        End If
    End Sub

    Private Sub InitData()
        ' Each missing query-string key becomes an empty string, so later string comparisons never
        ' meet Nothing.
        Me.ViewState("ids") = IIf(Request.QueryString("u") Is Nothing, "", Request.QueryString("u"))
        Me.ViewState("DRflag") = IIf(Request.QueryString("p") Is Nothing, "", Request.QueryString("p"))
        Me.ViewState("selDept") = IIf(Request.QueryString("m") Is Nothing, "", Request.QueryString("m"))
        Me.ViewState("selAllUsers") = IIf(Request.QueryString("n") Is Nothing, "", Request.QueryString("n"))
        Me.ViewState("sExceptCom") = IIf(Request.QueryString("s") Is Nothing, "", Request.QueryString("s"))
        Me.ViewState("rtId") = IIf(Request.QueryString("r") Is Nothing, "", Request.QueryString("r"))
    End Sub

    Private Sub showDeptUsers()
        Dim users As New ESUsers
        Dim user As ESUser
        Dim ids As String
        Dim i As Integer

        ids = CType(Me.ViewState("ids"), String)
        Try
            users.conn(thisConn.m_state)
            users.GetAllInUsers(Session("AssignedUsers"))
            ' The collection is 1-based, as the loop below shows, so an empty result exits before
            ' indexing.
            If users.Count = 0 Then Exit Sub
            For i = 1 To users.Count
                user = users.Item(i)
                ' When s is "1", the signed-in user is left out of the list.
                If Not ((Me.ViewState!sExceptCom = "1") _
                    And (user.Id = thisConn.m_state.userId)) Then
                    ' Wrapping both sides in commas matches whole ids only: for ids "3,12" and
                    ' deptId 2, ",3,12," does not contain ",2,", whereas a plain search for "2"
                    ' would match inside "12".
                    If InStr("," & ids & ",", "," & user.deptId & ",") > 0 Then
                        ' Entries are de-duplicated by display name, so a second user with the
                        ' same name as one already listed is not added.
                        If lstUsers.Items.FindByText(user.Name) Is Nothing Then
                            lstUsers.Items.Add(New ListItem(user.Name, user.Id))
                        End If
                    End If
                End If
                user = Nothing
            Next i
        Catch exp As Exception
            ' Callers receive a plain Exception whose message holds the full text of the original
            ' one.
            Throw New Exception(exp.ToString())
        Finally
            users = Nothing
        End Try

    End Sub

    Private Sub showRoleUsers()
        Dim users As ESUsers
        Dim user As ESUser
        Dim sel() As Object
        Dim selIds As String
        Dim Icount As Integer, Iloop As Integer
        Dim i As Integer

        selIds = CType(Me.ViewState("ids"), String)
        If selIds = "" Then Exit Sub
        ' An empty or "all" m means no department filter (Icount 0); otherwise m must be numeric,
        ' for example "5" keeps only users whose deptId is 5.
        If Me.ViewState("selDept") = "" Or Me.ViewState("selDept") = "all" Then
            Icount = 0
        Else
            Icount = CType(Me.ViewState("selDept"), Integer)
        End If
        Try
            ' Each comma-separated entry is converted with CInt below, so a non-numeric entry
            ' raises an error that is rethrown.
            sel = selIds.Split(",")
            For Iloop = 0 To UBound(sel)
                ' A fresh collection is created and connected for every role id and loaded with
                ' that role's users, passing the r value along.
                users = New ESUsers
                users.Conn(thisConn.m_state)
                '向导中选的角色，所以只取有效角色
                users.GetAllInRole(CInt(sel(Iloop)), Me.ViewState("rtId"))
                If users.Count = 0 Then Continue For
                For i = 1 To users.Count
                    user = users.Item(i)
                    If Not ((Me.ViewState!sExceptCom = "1") _
                        And (user.Id = thisConn.m_state.userId)) Then
                        If lstUsers.Items.FindByText(user.Name) Is Nothing Then
                            If Icount = 0 Then
                                lstUsers.Items.Add(New ListItem(user.Name, user.Id))
                            Else
                                If Icount = user.deptId Then
                                    lstUsers.Items.Add(New ListItem(user.Name, user.Id))
                                End If
                            End If
                        End If
                    End If
                    user = Nothing
                Next i
            Next Iloop
        Catch exp As Exception
            Throw New Exception(exp.ToString())
        Finally
            users = Nothing
        End Try
    End Sub
End Class
