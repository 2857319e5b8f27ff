''' <summary>Minimizing needs a window manager on the display (the README's test command starts one).</summary>
Public Class TrayTests

    <Fact>
    Public Sub MinimizeHidesToTheTrayAndTheIconsDoubleClickRestores()
        Dim form As frmDownloader = FormHelper.Open()
        form.WindowState = FormWindowState.Minimized
        ' Minimizing hides the form and shows the tray icon through window messages, so the test
        ' polls for it.
        Assert.True(FormHelper.WaitFor(Function() Not form.Visible AndAlso form.NotifyIcon.Visible))

        ' The double-click handler is not public, so it is called through reflection with the icon
        ' as sender.
        GetType(frmDownloader).GetMethod("NotifyIcon_DoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, {form.NotifyIcon, EventArgs.Empty})
        Assert.True(FormHelper.WaitFor(Function() form.Visible AndAlso Not form.NotifyIcon.Visible AndAlso form.WindowState = FormWindowState.Normal))
        FormHelper.Close(form)
    End Sub

    <Fact>
    Public Sub ExitAsksAndOnlyOkEnds()
        Dim form As frmDownloader = FormHelper.Open()
        form.txtURL.Text = "http://127.0.0.1:" & FormHelper.FreePort() & "/"
        Dim reply As String = "Cancel"
        ' The exit box waits in its own message loop, so the Answer timer must be running before
        ' mnuExit is clicked. It clicks whatever reply holds at each tick.
        Dim answer As Timer = FormHelper.Answer(form, Function() reply)

        form.mnuExit.PerformClick()
        Assert.False(FormHelper.WaitFor(Function() form.lblInfo.Text <> "", 2)) ' the paused timer stays off
        form.chkAuto.Checked = True
        form.mnuExit.PerformClick()
        ' With auto download on, a cancelled exit restarts the countdown. Clearing the label means
        ' only a new tick can set it again.
        form.lblInfo.Text = ""
        Assert.True(FormHelper.WaitFor(Function() form.lblInfo.Text.StartsWith("Next download in ")))
        Assert.False(form.IsDisposed)
        ' A cancelled exit is not logged.
        Assert.DoesNotContain("Exit", FormHelper.TodaysLog())

        form.chkAuto.Checked = False ' so that no timer of the closed form goes on ticking in later tests
        reply = "OK"
        ' OK closes and disposes the form, and Exit becomes the last line of the log.
        form.mnuExit.PerformClick()
        answer.Stop()
        Assert.True(form.IsDisposed)
        Assert.EndsWith(" Exit" & Environment.NewLine, FormHelper.TodaysLog())
    End Sub

    <Fact>
    Public Sub ClosingTheFolderDialogRestartsOnlyAnAutoDownload()
        Dim form As frmDownloader = FormHelper.Open()
        form.txtURL.Text = "http://127.0.0.1:" & FormHelper.FreePort() & "/"
        Dim answer As Timer = FormHelper.Answer(form, Function() "Cancel")
        ' Cancelling the folder dialog while auto download is off leaves the timer stopped.
        form.btnFolder.PerformClick()
        Assert.False(FormHelper.WaitFor(Function() form.lblInfo.Text <> "", 2)) ' the paused timer stays off
        form.chkAuto.Checked = True
        ' With auto download on, the same cancel restarts the countdown.
        form.btnFolder.PerformClick()
        answer.Stop()
        form.lblInfo.Text = ""
        Assert.True(FormHelper.WaitFor(Function() form.lblInfo.Text.StartsWith("Next download in ")))
        FormHelper.Close(form)
    End Sub

End Class
