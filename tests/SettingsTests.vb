''' <summary>
''' Checks how frmDownloader stores its settings in the data folder's Config.INI and reads them back
''' on load, and the IniReader rules that this storage rests on. One test saves and then reopens on
''' the same folder, one starts from a hand-written file, and one calls IniReader directly.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub SaveDefaultsKeepsThemForTheNextStart()
        Dim form As frmDownloader = FormHelper.Open()
        Dim url As String = "http://127.0.0.1:" & FormHelper.FreePort() & "/"
        form.txtMin.Text = "45"
        form.txtPath.Text = FormHelper.DataFolder & "/status.txt"
        form.txtURL.Text = url
        form.chkAuto.Checked = True
        form.btnSave.PerformClick()
        FormHelper.Close(form)
        ' btnSave writes the keys in this order into a new file, storing a checked box as -1.
        ' FormHelper.Close unchecks chkAuto afterwards, yet the file keeps -1, so unchecking does
        ' not save.
        Assert.Equal({"[Settings]", "Interval=45", "Path=" & FormHelper.DataFolder & "/status.txt", "Url=" & url, "Autostart=-1"},
                     IO.File.ReadAllLines(FormHelper.DataFolder & "/Config.INI"))

        ' Show, unlike Open, keeps the data folder, so the new form reads the file just written.
        form = FormHelper.Show()
        Assert.Equal("45", form.txtMin.Text)
        Assert.Equal(FormHelper.DataFolder & "/status.txt", form.txtPath.Text)
        Assert.Equal(url, form.txtURL.Text)
        Assert.True(form.chkAuto.Checked)
        FormHelper.Close(form)
    End Sub

    <Fact>
    Public Sub StartClampsTheIntervalAndFallsBackOnEmptyValues()
        Dim form As frmDownloader = FormHelper.Open("[Settings]", "Interval=10", "Path=", "Url=")
        ' An Interval below 30 is raised to 30.
        Assert.Equal("30", form.txtMin.Text)
        ' ReadString returns an empty Path as empty rather than as the default. The form then
        ' falls back to lowercase whazzup.txt in ApplicationData, not to Whazzup.txt in the data
        ' folder as it does with no config.
        Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "/whazzup.txt", form.txtPath.Text)
        Assert.Equal("https://api.ivao.aero/v2/tracker/whazzup", form.txtURL.Text)
        FormHelper.Close(form)
    End Sub

    <Fact>
    Public Sub IniReaderRules()
        FormHelper.NewDataFolder()
        Dim ini As New Org.Mentalis.Files.IniReader(FormHelper.DataFolder & "/Test.INI")
        Assert.Equal("none", ini.ReadString("Settings", "Path", "none"))

        IO.File.WriteAllLines(ini.Filename, {"; kept", "[Other]", "Interval=5", "", "[settings]", "MAXLOGFILE=ten", "Interval = 60"})
        ' MAXLOGFILE matches regardless of case but "ten" is not a whole number, so 7 comes back.
        ' The Interval=5 under [Other] is never seen, because only lines after a matching header
        ' count.
        Assert.Equal(7, ini.ReadInteger("Settings", "MaxLogfile", 7))
        Assert.Equal(60, ini.ReadInteger("SETTINGS", "interval", 7))
        Assert.Equal("none", ini.ReadString("Settings", "Path", "none"))
        Assert.Equal("none", ini.ReadString("Missing", "Interval", "none"))

        ini.Write("Settings", "Interval", "90")
        ini.Write("Settings", "Path", "a=b")
        ini.Write("New", "Url", "u")
        ' Interval is rewritten in place without its spaces. Path goes at the end of [settings],
        ' which here is the file's end, and [New] is appended after it with its key. The comment
        ' line and the blank line survive.
        Assert.Equal({"; kept", "[Other]", "Interval=5", "", "[settings]", "MAXLOGFILE=ten", "Interval=90", "Path=a=b", "[New]", "Url=u"},
                     IO.File.ReadAllLines(ini.Filename))
        ' The value is everything after the first equals sign, so a=b reads back whole.
        Assert.Equal("a=b", ini.ReadString("Settings", "Path", "none"))
    End Sub

End Class
