''' <summary>
''' Opens the fingerprint dialog through ESFpCore.GatherFpTmpl and prints what it hands back.
''' With "ok" or "cancel" as argument a timer presses the buttons, as on a display no one sits at
''' (Xvfb): it gathers the main finger, then presses OK or Cancel; Cancel when OK stays off (no
''' reader, a bad press). Without one, a person does.
''' The stand-in reader takes the finger from ESFP_FINGER; the timer lays one there if none is.
''' </summary>
Module Program
    Private answer As String
    Private gathering As Boolean
    Private over As Boolean

    Sub Main(ByVal args() As String)
        If args.Length > 0 Then
            answer = If(args(0) = "ok", "cmdOk", "cmdCancel")
            If Environment.GetEnvironmentVariable("ESFP_FINGER") = "" Then Environment.SetEnvironmentVariable("ESFP_FINGER", "right-index")
            Dim timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, AddressOf Press
            timer.Start()
        End If
        Dim gather As New ESFpCore.GatherFpTmpl
        gather.Show()
        Console.WriteLine("m_OK: " & gather.m_OK)
        Console.WriteLine("main: " & gather.m_sMainFpTemplate)
        Console.WriteLine("backup: " & gather.m_sSndFpTemplate)
    End Sub

    Private Sub Press(ByVal sender As Object, ByVal e As EventArgs)
        If Application.OpenForms.Count = 0 Then Return
        Dim buttons As Control.ControlCollection = Application.OpenForms(0).Controls
        If Not gathering AndAlso buttons("cmdMain").Enabled Then
            gathering = True
            CType(buttons("cmdMain"), Button).PerformClick()
        ElseIf buttons("cmdOk").Enabled Then
            CType(buttons(answer), Button).PerformClick()
        ElseIf buttons("cmdMain").Enabled = gathering Then
            ' The gathering is over (or never began: no reader) and OK is off; still so a tick later, it failed.
            If over Then CType(buttons("cmdCancel"), Button).PerformClick()
            over = True
        Else
            over = False
        End If
    End Sub
End Module
