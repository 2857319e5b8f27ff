' Downloads a JSON tracker feed over HTTPS, keeps the raw text beside the target file with a
' ".json" suffix, and rewrites it as a colon-delimited text file with !GENERAL, !CLIENTS,
' !AIRPORTS and !SERVERS sections. Settings are read from an INI file in the user's
' application-data folder on load and written back by the Save button. The form's text boxes then
' hold the live interval, output path and URL that every later step reads. A one-second timer
' compares the time since LastTime with the interval and calls DownloadAndConvert, which resets
' LastTime at its end even after an error. Manual downloads, folder changes and toggling auto mode
' also restart that countdown, while minimizing hides the form behind a tray icon and each step
' appends to a daily log whose oldest files are pruned at startup.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.IO
Imports System.Net
Imports System.Text
Imports WhazzupDownloader.Org.Mentalis.Files

Public Class frmDownloader

    Public sLogFolder As String
    Public ApplicationConfigFilename As String
    ''' <summary>
    ''' Fallback output path, used only when the Path setting comes back empty; it sits directly in
    ''' the application-data folder, not in the WhazzupDownloader subfolder that the INI default
    ''' points to.
    ''' </summary>
    Dim sFileNameTXT As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & IO.Path.DirectorySeparatorChar & "whazzup.txt"
    Const sApiWhazzup As String = "https://api.ivao.aero/v2/tracker/whazzup"

    ''' <summary>
    ''' Created with an empty filename, so Form1_Load must set Filename before the first read;
    ''' CheckLogs and btnSave depend on that having happened.
    ''' </summary>
    Dim ini As New IniReader("")

    ''' <summary>
    ''' Starts at Date's minimum value, so a tick before any download sees a huge elapsed time and
    ''' downloads at once; every path that restarts the countdown sets it to Now.
    ''' </summary>
    Dim LastTime As Date
    ''' <summary>
    ''' The Tick handler runs on the UI thread and reads the form's controls directly; the
    ''' one-second interval is only a polling rate, and the real download interval comes from
    ''' txtMin.
    ''' </summary>
    Private WithEvents MyTimer As New Timer  '  Create a timer.
    Public bFirstTime As Boolean = True

    Public sAppDataFolder As String
    Public sProgramFolder As String
    ''' <summary>
    ''' "0" means off; any other text, including the "-1" that btnSave writes, turns auto mode on at
    ''' load.
    ''' </summary>
    Public sAutoStart As String = "0"

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The timer stays off unless auto mode is switched on below or through the check box.
        MyTimer.Enabled = False
        MyTimer.Interval = 1000

        sProgramFolder = My.Application.Info.DirectoryPath
        sAppDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & IO.Path.DirectorySeparatorChar & "WhazzupDownloader"

        ApplicationConfigFilename = sAppDataFolder & IO.Path.DirectorySeparatorChar & "Config.INI"

        sLogFolder = sAppDataFolder

        ' The folder must exist before the INI file and the daily log are used in it.
        If Not Directory.Exists(sAppDataFolder) Then Directory.CreateDirectory(sAppDataFolder)

        ini.Filename = ApplicationConfigFilename
        ' The interval is kept as text and the timer treats it as seconds, not minutes.
        txtMin.Text = ini.ReadString("Settings", "Interval", "120")
        txtPath.Text = ini.ReadString("Settings", "Path", sAppDataFolder & IO.Path.DirectorySeparatorChar & "Whazzup.txt")
        txtURL.Text = ini.ReadString("Settings", "Url", sApiWhazzup)
        sAutoStart = ini.ReadString("Settings", "Autostart", "0")

        ' Runs after ini.Filename is set because CheckLogs reads MaxLogfile from the INI file.
        CheckLogs()

        lblInfo.Text = ""
        lblLast.Text = ""

        If txtMin.Text = "" Then txtMin.Text = "120"
        ' Val reads only a leading number, so "abc" and "10" both become "30", while "45s" stays
        ' as typed and the timer later uses 45.
        If Val(txtMin.Text) < 30 Then txtMin.Text = "30"
        If txtPath.Text = "" Then txtPath.Text = sFileNameTXT
        If txtURL.Text = "" Then txtURL.Text = sApiWhazzup

        If sAutoStart = "" Then sAutoStart = "0"
        Logfile("Starting ..." & sAutoStart)

        ' Setting chkAuto.Checked raises CheckedChanged when the value changes, which sets
        ' LastTime and starts the timer before this first download; the download then resets
        ' LastTime again.
        If sAutoStart <> "0" Then
            chkAuto.Checked = True
            Try
                DownloadAndConvert()
            Catch ex As Exception

            End Try
            MyTimer.Interval = 1000
            MyTimer.Enabled = True
        End If

        NotifyIcon.BalloonTipIcon = ToolTipIcon.Info
        NotifyIcon.BalloonTipText = "Whazzup Downloader"
        NotifyIcon.BalloonTipTitle = "Whazzup Downloader"

    End Sub

    ''' <summary>
    ''' Each tick either downloads or shows the countdown. Example: interval 120 and the last
    ''' download 90 seconds ago gives "Next download in 30 seconds".
    ''' </summary>
    Private Sub MyTimer_Elapsed() Handles MyTimer.Tick

        ' On the first tick in auto mode the window is minimized, and SizeChanged then hides it to
        ' the tray; without auto mode bFirstTime stays True but the inner test keeps it from
        ' acting.
        If bFirstTime Then
            If sAutoStart <> "0" Then
                Me.WindowState = FormWindowState.Minimized
                bFirstTime = False
            End If
        End If

        ' Strict greater-than: with an interval of 120 the download fires on the tick where
        ' DateDiff reports 121 seconds.
        If DateDiff(DateInterval.Second, LastTime, Now()) > Val(txtMin.Text) Then

            ' Stopping the timer keeps the DoEvents calls inside DownloadAndConvert from
            ' dispatching another tick and starting a second download on top of this one.
            MyTimer.Stop()  ' Disable Timer

            Logfile("Timer elapsed " & txtMin.Text)

            btnDownload.Enabled = False
            DownloadAndConvert()
            btnDownload.Enabled = True

            MyTimer.Start()  ' Enable Timer

        Else
            Dim iNext As Long = Val(txtMin.Text) - DateDiff(DateInterval.Second, LastTime, Now())
            lblInfo.Text = "Next download in " & CStr(iNext) & " seconds"
            ' The tray tooltip shows the countdown and, on a second line, the last download time,
            ' cut to 63 characters to stay within the length NotifyIcon.Text accepts.
            NotifyIcon.Text = Microsoft.VisualBasic.Left(lblInfo.Text & vbCrLf & lblLast.Text, 63)

        End If

    End Sub

    ''' <summary>
    ''' Fetches the feed, saves it, rebuilds every section in memory and writes the text file only
    ''' as the last step of the Try; any exception skips the write, shows the message and still ends
    ''' by resetting LastTime.
    ''' </summary>
    Private Sub DownloadAndConvert()


        lblInfo.Text = "Download in progress"
        NotifyIcon.Text = lblInfo.Text

        lblInfo.Refresh()
        ' Lets the label repaint and the window respond before the synchronous request blocks the
        ' UI thread.
        Application.DoEvents()
        Logfile("Downloading from " & txtURL.Text & " ...")

        Try

            ' The raw copy is the output path with ".json" appended, for example
            ' "Whazzup.txt.json".
            Dim sFileDownload As String = txtPath.Text & ".json"

            ' This sets the protocol for the whole process, replacing any other protocols that
            ' were enabled.
            System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            Dim request As HttpWebRequest
            Dim response As HttpWebResponse = Nothing

            request = DirectCast(WebRequest.Create(txtURL.Text), HttpWebRequest)
            response = DirectCast(request.GetResponse(), HttpWebResponse)

            Dim sReader As StreamReader = New StreamReader(response.GetResponseStream())

            Dim rawresp As String
            ' The whole body is read into memory before the response is disposed.
            Using response
                rawresp = sReader.ReadToEnd()
            End Using

            System.IO.File.WriteAllText(sFileDownload, rawresp)

            Logfile("Downloaded " & sFileDownload & "(" & rawresp.Length.ToString & " bytes)")

            Dim iServers As Int16 = 0

            Dim sUpdateAt As String
            rawresp = System.IO.File.ReadAllText(sFileDownload)

            ' Turns JSON nulls into empty strings (Json.NET accepts single-quoted strings), so a
            ' null flightPlan, lastTrack or atis later yields a token whose ToString is "", which
            ' is what the placeholder checks below test; it matches only with no space after the
            ' colon.
            rawresp = rawresp.Replace(":null", ":''")   ' CHANGE NULL to BLANK

            sUpdateAt = ""
            Try
                ' Formatting.None keeps the value's quotes; the Replace chain then removes quotes
                ' and the date and time separators, leaving only digits. If the key is missing the
                ' exception is swallowed and sUpdateAt stays "", replaced later by the current UTC
                ' time.
                sUpdateAt = JObject.Parse(rawresp)("updatedAt").ToString(Formatting.None)
                sUpdateAt = sUpdateAt.Replace("""", "").Replace(":", "").Replace("T", "").Replace("-", "").Replace("Z", "").Replace(".", "").Replace(" ", "").Replace("/", "")

            Catch ex As Exception

            End Try

            ' The text is parsed once per section; a missing key gives Nothing, and the loop over
            ' it then throws into the outer Catch.
            Dim jServers As JToken = JObject.Parse(rawresp)("servers")
            Dim jClients As JToken = JObject.Parse(rawresp)("clients")
            Dim jConnections As JToken = JObject.Parse(rawresp)("connections")

            Dim sbOnline As StringBuilder = New StringBuilder
            Dim sbGeneral As StringBuilder = New StringBuilder
            sbGeneral.AppendLine("!GENERAL")
            Dim sbServers As StringBuilder = New StringBuilder
            sbServers.AppendLine("!SERVERS")
            ' Each server line has seven colon-terminated fields. A colon inside a value becomes
            ' "|", so a reader splitting on ":" sees the same field positions; "a:b" is written as
            ' "a|b".
            For Each item In jServers
                iServers = iServers + 1
                sbServers.Append(item("id").ToString.Replace(":", "|") & ":")
                sbServers.Append(item("ip").ToString.Replace(":", "|") & ":")
                sbServers.Append(item("countryId").ToString.Replace(":", "|") & ":")
                sbServers.Append(item("description").ToString.Replace(":", "|") & ":")
                sbServers.Append(item("currentConnections").ToString.Replace(":", "|") & ":")
                sbServers.Append(item("maximumConnections").ToString.Replace(":", "|") & ":")
                sbServers.Append(item("hostname").ToString.Replace(":", "|") & ":")
                sbServers.AppendLine("")
            Next

            Dim sbAirports As StringBuilder = New StringBuilder
            sbAirports.AppendLine("!AIRPORTS")

            Dim sbClients As StringBuilder = New StringBuilder
            sbClients.AppendLine("!CLIENTS")

            'PILOTS

            Dim pilots As JArray = CType(jClients("pilots"), JArray)
            For Each item In pilots
                Dim pilotSession As JToken = item("pilotSession")

                Dim flightPlan As JToken = item("flightPlan")
                ' A null flight plan (now "") is swapped for an object holding every key read
                ' below, so each lookup returns an empty or zero value instead of Nothing and the
                ' line keeps its field count.
                If flightPlan.ToString = "" Then flightPlan = JObject.Parse("{'revision': 0,'aircraftId': '','aircraftNumber': 1,'departureId': '','arrivalId': '','alternativeId': '','alternative2Id': '','route': '','remarks': '','speed': '','level': '','flightRules': '','flightType': '','eet': 0,'endurance': 0,'departureTime': 0,'actualDepartureTime': 0,'peopleOnBoard': 0,'createdAt': '','updatedAt': '','aircraftEquipments': '','aircraftTransponderTypes': '','aircraft': {  'icaoCode': '',  'model': '',  'wakeTurbulence': '',  'isMilitary': false,  'description': ''}}")

                Dim lastTrack As JToken = item("lastTrack")
                If lastTrack.ToString = "" Then lastTrack = JObject.Parse("{'latitude': '', 'longitude': '', 'altitude': '', 'groundSpeed': '', 'transponder': '', 'timestamp': '', 'onGround': ''}")

                Dim aircraft As JToken = flightPlan("aircraft")
                ' The placeholder flight plan already holds an empty aircraft, so this check
                ' matters when a real flight plan has a null aircraft.
                If aircraft.ToString = "" Then aircraft = JObject.Parse("{'icaoCode': '', 'model': '', 'wakeTurbulence': '', 'isMilitary': 0, 'description': ''}")

                sbOnline.Append(item("callsign").ToString.Replace(":", "|") & ":")
                sbOnline.Append(item("userId").ToString.Replace(":", "|") & ":")
                ' userId fills two consecutive fields.
                sbOnline.Append(item("userId").ToString.Replace(":", "|") & ":")

                sbOnline.Append("PILOT:")
                sbOnline.Append(":")

                ' Decimal commas become dots, so coordinates never use a comma as their decimal
                ' separator.
                sbOnline.Append(lastTrack("latitude").ToString.Replace(":", "|").Replace(",", ".") & ":")
                sbOnline.Append(lastTrack("longitude").ToString.Replace(":", "|").Replace(",", ".") & ":")

                sbOnline.Append(lastTrack("altitude").ToString.Replace(":", "|") & ":")
                sbOnline.Append(lastTrack("groundSpeed").ToString.Replace(":", "|") & ":")

                ' Builds one field as number/type/wake-equipment/transponder; values 1, "A320",
                ' "M", "SDFG", "LB1" give "1/A320/M-SDFG/LB1".
                sbOnline.Append(flightPlan("aircraftNumber").ToString.Replace(":", "|") & "/")
                sbOnline.Append(aircraft("icaoCode").ToString.Replace(":", "|") & "/")
                sbOnline.Append(aircraft("wakeTurbulence").ToString.Replace(":", "|") & "-")
                sbOnline.Append(flightPlan("aircraftEquipments").ToString.Replace(":", "|") & "/")
                sbOnline.Append(flightPlan("aircraftTransponderTypes").ToString.Replace(":", "|") & ":")

                sbOnline.Append(flightPlan("speed").ToString.Replace(":", "|") & ":")
                sbOnline.Append(flightPlan("departureId").ToString.Replace(":", "|") & ":")
                sbOnline.Append(flightPlan("level").ToString.Replace(":", "|") & ":")
                sbOnline.Append(flightPlan("arrivalId").ToString.Replace(":", "|") & ":")

                sbOnline.Append(item("serverId").ToString.Replace(":", "|") & ":")
                sbOnline.Append(":")
                sbOnline.Append(item("rating").ToString.Replace(":", "|") & ":")
                sbOnline.Append(lastTrack("transponder").ToString.Replace(":", "|") & ":")
                sbOnline.Append(":")
                sbOnline.Append(":")

                sbOnline.Append(flightPlan("revision").ToString.Replace(":", "|") & ":")
                sbOnline.Append(flightPlan("flightRules").ToString.Replace(":", "|") & ":")
                ' Times arrive as seconds; DbToNumber turns "" into 0, giving "0000". Example:
                ' 45000 seconds is 12 h 30 min, written "1230". Only the Hours component is used,
                ' so 90000 seconds (25 h) writes "0100".
                Dim dt1 As TimeSpan = TimeSpan.FromSeconds(DbToNumber(flightPlan("departureTime").ToString))

                sbOnline.Append(Format(dt1.Hours, "00") & Format(dt1.Minutes, "00") & ":")
                Dim dt2 As TimeSpan = TimeSpan.FromSeconds(DbToNumber(flightPlan("actualDepartureTime").ToString))
                sbOnline.Append(Format(dt2.Hours, "00") & Format(dt2.Minutes, "00") & ":")
                ' eet and endurance each fill two fields, hours then minutes: 5400 seconds gives
                ' "01" and "30".
                Dim dt3 As TimeSpan = TimeSpan.FromSeconds(DbToNumber(flightPlan("eet").ToString))
                sbOnline.Append(Format(dt3.Hours, "00") & ":")
                sbOnline.Append(Format(dt3.Minutes, "00") & ":")
                Dim dt4 As TimeSpan = TimeSpan.FromSeconds(DbToNumber(flightPlan("endurance").ToString))
                sbOnline.Append(Format(dt4.Hours, "00") & ":")
                sbOnline.Append(Format(dt4.Minutes, "00") & ":")

                sbOnline.Append(flightPlan("alternativeId").ToString.Replace(":", "|") & ":")
                sbOnline.Append(flightPlan("remarks").ToString.Replace(":", "|") & ":")
                sbOnline.Append(flightPlan("route").ToString.Replace(":", "|") & ":")

                ' These empty fields hold their positions so the later fields stay at the expected
                ' indexes.
                sbOnline.Append(":")    ' ENROUTEid
                sbOnline.Append(":")    ' ENROUTE_time1
                sbOnline.Append(":")    ' enroute_time2
                sbOnline.Append(":")    ' M
                sbOnline.Append(":")    ' N
                sbOnline.Append(":")    ' O

                ' createdAt is reduced to digits like updatedAt; unlike the ATC and observer
                ' lines, spaces and slashes are not removed here.
                sbOnline.Append(item("createdAt").ToString(Formatting.None).Replace("""", "").Replace(":", "").Replace("T", "").Replace("-", "").Replace("Z", "").Replace(".", "") & ":")
                sbOnline.Append(item("softwareTypeId").ToString.Replace(":", "|") & ":")
                sbOnline.Append(item("softwareVersion").ToString.Replace(":", "|") & ":")
                sbOnline.Append(item("rating").ToString.Replace(":", "|") & ":")
                sbOnline.Append(item("rating").ToString.Replace(":", "|") & ":")

                sbOnline.Append(flightPlan("alternative2Id").ToString.Replace(":", "|") & ":")
                sbOnline.Append(flightPlan("flightType").ToString.Replace(":", "|") & ":")
                sbOnline.Append(flightPlan("peopleOnBoard").ToString.Replace(":", "|") & ":")
                ' Lower-casing first makes "True"/"False" map to "1"/"0"; the placeholder's empty
                ' value stays empty.
                sbOnline.Append(lastTrack("onGround").ToString.Replace(":", "|").ToLower.Replace("false", "0").Replace("true", "1") & ":")
                sbOnline.Append(pilotSession("simulatorId").ToString.Replace(":", "|") & ":")
                sbOnline.Append(aircraft("model").ToString.Replace(":", "|") & ":")

                sbOnline.AppendLine("")    ' End 

            Next

            '''' ATCS

            Dim atcs As JArray = CType(jClients("atcs"), JArray)
            For Each item In atcs
                Dim atcSession As JToken = item("atcSession")
                Dim atis As Object = Nothing
                ' Covers a missing atis key; a null atis became "" through the earlier replace and
                ' is handled below.
                If item("atis") Is Nothing Then
                    atis = JObject.Parse("{'lines': [],'revision':'','timestamp':''}")
                Else
                    atis = item("atis")
                End If

                Dim atisLines As Object = Nothing
                If atis IsNot Nothing Then
                    ' Both checks guarantee atis has a lines array, so atisLines is always set in
                    ' this branch.
                    If atis.ToString = "" Then atis = JObject.Parse("{'lines': [],'revision':'','timestamp':''}")
                    If atis("lines") Is Nothing Then atis = JObject.Parse("{'lines': [],'revision':'','timestamp':''}")
                    atisLines = atis("lines")
                Else
                    atis = JObject.Parse("{'lines': [],'revision':'','timestamp':''}")
                End If

                Dim lastTrack As JToken = item("lastTrack")
                ' The ATC placeholder carries distance instead of altitude, because ATC lines read
                ' distance.
                If lastTrack.ToString = "" Then lastTrack = JObject.Parse("{'latitude': '', 'longitude': '', 'distance': '', 'groundSpeed': '', 'transponder': '', 'timestamp': '', 'onGround': ''}")

                sbOnline.Append(item("callsign").ToString.Replace(":", "|") & ":")
                sbOnline.Append(item("userId").ToString.Replace(":", "|") & ":")
                sbOnline.Append(item("userId").ToString.Replace(":", "|") & ":")

                sbOnline.Append("ATC:")
                ' Pads with zeros and cuts to seven characters: "118.7" becomes "118.7000" then
                ' "118.700"; "121.975" stays "121.975".
                sbOnline.Append(Microsoft.VisualBasic.Left(atcSession("frequency").ToString.Replace(":", "|").Replace(",", ".") & "000", 7) & ":")
                sbOnline.Append(lastTrack("latitude").ToString.Replace(":", "|").Replace(",", ".") & ":")
                sbOnline.Append(lastTrack("longitude").ToString.Replace(":", "|").Replace(",", ".") & ":")
                sbOnline.Append("0:")
                sbOnline.Append("0:")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(item("serverId").ToString.Replace(":", "|") & ":")
                sbOnline.Append("B:")   ' protocol
                sbOnline.Append(item("rating").ToString.Replace(":", "|") & ":")
                sbOnline.Append("0:")
                ' Maps the position to a facility digit; an unknown position writes nothing, and
                ' the colon that follows still closes the field.
                Select Case atcSession("position").ToString.ToUpper
                    Case "OBS"
                        sbOnline.Append("0")
                    Case "FSS"
                        sbOnline.Append("1")
                    Case "DEL"
                        sbOnline.Append("2")
                    Case "GND"
                        sbOnline.Append("3")
                    Case "TWR"
                        sbOnline.Append("4")
                    Case "APP"
                        sbOnline.Append("5")
                    Case "ACC"
                        sbOnline.Append("6")
                    Case "DEP"
                        sbOnline.Append("7")
                    Case Else
                End Select
                sbOnline.Append(":")
                ' Either branch writes exactly one field, so a missing distance keeps the field
                ' count.
                If lastTrack("distance") IsNot Nothing Then
                    sbOnline.Append(lastTrack("distance").ToString.Replace(":", "|") & ":")
                Else
                    sbOnline.Append(":")
                End If
                sbOnline.Append(":") ' GND SPEED
                sbOnline.Append(":") ' M
                sbOnline.Append(":") ' N
                sbOnline.Append(":") ' O
                sbOnline.Append(":") ' P
                sbOnline.Append(":") 'Q
                sbOnline.Append(":") 'R
                sbOnline.Append(":") 'S
                sbOnline.Append(":") 'T
                sbOnline.Append(":") 'U
                sbOnline.Append(":") 'V
                sbOnline.Append(":") 'W
                sbOnline.Append(":") ' X
                sbOnline.Append(":") ' Y
                sbOnline.Append(":") ' Z
                Dim sATIS As String = ""
                If Not atisLines Is Nothing Then
                    ' Lines are trimmed and joined with "^" followed by Chr(167): lines "A" and
                    ' "B" give "A^" & Chr(167) & "B"; an empty lines array leaves the field empty.
                    For Each t In atisLines
                        sATIS = sATIS + IIf(sATIS = "", "", "^" & Chr(167)) + t.ToString.Replace(":", "|").Trim
                    Next
                Else
                    sATIS = "NO ATIS"
                End If
                sbOnline.Append(sATIS & ":") ' ATIS
                ' createdAt, reduced to digits, fills two consecutive fields.
                sbOnline.Append(item("createdAt").ToString(Formatting.None).Replace("""", "").Replace(":", "").Replace("T", "").Replace("-", "").Replace("Z", "").Replace(".", "").Replace(" ", "").Replace("/", "") & ":")
                sbOnline.Append(item("createdAt").ToString(Formatting.None).Replace("""", "").Replace(":", "").Replace("T", "").Replace("-", "").Replace("Z", "").Replace(".", "").Replace(" ", "").Replace("/", "") & ":")
                sbOnline.Append(item("softwareTypeId").ToString.Replace(":", "|") & ":")
                sbOnline.Append(item("softwareVersion").ToString.Replace(":", "|") & ":")
                sbOnline.Append(item("rating").ToString.Replace(":", "|") & ":")
                sbOnline.Append(item("rating").ToString.Replace(":", "|") & ":")
                sbOnline.Append(":") ' AQ
                sbOnline.Append(":") 'AR
                sbOnline.Append(":") ' AS
                sbOnline.Append(":") ' AT
                sbOnline.Append(":") ' AU
                sbOnline.Append(":") ' AV
                sbOnline.AppendLine("")    ' End 

            Next

            '''' OBSERVERS

            Dim observers As JArray = CType(jClients("observers"), JArray)
            ' Observer lines follow the ATC layout with the facility field left empty and no ATIS
            ' text.
            For Each item In observers

                Dim atcSession As JToken = item("atcSession")

                Dim lastTrack As JToken = item("lastTrack")
                If lastTrack.ToString = "" Then lastTrack = JObject.Parse("{'latitude': '', 'longitude': '', 'distance': '', 'groundSpeed': '', 'transponder': '', 'timestamp': '', 'onGround': ''}")

                sbOnline.Append(item("callsign").ToString.Replace(":", "|") & ":")
                sbOnline.Append(item("userId").ToString.Replace(":", "|") & ":")
                sbOnline.Append(item("userId").ToString.Replace(":", "|") & ":")

                sbOnline.Append("ATC:")
                sbOnline.Append(Microsoft.VisualBasic.Left(atcSession("frequency").ToString.Replace(":", "|").Replace(",", ".") & "000", 7) & ":")
                sbOnline.Append(lastTrack("latitude").ToString.Replace(":", "|").Replace(",", ".") & ":")
                sbOnline.Append(lastTrack("longitude").ToString.Replace(":", "|").Replace(",", ".") & ":")
                sbOnline.Append("0:")
                sbOnline.Append("0:")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(item("serverId").ToString.Replace(":", "|") & ":")
                sbOnline.Append("B:")
                sbOnline.Append(item("rating").ToString.Replace(":", "|") & ":")
                sbOnline.Append("0:")
                sbOnline.Append(":")
                If lastTrack("distance") IsNot Nothing Then
                    sbOnline.Append(lastTrack("distance").ToString.Replace(":", "|") & ":")
                Else
                    sbOnline.Append(":")
                End If
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(item("createdAt").ToString(Formatting.None).Replace("""", "").Replace(":", "").Replace("T", "").Replace("-", "").Replace("Z", "").Replace(".", "").Replace(" ", "").Replace("/", "") & ":")

                sbOnline.Append(item("softwareTypeId").ToString.Replace(":", "|") & ":")
                sbOnline.Append(item("softwareVersion").ToString.Replace(":", "|") & ":")
                sbOnline.Append(item("rating").ToString.Replace(":", "|") & ":")
                sbOnline.Append(item("rating").ToString.Replace(":", "|") & ":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.Append(":")
                sbOnline.AppendLine("")    ' End 
            Next

            '' ORDER CLIENTS ALPHABETICALLY

            Dim SortedList As List(Of String)

            ' Each client line was ended by AppendLine with Environment.NewLine, so splitting on it
            ' gives one entry per client. Empty entries are dropped, so the count below equals the
            ' number of clients written. The sort uses the default culture-aware comparer.
            SortedList = New List(Of String)(sbOnline.ToString.Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries))
            ' The callsign is the first field of every line, so this orders clients by callsign.
            SortedList.Sort()
            ' The join leaves no newline after the last client; the AppendLine below supplies it.
            sbOnline = New StringBuilder(String.Join(Environment.NewLine, SortedList.ToArray()))

            '' BUILD CLIENTS
            sbClients.AppendLine(sbOnline.ToString)

            ' CStr formats the date with the current culture, so this fallback differs in shape
            ' from the digit-only updatedAt.
            If sUpdateAt = "" Then sUpdateAt = CStr(Now.ToUniversalTime())

            sbGeneral.AppendLine("RELOAD=1")
            sbGeneral.AppendLine("VERSION=7")
            sbGeneral.AppendLine("UPDATE=" & sUpdateAt)

            sbGeneral.AppendLine("CONNECTED CLIENTS=" & SortedList.Count.ToString)
            sbGeneral.AppendLine("CONNECTED SERVERS=" & iServers.ToString)
            ' The airports section is written as a header only, so its count is fixed at 0.
            sbGeneral.AppendLine("CONNECTED AIRPORTS=0")

            ' The builder is reused for the final file, in the section order GENERAL, CLIENTS,
            ' AIRPORTS, SERVERS.
            sbOnline.Length = 0
            sbOnline.Append(sbGeneral.ToString)     ' General
            sbOnline.Append(sbClients.ToString)        ' Clients
            sbOnline.Append(sbAirports.ToString)      ' Airports
            sbOnline.Append(sbServers.ToString)     ' Servers

            ' Written with Encoding.Default rather than UTF-8, replacing any previous file.
            System.IO.File.WriteAllText(txtPath.Text, sbOnline.ToString, System.Text.Encoding.Default)

            lblInfo.Text = "Download completed "
            lblLast.Text = "Last download at " & Format(Now, "HH:mm:ss")
            Logfile("Converted to " & txtPath.Text & " " & SortedList.Count.ToString & " items")

        Catch ex As Exception

            ' Network, file and JSON lookup errors all land here; the raw .json may already be
            ' rewritten, but the text file is not.
            lblInfo.Text = "Error:" & ex.Message.ToString
            lblLast.Text = Format(Now, "HH:mm:ss") & " Error:" & ex.Message.ToString
            Logfile("Error in Download " & ex.Message.ToString)

        End Try
        lblInfo.Refresh()
        lblLast.Refresh()
        NotifyIcon.Text = Microsoft.VisualBasic.Left(lblInfo.Text, 63)
        Application.DoEvents()
        ' Set after success or failure, so a failing feed is retried only after a full interval.
        LastTime = Now()
    End Sub


    ''' <summary>
    ''' The timer is stopped during a manual download and restarted only in auto mode; the download
    ''' itself resets the countdown.
    ''' </summary>
    Private Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        Logfile("Button Download pressed")
        MyTimer.Stop()  ' Disable Timer
        DownloadAndConvert()
        If chkAuto.Checked Then MyTimer.Start()  ' Enable Timer
    End Sub

    ''' <summary>
    ''' Turning auto mode on restarts the countdown from now instead of downloading at once.
    ''' </summary>
    Private Sub chkAuto_CheckedChanged(sender As Object, e As EventArgs) Handles chkAuto.CheckedChanged
        MyTimer.Stop()  ' Disable Timer
        lblInfo.Text = ""
        If chkAuto.Checked Then
            LastTime = Now()
            MyTimer.Start()  ' Enable Timer
            Logfile("Timer started " & MyTimer.Interval.ToString)

        Else
            lblInfo.Text = "Auto Download paused"
            Logfile("Auto Download paused")
        End If
        NotifyIcon.Text = lblInfo.Text

    End Sub

    ''' <summary>
    ''' Restores the form from the tray; MouseDoubleClick below does the same, and running both is
    ''' harmless because the calls only set state.
    ''' </summary>
    Private Sub NotifyIcon_DoubleClick(sender As Object, e As EventArgs) Handles NotifyIcon.DoubleClick

        UpdateTrayState(False)
        Me.WindowState = FormWindowState.Normal

    End Sub

    ''' <summary>
    ''' Minimizing hides the form and shows the tray icon; any other size change reverses that.
    ''' </summary>
    Private Sub Form_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged

        UpdateTrayState(Me.WindowState = FormWindowState.Minimized)

    End Sub


    Private Sub NotifyIcon_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles NotifyIcon.MouseDoubleClick

        UpdateTrayState(False)
        Me.WindowState = FormWindowState.Normal

    End Sub

    ''' <summary>
    ''' The form and the tray icon are always shown in opposite states.
    ''' </summary>
    Private Sub UpdateTrayState(minimiseToTray As Boolean)
        Me.Visible = Not minimiseToTray
        NotifyIcon.Visible = minimiseToTray
    End Sub

    ''' <summary>
    ''' Picks a new folder but keeps the current file name; each Path call is wrapped because
    ''' txtPath may hold an invalid path, and if the name can't be read the new path ends with a
    ''' separator.
    ''' </summary>
    Private Sub btnFolder_Click(sender As Object, e As EventArgs) Handles btnFolder.Click
        MyTimer.Stop()  ' Disable Timer

        Dim sFile As String = ""
        Try
            sFile = Path.GetFileName(txtPath.Text)
        Catch ex As Exception

        End Try
        Try
            FolderBrowserDialog1.SelectedPath = Path.GetDirectoryName(txtPath.Text)
        Catch ex As Exception

        End Try
        Try
            If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                txtPath.Text = FolderBrowserDialog1.SelectedPath & IO.Path.DirectorySeparatorChar & sFile
            End If
        Catch ex As Exception

        End Try

        ' Choosing a folder restarts the countdown.
        LastTime = Now()
        If chkAuto.Checked Then MyTimer.Start()  ' Enable Timer
    End Sub

    ''' <summary>
    ''' Minimizing asks for a 500 ms balloon tip announcing the tray icon.
    ''' </summary>
    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            NotifyIcon.BalloonTipText = "WhazzupDownloader active in the system tray"
            NotifyIcon.ShowBalloonTip(500)
            ' ShowInTaskbar stays: the hidden form has no taskbar button, and under Mono changing it
            ' recreates the window, which then no longer reads as minimized.
        Else
            Me.ShowInTaskbar = True
        End If

    End Sub

    ''' <summary>
    ''' The timer is paused while the dialog is open; DefaultButton2 makes Cancel the default
    ''' answer.
    ''' </summary>
    Private Sub mnuExit_Click(sender As Object, e As EventArgs) Handles mnuExit.Click
        MyTimer.Stop()  ' Disable Timer
        Dim iRes As Integer = MsgBox("Confirm exit WhazzupDownloader ?", MsgBoxStyle.OkCancel + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "Whazzup Downloader")
        If iRes = MsgBoxResult.Ok Then
            Application.Exit()
            Logfile("Exit")
        End If
        If chkAuto.Checked Then MyTimer.Start()  ' Enable Timer
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click

        Try
            ' Values are stored as typed; the 30-second minimum is applied only at the next load.
            ini.Write("Settings", "Interval", txtMin.Text)
            ini.Write("Settings", "Path", txtPath.Text)
            ini.Write("Settings", "Url", txtURL.Text)
            ini.Write("Settings", "Autostart", IIf(chkAuto.Checked, "-1", "0"))
            Logfile("Params Saved")

        Catch ex As Exception
            MsgBox("Error:" & ex.Message.ToString, MsgBoxStyle.Critical, "Whazzup Downloader")

        End Try

    End Sub

    ' ''' LOGS

    Private Sub CheckLogs()

        ' Keeps at most this many log files beyond the newest, default 30.
        Dim maxLogs As Integer

        maxLogs = ini.ReadInteger("Settings", "MaxLogfile", 30)
        CleanUpLog(maxLogs)

    End Sub

    ''' <summary>
    ''' Appends to one file per day named yyyyMMdd.LOG, each line prefixed with the executable's
    ''' name and the time.
    ''' </summary>
    Sub Logfile(Messaggio As String)

        Dim s As String = sLogFolder
        If Not FolderExists(s) Then Directory.CreateDirectory(s)
        s = s & IO.Path.DirectorySeparatorChar & Format(Now, "yyyyMMdd") & ".LOG"
        System.IO.File.AppendAllText(s, System.IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath) & " " & Format(Now, "HH\:mm\:ss") & " " & Messaggio & Environment.NewLine)

    End Sub

    ''' <summary>
    ''' Deletes the oldest logs so that maxLogs remain, writing each removal to today's log.
    ''' Date-named files sort oldest first. Example: 35 files and maxLogs 30 give UBound 34 and
    ''' LastN 4, so indexes 0 to 4 (five files) go; with 30 or fewer files LastN is negative and
    ''' nothing is deleted.
    ''' </summary>
    Sub CleanUpLog(maxLogs As Integer)

        Dim s As String

        Dim LastN As Long

        s = sLogFolder
        If Not FolderExists(s) Then Directory.CreateDirectory(s)
        Dim files() As String = Directory.GetFiles(s, "*.LOG")
        Array.Sort(files)
        s = s & IO.Path.DirectorySeparatorChar & Format(Now, "yyyyMMdd") & ".LOG"

        LastN = UBound(files) - maxLogs
        For i As Long = 0 To LastN
            System.IO.File.AppendAllText(s, Format(Now, "HH\:mm\:ss") & " remove log " & Path.GetFileName(files(i)) & Environment.NewLine)
            File.Delete(files(i))
        Next


    End Sub

    ''' <summary>
    ''' True only when the path names an existing file.
    ''' </summary>
    Function FileExists(FileFullPath As String) As Boolean
        Dim fi As IO.FileInfo = New IO.FileInfo(FileFullPath)
        Return fi.Exists
    End Function

    Function FolderExists(FolderPath As String) As Boolean
        Dim fi As IO.DirectoryInfo = New IO.DirectoryInfo(FolderPath)
        Return fi.Exists
    End Function

    ''' <summary>
    ''' Declared without an As clause, so it returns Object; DBNull and Nothing both become "".
    ''' </summary>
    Public Function DbToString(value As Object)
        If IsDBNull(value) Or value Is Nothing Then
            Return ""
        Else
            Return value.ToString
        End If
    End Function

    Public Function DbToNumber(value As Object)
        If IsDBNull(value) Or value Is Nothing Then
            Return 0
        Else
            If value.ToString = "" Then Return 0
            Return Convert.ToDouble(value)
        End If
    End Function

    ''' <summary>
    ''' DBNull and Nothing give False; other values use Convert.ToBoolean, which accepts
    ''' "True"/"False" text and throws on other strings.
    ''' </summary>
    Public Function DbToBoolean(value As Object)
        If IsDBNull(value) Or value Is Nothing Then
            Return False
        Else
            Return Convert.ToBoolean(value)
        End If
    End Function


End Class
