''' <summary>
''' Loads one auto-fill plan, picked by the query-string id, and copies its fields into hidden
''' inputs for the client page to read. Page_Load checks the session first and does nothing on
''' postback or when id is missing. It then points the connection state at the ESSystem database
''' before fetching the plan. MakeSchdule flattens the plan's schedule into one pipe-separated
''' string, and the schedule's description goes into its own hidden field.
''' </summary>
Public Class frmAutoFill
    Inherits ESBasePage

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents hidId As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidSchedule As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidTmpIds As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidScheduleDesc As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidTmpNames As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidName As System.Web.UI.HtmlControls.HtmlInputHidden

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Binding runs before the session check, so data-binding expressions are evaluated even on
        ' requests that end in the error window.
        Me.DataBind()

        If Session("conn") Is Nothing OrElse thisConn.workByReplacer Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If

        If Page.IsPostBack Then Exit Sub

        Dim id As String = Me.Request.QueryString("id")

        If String.IsNullOrEmpty(id) Then Exit Sub

        Dim AFPlan As New ESSystem.ESAFPlan

        Dim conn As ESCommon.CESType_ConnState = thisConn.m_state
        conn.db = "ESSystem"    '该对象在ESSystem中
        AFPlan.conn(conn)

        If String.IsNullOrEmpty(id) Then Exit Sub

        With AFPlan

            ' If the lookup fails, the plan's own error number and text are shown and none of the
            ' hidden fields below is set.
            If Not .GetOne(1, id) Then
                errWindow.errDebug(Me, .errNumber, .errDescription, True)
                Exit Sub
            End If

            Me.hidId.Value = id
            Me.hidTmpIds.Value = .RtIds
            Me.hidTmpNames.Value = .RtNames
            Me.hidName.Value = .Name

            Me.hidSchedule.Value = MakeSchdule(.Schedule)
            Me.hidScheduleDesc.Value = .Schedule.description


        End With

    End Sub

    Private Function MakeSchdule(ByVal sche As ESSystem.ESSchedule) As String
        Dim arys(8) As String
        With sche

            ' Any cycle unit other than day, week or month keeps "0", the same code as a daily
            ' cycle.
            arys(0) = 0   ' sche.cycle  type
            If .cycle = ESCommon.CESEnum_TimeUnit.Esp_Day Then
                arys(0) = 0
            ElseIf .cycle = ESCommon.CESEnum_TimeUnit.Esp_Week Then
                arys(0) = 1
            ElseIf .cycle = ESCommon.CESEnum_TimeUnit.Esp_Month Then
                arys(0) = 2
            End If

            arys(1) = .cycleNum
            arys(2) = .wks                                      '星期(wks),如果在wks有值，代表此值，没有，而monthDay有,代表天;如果monthDay=32表示最后一天
            arys(3) = .monthDay
            arys(4) = .timesOneDay                            '一天一次，一天多次，一天运行时间
            arys(5) = Format(.StartTime, "HH:mm")             ''开始时间
            arys(6) = .interval                                       '多次模式下，时间间隔  分钟
            arys(7) = .valUnit                                        '时间间隔的单位
        End With

        ' The array has nine slots but only eight are filled, so the result ends with an empty
        ' field. For example, a weekly cycle with cycleNum 2 starting at 08:30 reads
        ' "1|2|wks|monthDay|timesOneDay|08:30|interval|valUnit|".
        Return Join(arys, "|")
    End Function

End Class
