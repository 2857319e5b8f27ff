''' <summary>
''' Checks what frmDownloader does on load: the default settings it shows without a config, and how
''' it prunes old log files according to MaxLogfile. Both are seen in the form's fields and in
''' today's log.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartWithoutConfigShowsDefaults()
        Dim form As frmDownloader = FormHelper.Open()
        ' Without a config the interval shows 120, and the path is Whazzup.txt in the data folder.
        Assert.Equal("120", form.txtMin.Text)
        Assert.Equal(FormHelper.DataFolder & "/Whazzup.txt", form.txtPath.Text)
        Assert.Equal("https://api.ivao.aero/v2/tracker/whazzup", form.txtURL.Text)
        Assert.Contains("Starting", FormHelper.TodaysLog())
        FormHelper.Close(form)
    End Sub

    <Fact>
    Public Sub StartDeletesTheOldestLogsBeyondMaxLogfile()
        FormHelper.NewDataFolder("[Settings]", "MaxLogfile=3")
        ' Five logs are written out of name order. With MaxLogfile=3 the two lowest names are
        ' removed, which leaves three old logs plus today's.
        For Each day As String In {"20260105", "20260101", "20260103", "20260102", "20260104"}
            IO.File.WriteAllText(FormHelper.DataFolder & "/" & day & ".LOG", "")
        Next
        Dim form As frmDownloader = FormHelper.Show()
        FormHelper.Close(form)
        Assert.Equal({"20260103.LOG", "20260104.LOG", "20260105.LOG", Format(Now, "yyyyMMdd") & ".LOG"},
                     IO.Directory.GetFiles(FormHelper.DataFolder, "*.LOG").Select(Function(f) IO.Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
        ' The removal lines come before the Starting line and hold only a time, while the Starting
        ' line has an extra token before its time.
        Assert.Matches("^\d\d:\d\d:\d\d remove log 20260101.LOG\n\d\d:\d\d:\d\d remove log 20260102.LOG\n\S+ \d\d:\d\d:\d\d Starting", FormHelper.TodaysLog())
    End Sub

End Class
