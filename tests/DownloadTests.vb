''' <summary>
''' Drives frmDownloader's download button, auto-download timer and autostart setting against the
''' local whazzup server that FormHelper.WithServer starts, checking the label text, today's log and
''' the written files. Each test starts on a fresh data folder through FormHelper.Open. Each form is
''' closed before its test ends, with the auto download unchecked first so that no timer keeps
''' firing into later tests.
''' </summary>
Public Class DownloadTests

    <Fact>
    Public Sub DownloadNowConvertsTheWhazzup()
        FormHelper.WithServer(
            Sub(url)
                Dim form As frmDownloader = FormHelper.Open()
                form.txtURL.Text = url
                form.txtPath.Text = FormHelper.DataFolder & "/out.txt"
                form.btnDownload.PerformClick()
                ' The label must match exactly, trailing space included. The assert follows
                ' PerformClick directly, so the test relies on the click returning only after the
                ' download is done.
                Assert.Equal("Download completed ", form.lblInfo.Text)
                FormHelper.Close(form)
            End Sub)
        ' The raw download is kept beside the converted file, named by adding .json to the output
        ' path, and it is still there after the server stops.
        Assert.True(IO.File.Exists(FormHelper.DataFolder & "/out.txt.json"))

        Dim lines As String() = IO.File.ReadAllLines(FormHelper.DataFolder & "/out.txt")
        ' The first eight lines run up to the clients header. CONNECTED CLIENTS=7 matches the
        ' seven client lines at indexes 8 to 14, and CONNECTED SERVERS=2 matches the two server
        ' lines at the end.
        Assert.Equal({"!GENERAL", "RELOAD=1", "VERSION=7", "UPDATE=20261216102030123", "CONNECTED CLIENTS=7", "CONNECTED SERVERS=2", "CONNECTED AIRPORTS=0", "!CLIENTS"},
                     lines.Take(8).ToArray())
        Dim clients As String() = lines.Skip(8).Take(7).ToArray()
        ' Client lines are expected in ordinal order of their callsign, which is the text before
        ' the first colon.
        Assert.Equal({"AZA101", "DLH7MX", "EDDF_OBS", "EDDF_TWR", "KLM1234", "LIRF_APP", "OBS_XK"},
                     clients.Select(Function(c) c.Split(":"c)(0)).ToArray())
        Assert.Equal("AZA101:100002:100002:PILOT::::::1//-/:::::WS2::2::::0::0000:0000:00:00:00:00::::::::::20261216100000:altitude/win:1.13.2:2:2:::0::P3D::", clients(0))
        ' The ATC text lines are joined into one field, with each line prefixed by a caret and
        ' Chr(167).
        Assert.Equal("EDDF_TWR:200002:200002:ATC:121.850:50:8.5:0:0::::::WS1:B:6:0:4:30::::::::::::::::" &
                     "EDDF_TWR Tower^" & Chr(167) & "Information B recorded at 10|15z^" & Chr(167) & "Runway 25C in use:" &
                     "20261216093000:20261216093000:aurora/win:1.2.3:6:6:::::::", clients(3))
        Assert.Equal("KLM1234:100001:100001:PILOT::50.5:7.25:36000:452:1/B738/M-SDFGRWY/LB1:N0450:EHAM:F360:LIRF:WS1::3:2000:::2:I:" &
                     "1430:1445:02:05:04:30:LIRN:PBN/A1B1 DOF/261216:LOPIK UL980 PAM:::::::20261216080500:altitude/win:1.13.2:3:3:LIMC:S:150:0:MSFS:Boeing 737-800:", clients(4))
        Assert.Equal("OBS_XK:300001:300001:ATC:199.998:::0:0::::::WS1:B:2:0::::::::::::::::::::20261216101000:webeye:2.0:2:2:::::::", clients(6))
        ' From index 15 the airports header is followed directly by the servers header, since no
        ' airports are counted. The two server lines come last.
        Assert.Equal({"!AIRPORTS", "!SERVERS", "WS2:127.0.0.1:IT:Europe| South:3:1000:ws2.whazzup.test:", "WS1:127.0.0.1:DE:Europe Central:4:1000:ws1.whazzup.test:"},
                     lines.Skip(15).ToArray())
    End Sub

    <Fact>
    Public Sub DownloadErrorIsShownAndTheNextDownloadWorks()
        Dim form As frmDownloader = FormHelper.Open()
        ' FreePort gives a loopback port with nothing listening, so the download fails on
        ' connecting and takes the error path, which must both show and log the error.
        form.txtURL.Text = "http://127.0.0.1:" & FormHelper.FreePort() & "/"
        form.btnDownload.PerformClick()
        Assert.StartsWith("Error:", form.lblInfo.Text)
        Assert.Contains("Error in Download", FormHelper.TodaysLog())

        ' The same form must then download normally, so an error leaves no state that blocks the
        ' next attempt; txtPath keeps its default here.
        FormHelper.WithServer(
            Sub(url)
                form.txtURL.Text = url
                form.btnDownload.PerformClick()
                Assert.Equal("Download completed ", form.lblInfo.Text)
            End Sub)
        FormHelper.Close(form)
    End Sub

    <Fact>
    Public Sub AutoDownloadRunsFromTheTimerUntilPaused()
        FormHelper.WithServer(
            Sub(url)
                Dim form As frmDownloader = FormHelper.Open()
                form.txtURL.Text = url
                form.txtMin.Text = "2"
                form.chkAuto.Checked = True
                ' Checking chkAuto starts a countdown rather than a download, so the label shows
                ' the wait while no file exists yet.
                Assert.True(FormHelper.WaitFor(Function() form.lblInfo.Text.StartsWith("Next download in ")))
                Assert.False(IO.File.Exists(form.txtPath.Text))
                ' The timed download must arrive within WaitFor's ten-second default, and its log
                ' line carries the txtMin value 2.
                Assert.True(FormHelper.WaitFor(Function() IO.File.Exists(form.txtPath.Text)))
                Assert.Contains("Timer elapsed 2", FormHelper.TodaysLog())

                form.chkAuto.Checked = False
                Assert.Equal("Auto Download paused", form.lblInfo.Text)
                ' The timer is already stopped by the unchecking, so a plain Close is enough here.
                form.Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub AutostartDownloadsAtStart()
        FormHelper.WithServer(
            Sub(url)
                ' Autostart=-1 is how a checked box is stored, as the settings test shows. The
                ' form checks chkAuto and downloads from the configured Url before Open returns,
                ' with no click needed.
                Dim form As frmDownloader = FormHelper.Open("[Settings]", "Autostart=-1", "Url=" & url)
                Assert.True(form.chkAuto.Checked)
                Assert.Equal("Download completed ", form.lblInfo.Text)
                Assert.True(IO.File.Exists(form.txtPath.Text))
                FormHelper.Close(form)
            End Sub)
    End Sub

End Class
