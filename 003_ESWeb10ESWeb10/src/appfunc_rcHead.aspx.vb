' Prepares the header of a report page from the repref and flag values held in Session. It decides
' whether the add button shows, copies both values into hidden fields and queues a client script
' that selects a menu entry. When a reference is present, the report is read from the local store
' first and from the connection only if that fails. Its name then becomes the title, and its
' web-fillable setting can hide the add button.
Imports ESCore
Imports System.Web.UI

Public Class Appfunc_rcHead
    Inherits ESBasePage

    Public msRptName As String = ""
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents btnAdd As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents hidRepRef As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidFlag As System.Web.UI.HtmlControls.HtmlInputHidden

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        If Not Me.IsPostBack Then
            ' With no connection the error is shown and the page is still bound so the message
            ' renders, with the add button hidden.
            If Session("conn") Is Nothing Then
                errDebug(Me, 3859, mRm.GetString("S00272"), True)
                Me.DataBind()
                Me.btnAdd.Visible = False
                Exit Sub
            End If
            btnAdd.Visible = False

            ' Only these flags show the add button; any other flag, including the "TR" default,
            ' leaves it hidden.
            Select Case CType(Session("flag"), String)
                Case "TRWC", "TW", "Q"
                    btnAdd.Visible = True
            End Select

            Me.hidRepRef.Value = CType(Session("repref"), String)
            Me.hidFlag.Value = CType(Session("flag"), String)
            Dim runScript As String
            runScript = ""
            ' Flag "Q" selects menu entry 2 and every other flag selects entry 4, both registered
            ' under the same script key.
            If Session("flag") = "Q" Then
                runScript = "clkMenu(2)"
                innerScript(Me, runScript, , "showMsgClientScript")
            Else
                runScript = "clkMenu(4)"
                innerScript(Me, runScript, , "showMsgClientScript")
            End If
            Dim tmp As ESTmp = New ESTmpClass_2

            Dim reqRep As String = CType(Session("repref"), String)
            If Not reqRep Is Nothing AndAlso reqRep.Length > 0 Then
                ' The connected read is skipped only when both local reads succeed.
                Dim doGetOne As Boolean = True
                If tmp.GetOne_Local(reqRep, thisConn.localDBKey) Then
                    If tmp.GetProp_Local(thisConn.localDBKey, reqRep) Then
                        doGetOne = False
                    End If
                End If
                If doGetOne Then
                    tmp.conn(thisConn.m_state)
                    ' On failure the error is shown and the name and webFillable steps are
                    ' skipped, leaving msRptName empty.
                    If Not tmp.GetOne(reqRep) Then
                        errDebug(Me, tmp.errNumber, tmp.errDescription, True)
                        GoTo ExitFunc
                    End If
                End If
                msRptName = tmp.rtName
                ' Stores the reference and a 1 or 0 fillable marker, for example "R7,1" for a
                ' fillable report R7.
                Session("webFillable") = reqRep & "," & IIf((tmp.prop.webfillable <> 0), 1, 0)
                ' A non-fillable report hides the button even for the flags that showed it above.
                If Not tmp.prop.webfillable Then Me.btnAdd.Visible = False
            End If
            tmp = Nothing
ExitFunc:
            If IsNothing(msRptName) Then msRptName = ""
            Me.DataBind()
        End If
    End Sub

End Class
