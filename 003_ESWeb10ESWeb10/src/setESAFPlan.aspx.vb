' Serves JSON requests for automatic-fill plans selected by the query value "op". checkUnique
' tests a plan name. getDesc returns the text description of a posted schedule. save loads an
' existing plan when an id is given, rechecks name uniqueness only when the name changes, fills
' schedule and owner fields, saves and sends a schedule-change message. Every path reaches l_exit,
' which writes isOk plus errNum and errMsg on failure.
Imports System.Web.UI
Imports ESSystem
Imports ESCommon
Imports System.Text
Imports ESWeb10.ESWeb10.inc
Imports ESDBINST

Public Class SetESAFPlan
    Inherits ESBasePage
    ''' <summary>
    ''' Error state shared by Page_Load and checkUnique and written out at l_exit.
    ''' </summary>
    Dim mbHasError As Boolean = False
    Dim miErrNum As Int32 = -1
    Dim msErrMsg As String = "error"

    ''' <summary>
    ''' Expects at least eight "|" fields:
    ''' cycle|cycleNum|wks|monthDay|timesOneDay|HH:MM|interval|valUnit. Cycle codes 0, 1 and 2 map
    ''' to day, week and month (as frmAutoFill sends them), while other values stay as assigned. Missing fields or a time
    ''' without ":" throw, and the caller reports this as -34.
    ''' </summary>
    Private Sub SetSchedule(ByVal vOfSche As String, ByRef sche As ESSchedule)
        Dim vSch() As String = vOfSche.Split("|")
        With sche
            .cycle = vSch(0)
            If vSch(0) = 0 Then
                .cycle = CESEnum_TimeUnit.Esp_Day
            ElseIf vSch(0) = 1 Then
                .cycle = CESEnum_TimeUnit.Esp_Week
            ElseIf vSch(0) = 2 Then
                .cycle = CESEnum_TimeUnit.Esp_Month
            End If
            .cycleNum = vSch(1)
            .wks = vSch(2)
            .monthDay = vSch(3)
            .timesOneDay = vSch(4)
            ' Seconds are always 0; for example "08:30" gives 8:30:00.
            .StartTime = TimeSerial(vSch(5).Split(":")(0), vSch(5).Split(":")(1), 0)
            .interval = vSch(6)
            .valUnit = vSch(7)
        End With
    End Sub

    ''' <summary>
    ''' 从界面准备的参数，设置计划
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A postback returns without writing any response.
        If IsPostBack Then
            Exit Sub
        End If

        Dim msOut As String = "{isOk:false,errNum:-9,errMsg:'error'}"
        Dim rtn As Hashtable


        rtn = New Hashtable
        If Session("conn") Is Nothing Then
            mbHasError = True
            miErrNum = 60
            msErrMsg = mRm.GetString("S00272")
            GoTo l_exit
        End If

        Try
            Dim op As String
            Dim plan As ESSystem.ESAFPlan
            Dim sch As String
            Dim connState As ESCommon.CESType_ConnState
            Dim afpid As String
            Dim afpName As String

            op = Request.QueryString.Item("op")
            plan = New ESSystem.ESAFPlan
            connState = thisConn.m_state
            ' The plan connects using the session's connection state with its db field set to
            ' "ESSystem".
            connState.db = "ESSystem"
            plan.conn(connState)
            If op = "checkUnique" Then
                ' The Boolean result is not used here; a failure is reported through the error
                ' fields, so the reply only carries isOk or the error.
                checkUnique(plan, Request.Form.Item("name"))
                GoTo l_exit
            End If

            sch = Request.Form.Item("sch")
            If op = "getDesc" Then
                SetSchedule(sch, plan.Schedule)
                ' getDesc only parses the schedule and returns its description, without loading or
                ' saving a plan.
                rtn.Add("desc", plan.Schedule.description)
                GoTo l_exit
            End If

            If op = "save" Then
                afpid = Request.Form.Item("id")
                afpName = Request.Form.Item("name")
                With plan
                    ' An empty id saves a new plan; otherwise GetOne(1, afpid) loads the existing
                    ' one first, and a failed load reports the plan's own error.
                    If Not String.IsNullOrEmpty(afpid) Then
                        If Not .GetOne(1, afpid) Then
                            mbHasError = True
                            miErrNum = .errNumber
                            msErrMsg = .errDescription
                            GoTo l_exit
                        End If

                    End If
                    ' Saving an existing plan under its current name skips the check, so the plan
                    ' does not collide with itself.
                    If (Not .Name = afpName) Then
                        If Not checkUnique(plan, afpName) Then
                            GoTo l_exit
                        End If
                    End If
                    SetSchedule(sch, .Schedule)
                    .Name = afpName
                    .AppId = thisConn.m_state.appId
                    .userId = thisConn.m_state.userId

                    .RtIds = Request.Form.Item("rtIds")

                    If plan.Save = False Then
                        mbHasError = True
                        miErrNum = plan.errNumber
                        msErrMsg = plan.errDescription
                        GoTo l_exit
                    End If
                    ' The schedule-change message is sent only after a successful save.
                    IMC.SendMsgOfSchChange(thisConn)
                End With
                GoTo l_exit
            End If
            ' Any unrecognised op lands in the catch and is reported as -34.
            Throw New Exception("不识别的 op = " & op)

        Catch ex As Exception
            mbHasError = True
            miErrNum = -34
            msErrMsg = ex.Message
        End Try
l_exit:

        rtn.Add("isOk", Not mbHasError)
        If mbHasError Then
            rtn.Add("errNum", miErrNum)
            rtn.Add("errMsg", msErrMsg)
        End If

        msOut = JsonTools.toJson(rtn, False)


        Response.AppendHeader("xh-id", mainfunc.getXHID(Request.Headers))
        Response.Write(msOut)
        Response.Flush()
        Response.End()
        Response.Close()

    End Sub

    ''' <summary>
    ''' Returns False and sets the error fields when the name is rejected. The plan's own error is
    ''' used when it has one; otherwise the reply is 54709 with the S54709 message formatted with
    ''' the name.
    ''' </summary>
    Private Function checkUnique(ByVal x As ESSystem.ESAFPlan, ByVal name As String) As Boolean

        If Not x.checkUnique(name) Then
            mbHasError = True
            If x.errNumber <> 0 Then
                miErrNum = x.errNumber
                msErrMsg = x.errDescription
            Else
                miErrNum = 54709
                msErrMsg = rmFunc(mRm.GetString("S54709"), name)
            End If
            Return False
        End If

        Return True
    End Function

End Class
