<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Opens frmDownloader as the program does, with its data folder under a new temporary
''' XDG_CONFIG_HOME, never the real home.
''' </summary>
Public Module FormHelper

    Public DataFolder As String

    ''' <summary>A new, empty data folder; config lines, if any, become its Config.INI.</summary>
    Public Sub NewDataFolder(ParamArray configLines As String())
        Dim home As String = IO.Path.Combine(IO.Path.GetTempPath(), "whazzup-test-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home)
        DataFolder = home & "/WhazzupDownloader"
        IO.Directory.CreateDirectory(DataFolder)
        If configLines.Length > 0 Then IO.File.WriteAllLines(DataFolder & "/Config.INI", configLines)
    End Sub

    Public Function Open(ParamArray configLines As String()) As frmDownloader
        NewDataFolder(configLines)
        Return Show()
    End Function

    ''' <summary>Shows a new form on the current data folder.</summary>
    Public Function Show() As frmDownloader
        Dim form As New frmDownloader()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>Stops the auto download's timer, which would go on ticking after Close, and closes the form.</summary>
    Public Sub Close(form As frmDownloader)
        form.chkAuto.Checked = False
        form.Close()
    End Sub

    ''' <summary>A loopback port on which nothing listens.</summary>
    Public Function FreePort() As Integer
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    ''' <summary>
    ''' Runs job with the URL of the whazzup stand-in (stubs/), started as the README does with
    ''' stubs/whazzup.json on a free loopback port, and stops the stand-in after it.
    ''' </summary>
    Public Sub WithServer(job As Action(Of String))
        Dim port As Integer = FreePort()
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim start As New ProcessStartInfo("mono", """" & IO.Path.Combine(folder, "WhazzupServer.exe") & """ " & port & " """ & IO.Path.Combine(folder, "whazzup.json") & """")
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        Dim server As Process = Process.Start(start)
        Try
            server.StandardOutput.ReadLine() ' it prints a line once it listens
            job("http://127.0.0.1:" & port & "/")
        Finally
            server.Kill()
        End Try
    End Sub

    ''' <summary>Runs the message loop, and so the form's timer, until done gives True or the seconds pass.</summary>
    Public Function WaitFor(done As Func(Of Boolean), Optional seconds As Integer = 10) As Boolean
        Dim deadline As Date = Now.AddSeconds(seconds)
        While Not done() AndAlso Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return done()
    End Function

    ''' <summary>
    ''' Answers each box over form (the Exit box, the folder dialog), which waits in its own message
    ''' loop, by clicking its button named by reply; Stop the returned timer when done.
    ''' </summary>
    Public Function Answer(form As Form, reply As Func(Of String)) As Timer
        Dim timer As New Timer()
        timer.Interval = 300
        AddHandler timer.Tick,
            Sub()
                For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToArray()
                    box.Controls.OfType(Of Button)().First(Function(b) b.Text = reply()).PerformClick()
                Next
            End Sub
        timer.Start()
        Return timer
    End Function

    Public Function TodaysLog() As String
        Return IO.File.ReadAllText(DataFolder & "/" & Format(Now, "yyyyMMdd") & ".LOG")
    End Function

End Module
