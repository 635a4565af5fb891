''' <summary>
''' Drives the gathering dialog on a shown form (under Xvfb) as a user would, with the stand-in
''' reader told through ESFP_FINGER, ESFP_PRESS and ESFP_READER what lies on it.
''' </summary>
Public Class FrmGatherFpTmplTests
    Implements IDisposable

    ''' <summary>
    ''' The dialog under test. Open sets it and Dispose closes it, so each test drives a form of its
    ''' own.
    ''' </summary>
    Private frm As frmGatherFpTmpl

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this constructor resets what each read finds.
    ''' The right index finger lies on the reader, and ESFP_PRESS and ESFP_READER are cleared so
    ''' that a bad press or lost reader set by an earlier test does not carry over.
    ''' </summary>
    Public Sub New()
        Lay("right-index")
        Environment.SetEnvironmentVariable("ESFP_PRESS", Nothing)
        Environment.SetEnvironmentVariable("ESFP_READER", Nothing)
    End Sub

    ''' <summary>
    ''' Closing the form even after a failed assertion keeps it out of Application.OpenForms.
    ''' ShowGather's timer clicks on the first frmGatherFpTmpl it finds there.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If frm IsNot Nothing Then frm.Close()
    End Sub

    ''' <summary>
    ''' Sets what the next read finds. Tests call it between clicks to switch fingers before
    ''' gathering a backup or testing a press.
    ''' </summary>
    Private Shared Sub Lay(ByVal finger As String)
        Environment.SetEnvironmentVariable("ESFP_FINGER", finger)
    End Sub

    ''' <summary>
    ''' Expected label text comes from the same resource lookup by key, so assertions compare with
    ''' what the form shows rather than with literals.
    ''' </summary>
    Private Shared Function Res(ByVal key As String) As String
        Return ESFpCore.ResourceControl.loadResString(key, Nothing)
    End Function

    ''' <summary>
    ''' Pumps the message loop while polling, so the shown form keeps handling events while the test
    ''' waits. After 30 seconds it stops, and the final Assert.True on one last check turns the
    ''' timeout into a failure.
    ''' </summary>
    Private Shared Sub WaitFor(ByVal done As Func(Of Boolean))
        Dim deadline As Date = Now.AddSeconds(30)
        Do Until done() OrElse Now > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Assert.True(done())
    End Sub

    Private Sub Open()
        frm = New frmGatherFpTmpl
        frm.Show()
    End Sub

    ''' <summary>
    ''' Clicks a button once the last worker has enabled it (PerformClick ignores a disabled one) and
    ''' waits until its worker has held the reader and let it go.
    ''' </summary>
    Private Sub Click(ByVal button As Button)
        ' The handler is attached before the click so that no change is missed. The change when
        ' the click's worker takes the reader and the change when it lets go make two, and that is
        ' what the second wait counts.
        Dim changes As Integer = 0
        Dim counter As EventHandler = Sub() changes += 1
        AddHandler frm.cmdReGather.EnabledChanged, counter
        ' PerformClick does nothing on a disabled button, so the click waits until the previous
        ' worker has enabled it.
        WaitFor(Function() button.Enabled)
        button.PerformClick()
        WaitFor(Function() changes >= 2)
        ' Detached so the next Click counts its own changes from zero.
        RemoveHandler frm.cmdReGather.EnabledChanged, counter
    End Sub

    Private Sub AssertLabels(ByVal key1 As String, ByVal key2 As String)
        ' Both labels are checked in one condition, so the wait ends only when the pair matches.
        WaitFor(Function() frm.Label1.Text = Res(key1) AndAlso frm.Label2.Text = Res(key2))
    End Sub

    ''' <summary>Shows the dialog through GatherFpTmpl; a timer gathers the main finger, then clicks answer.</summary>
    Private Shared Function ShowGather(ByVal answer As String) As ESFpCore.GatherFpTmpl
        ' The timer is started before gather.Show and drives the dialog from there. The first Tick
        ' that finds cmdMain enabled starts gathering, and started keeps that click from
        ' repeating. Any later Tick with cmdOk enabled clicks the button named by answer, looked
        ' up in f.Controls.
        Dim gather As New ESFpCore.GatherFpTmpl
        Dim started As Boolean = False
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       Dim f As frmGatherFpTmpl = Application.OpenForms.OfType(Of frmGatherFpTmpl).FirstOrDefault()
                                       If f Is Nothing Then Return
                                       If Not started AndAlso f.cmdMain.Enabled Then
                                           started = True
                                           f.cmdMain.PerformClick()
                                       ElseIf f.cmdOk.Enabled Then
                                           CType(f.Controls(answer), Button).PerformClick()
                                       End If
                                   End Sub
            timer.Start()
            gather.Show()
        End Using
        Return gather
    End Function

    <Fact>
    Public Sub MainFingerIsGatheredFromThreePresses()
        Open()
        Click(frm.cmdMain)
        ' After three presses both labels must show the R45513 text, and OK and Test become
        ' usable.
        AssertLabels("R45513", "R45513")
        WaitFor(Function() frm.cmdOk.Enabled AndAlso frm.cmdTest.Enabled)
    End Sub

    <Fact>
    Public Sub APressesPictureIsShown_ThroughTheFormsOwnThread()
        ' With this on, WinForms throws if a control is touched from a thread other than its own,
        ' so setting PictureBox1 from the worker would fail the test. The Finally turns it off
        ' again for the other tests.
        Control.CheckForIllegalCrossThreadCalls = True
        Try
            Open()
            Click(frm.cmdMain)
            AssertLabels("R45513", "R45513")
            Assert.NotNull(frm.PictureBox1.Image)
        Finally
            Control.CheckForIllegalCrossThreadCalls = False
        End Try
    End Sub

    <Fact>
    Public Sub BackupFingerIsGatheredBesideTheMainOne()
        Open()
        Click(frm.cmdMain)
        ' A different finger for the backup makes its template differ from the main one, which the
        ' last assertion checks.
        Lay("left-index")
        Click(frm.cmdSnd)
        AssertLabels("R45513", "R45513")
        WaitFor(Function() frm.cmdOk.Enabled)
        frm.cmdOk.PerformClick()
        ' The templates are read after OK, so this checks what OK leaves on the form.
        Assert.NotEqual("", frm.m_sSndFpTemplate)
        Assert.NotEqual(frm.m_sMainFpTemplate, frm.m_sSndFpTemplate)
    End Sub

    <Fact>
    Public Sub TestPressMatchesMainOrBackupFingerOnly()
        Open()
        Click(frm.cmdMain)
        Click(frm.cmdTest)
        ' A press of the main finger gives the R45517 pair, a press of the backup finger gives the
        ' same pair, and a finger gathered as neither gives R45518.
        AssertLabels("R45517", "R45517")
        Lay("left-index")
        Click(frm.cmdSnd)
        Click(frm.cmdTest)
        AssertLabels("R45517", "R45517")
        Lay("right-thumb")
        Click(frm.cmdTest)
        AssertLabels("R45518", "R45518")
    End Sub

    <Fact>
    Public Sub StopEndsAWaitingReadAndGatheringStartsAgain()
        Open()
        Lay("")
        ' Clicked directly rather than through Click, whose wait for the worker to let the reader
        ' go would not end while the read is still waiting.
        frm.cmdMain.PerformClick()
        WaitFor(Function() frm.cmdReGather.Enabled)
        Threading.Thread.Sleep(300)
        frm.cmdReGather.PerformClick()
        ' Stopping shows the same R45510/R45509 pair as a bad press. Afterwards cmdMain is usable
        ' again, cmdReGather is not, and OK stays off because nothing was gathered.
        AssertLabels("R45510", "R45509")
        WaitFor(Function() frm.cmdMain.Enabled AndAlso Not frm.cmdReGather.Enabled)
        Assert.False(frm.cmdOk.Enabled)
        Lay("right-index")
        Click(frm.cmdMain)
        AssertLabels("R45513", "R45513")
    End Sub

    <Fact>
    Public Sub OkHandsBackTheTemplatesAsBase64()
        Dim gather As ESFpCore.GatherFpTmpl = ShowGather("cmdOk")
        Assert.True(gather.m_OK)
        ' Only the main finger was gathered. Its Base64 text decodes to exactly 514 bytes, and the
        ' backup string stays empty.
        Assert.Equal(514, Convert.FromBase64String(gather.m_sMainFpTemplate).Length)
        Assert.Equal("", gather.m_sSndFpTemplate)
    End Sub

    <Fact>
    Public Sub CancelHandsBackNothing()
        Dim gather As ESFpCore.GatherFpTmpl = ShowGather("cmdCancel")
        ' Cancel leaves m_OK False and hands back an empty main template, even though the timer
        ' had already gathered one.
        Assert.False(gather.m_OK)
        Assert.Equal("", gather.m_sMainFpTemplate)
    End Sub

    <Fact>
    Public Sub BadPressAsksToGatherAgain()
        ' A light press ends the gather with the gather-again labels, and OK stays disabled.
        Environment.SetEnvironmentVariable("ESFP_PRESS", "light")
        Open()
        Click(frm.cmdMain)
        AssertLabels("R45510", "R45509")
        Assert.False(frm.cmdOk.Enabled)
    End Sub

    <Fact>
    Public Sub LostReaderIsReported()
        ' With the reader off from the start, the form shows the R45502 text as it opens and keeps
        ' cmdMain disabled.
        Environment.SetEnvironmentVariable("ESFP_READER", "off")
        Open()
        Assert.Equal(Res("R45502"), frm.Label1.Text)
        Assert.False(frm.cmdMain.Enabled)
        ' The first form is closed before frm is replaced, because Dispose only closes the form
        ' frm holds last.
        frm.Close()
        Environment.SetEnvironmentVariable("ESFP_READER", Nothing)
        Open()
        ' The reader is switched off after the form opened with it present, so the loss happens
        ' during the gather and yields the R45512/R45511 pair.
        Environment.SetEnvironmentVariable("ESFP_READER", "off")
        Click(frm.cmdMain)
        AssertLabels("R45512", "R45511")
    End Sub
End Class
