''' <summary>Minimizing needs a window manager on the display (the README's test command starts one).</summary>
Public Class TrayTests

    <Fact>
    Public Sub MinimizeHidesToTheTrayAndTheIconsDoubleClickRestores()
        Dim form As frmDownloader = FormHelper.Open()
        form.WindowState = FormWindowState.Minimized
        Assert.True(FormHelper.WaitFor(Function() Not form.Visible AndAlso form.NotifyIcon.Visible))

        GetType(frmDownloader).GetMethod("NotifyIcon_DoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, {form.NotifyIcon, EventArgs.Empty})
        Assert.True(FormHelper.WaitFor(Function() form.Visible AndAlso Not form.NotifyIcon.Visible AndAlso form.WindowState = FormWindowState.Normal))
        FormHelper.Close(form)
    End Sub

    <Fact>
    Public Sub ExitAsksAndOnlyOkEnds()
        Dim form As frmDownloader = FormHelper.Open()
        form.txtURL.Text = "http://127.0.0.1:" & FormHelper.FreePort() & "/"
        ' Answers the confirm box, which waits in its own message loop, by clicking the button named by reply.
        Dim reply As String = "Cancel"
        Dim answer As New Timer()
        answer.Interval = 300
        AddHandler answer.Tick,
            Sub()
                For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToArray()
                    box.Controls.OfType(Of Button)().First(Function(b) b.Text = reply).PerformClick()
                Next
            End Sub
        answer.Start()

        form.mnuExit.PerformClick()
        Assert.False(FormHelper.WaitFor(Function() form.lblInfo.Text <> "", 2)) ' the paused timer stays off
        form.chkAuto.Checked = True
        form.mnuExit.PerformClick()
        form.lblInfo.Text = ""
        Assert.True(FormHelper.WaitFor(Function() form.lblInfo.Text.StartsWith("Next download in ")))
        Assert.False(form.IsDisposed)
        Assert.DoesNotContain("Exit", FormHelper.TodaysLog())

        form.chkAuto.Checked = False ' so that no timer of the closed form goes on ticking in later tests
        reply = "OK"
        form.mnuExit.PerformClick()
        answer.Stop()
        Assert.True(form.IsDisposed)
        Assert.EndsWith(" Exit" & Environment.NewLine, FormHelper.TodaysLog())
    End Sub

End Class
