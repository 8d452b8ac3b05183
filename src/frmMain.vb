' Polls a baseball stats web API for one chosen game, merges roster, season stats and box score
' JSON into the shared _game object, and writes that object to an XML export file. Settings load
' from XML at start; a countdown timer then enables the fetch timer, whose ticks pick requests by
' wall-clock second. Each response is parsed by several Process methods, which hand single players
' to AddOrUpdate helpers: roster and season merges match by playerid and may add players, while
' box score merges match by playerlinkid and only update existing ones, so rosters must load
' first.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports Newtonsoft.Json.Linq
Imports System.Net
Imports System.Xml.XPath
Public Class frmMain
    ''' <summary>
    ''' All four path fields start from the same per-user folder. Load creates that folder, then
    ''' appends the settings file name to this field, so after Load it is a file path rather than a
    ''' folder. ReadGlobProgramSettings and SerializeXmlData both depend on that.
    ''' </summary>
    Dim sSettingPath As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObraVia\PointStreakAPI"
    ''' <summary>
    ''' Becomes the full path of the export XML in Load. ExportGameXML writes over that file each
    ''' time, so it only ever holds the latest state of _game.
    ''' </summary>
    Dim sExportPath As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObraVia\PointStreakAPI"
    ''' <summary>
    ''' Stays a folder path. The roster and box score processors append their own file names to it
    ''' and overwrite those files with the latest raw JSON. It names the folder Load creates, so
    ''' those writes find the folder already in place.
    ''' </summary>
    Dim sSamplePath As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObraVia\PointStreakAPI"
    ''' <summary>
    ''' Handed to clsLog in Load, before the first settings read, so that the first error messages
    ''' already have a file to go to.
    ''' </summary>
    Dim sLogPath As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\ObraVia\PointStreakAPI\Log.txt"
    ''' <summary>
    ''' Replaced as a whole when a settings file loads. The fetch tick checks its API key and IDs,
    ''' and SendHTTPWebRequest sends its apikey on every call, so a key typed into the box takes
    ''' effect only after SaveToSettings copies it here.
    ''' </summary>
    Public mySettings As New clsSettings
    Dim LOG As New clsLog
    ''' <summary>
    ''' The game being tracked. Every request URL reads its IDs from this object, and every merge
    ''' writes into its hometeam and awayteam player lists. btnFindGameID replaces it with a new
    ''' instance, which drops all players and scores held for the old game.
    ''' </summary>
    Public _game As New game()
    ''' <summary>
    ''' The wall-clock second, 0 to 59, of the last tick that did work. The value -1 means nothing
    ''' has been fetched yet, and it makes the next tick do the full first fetch. btnFindGameID sets
    ''' it back to -1 for a new game.
    ''' </summary>
    Dim iLastUpdateSecond As Integer = -1
    ''' <summary>
    ''' Ticks left before tmrAutoStart enables fetching. It counts down from 15, and the title shows
    ''' the number only for the last five steps.
    ''' </summary>
    Dim iAutoStartCountDown = 15
    ''' <summary>
    ''' True while tmrFetch_Tick runs its requests with the timer stopped. A Start/Stop press in
    ''' that time clears it, so the tick does not start the timer again.
    ''' </summary>
    Dim bFetching As Boolean = False

    ''' <summary>
    ''' Runs once at start. Paths are completed first because ReadGlobProgramSettings reads
    ''' sSettingPath as a file path. Only a settings file that loads copies its IDs into _game and
    ''' the text boxes and starts the auto-start countdown. With no file, or one that fails to read,
    ''' the boxes stay empty and fetching waits for a Start/Stop press or a chosen game.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Set Paths
        If Not Directory.Exists(sSettingPath) Then
            ' Checked while sSettingPath still names the folder. The export path, the sample files
            ' and the log all use this same folder, so this one check covers all of them.
            Directory.CreateDirectory(sSettingPath)
        End If
        ' Appended only after the folder exists; from here on, the field is the settings file path
        ' that both reading and saving use.
        sSettingPath += "\PointStreakSettings.xml"
        sExportPath += "\PS_BSE_Export.xml"
        ' Set before ReadGlobProgramSettings, because a missing or broken settings file is
        ' reported through AddLogMessage, which also writes to this log.
        LOG.LogLoc = sLogPath
        ' True only when the file existed and deserialized. A file that deserializes to Nothing
        ' still returns True, and the values below then come from the default mySettings.
        If ReadGlobProgramSettings() Then
            'Reload API and Game Settings
            txtAPIKey.Text = mySettings.apikey
            ' Team names are copied into _game as well, although no text box shows them, so that
            ' the export carries them from the first fetch.
            _game.awayteam.teamlinkid = mySettings.AwayTeamLinkID
            _game.awayteam.teamname = mySettings.AwayTeamName
            txtAwayID.Text = _game.awayteam.teamlinkid
            _game.gameID = mySettings.gameID
            txtGameID.Text = _game.gameID
            _game.hometeam.teamlinkid = mySettings.HomeTeamLinkID
            _game.hometeam.teamname = mySettings.HomeTeamName
            txtHomeID.Text = _game.hometeam.teamlinkid
            _game.leagueID = mySettings.leagueID
            txtLeagueID.Text = _game.leagueID
            _game.seasonID = mySettings.seasonID
            txtSeaonID.Text = _game.seasonID
            ' Auto-start only follows a settings file that loaded. A first run without one never
            ' fetches on its own, and a file with empty IDs starts the countdown but the fetch
            ' tick then stops itself at its settings check.
            tmrAutoStart.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Writes one timestamped line both to the list box and through clsLog. For example, a call at
    ''' 14:05 with IsError True and the text "timeout" gives "14:05 &gt; [ERROR] timeout". The time
    ''' format follows the system's short time setting, so other cultures show the time differently.
    ''' </summary>
    Public Sub AddLogMessage(sMSG As String, IsError As Boolean)
        ' Only the on-screen list is emptied. The call that finds 1001 lines clears it, so the
        ' list restarts with just the new line.
        If lstLog.Items.Count > 1000 Then
            lstLog.Items.Clear()
        End If
        Dim sFinal As String = Format(Now, "Short Time") + " > "
        ' The NOTE tag is padded to the width of ERROR so that messages line up in the list.
        If IsError Then
            sFinal += "[ERROR] " + sMSG
        Else
            sFinal += "[NOTE ] " + sMSG
        End If
        'Write to visible log
        lstLog.Items.Add(sFinal)
        ' Selecting the newest item scrolls the list so that the latest line stays in view.
        lstLog.SelectedIndex = lstLog.Items.Count - 1
        'Write to permanent log
        LOG.AddMSG(sFinal, IsError)
    End Sub

    ''' <summary>
    ''' Copies only the API key from the form. The game and team IDs must already be in mySettings,
    ''' where Load and btnFindGameID put them. The whole object is then written over the settings
    ''' file.
    ''' </summary>
    Private Sub SaveToSettings()
        mySettings.apikey = txtAPIKey.Text
        SerializeXmlData(sSettingPath, mySettings)
    End Sub

    ''' <summary>
    ''' Writes any object that XmlSerializer can handle as indented XML to xmlPath; both the
    ''' settings file and the game export go through here. Returns True only when building the
    ''' serializer, opening the file and writing all succeed. Each failure is logged with its
    ''' exception message and gives False.
    ''' </summary>
    Public Function SerializeXmlData(xmlPath As String, cls As Object) As Boolean
        Dim xs As XmlSerializer = Nothing
        Dim bError As Boolean = False
        Dim bComplete As Boolean = False
        Try
            ' A serializer is built for the runtime type of cls, so the settings object and the
            ' game object each get a serializer that matches them. A type that cannot be
            ' serialized fails here, and the write below is skipped.
            xs = New XmlSerializer(cls.GetType())
        Catch ex As Exception
            bError = True
            AddLogMessage("Error Serializing Data", True)
            If ex.Message IsNot Nothing Then AddLogMessage(ex.Message, True)
        End Try
        ' Both checks together mean the file is opened only when a serializer was built.
        If bError = False AndAlso xs IsNot Nothing Then
            Dim settings As New XmlWriterSettings
            settings.Indent = True
            ' XmlWriter.Create replaces any existing file. It sits inside the Try, so a failure to
            ' open the file, such as one held open by another program, is logged and gives False.
            Try
                Using sw As XmlWriter = XmlWriter.Create(xmlPath, settings)
                    ' Write the Xml into a formatted file.
                    xs.Serialize(sw, cls)
                    ' Flush and Close run before bComplete is set, so True is reported only after
                    ' the writer has handed its output to the file. The Using still disposes the
                    ' writer if Serialize throws.
                    sw.Flush()
                    sw.Close()
                    bComplete = True
                End Using
            Catch ex As Exception
                AddLogMessage("Serializing Failed", True)
                If ex.Message IsNot Nothing Then AddLogMessage(ex.Message, True)
            End Try
        End If
        ' "Save Success" is logged for every good write, exports included, so each box score cycle
        ' that exports adds this line.
        If bComplete Then AddLogMessage("Save Success", False)
        Return bComplete
    End Function

    ''' <summary>
    ''' Loads the settings file into mySettings and returns True on success. A missing file logs
    ''' code 101, and a read or parse failure logs code 102; both return False and leave mySettings
    ''' as it was. sSettingPath must already hold the file name, which Load adds before calling.
    ''' </summary>
    Public Function ReadGlobProgramSettings() As Boolean
        Dim ts As New clsSettings
        Dim strRead As StreamReader = Nothing
        Dim bFailure As Boolean = False
        'Does the file exist?
        If File.Exists(sSettingPath) Then
            'Load settings file
            Try
                Dim xs As New XmlSerializer(ts.GetType())
                strRead = New StreamReader(sSettingPath)
                ' XML that does not match clsSettings raises inside Deserialize and is handled
                ' below as a read failure. That leaves bFailure set and the previous settings in
                ' place.
                ts = CType(xs.Deserialize(strRead), clsSettings)
                If Not ts Is Nothing Then
                    mySettings = ts
                End If
                ' Closing and disposing the reader on success releases the file, so that a later
                ' SaveToSettings can overwrite it.
                strRead.Close()
                strRead.Dispose()
            Catch ex As Exception
                ' Closed here too, so the file is free for the next settings save.
                If strRead IsNot Nothing Then strRead.Close()
                If ex.Message IsNot Nothing Then
                    AddLogMessage("Error Deserializing Settings: " + ex.Message, True)
                Else
                    AddLogMessage("Error Deserializing Settings: ", True)
                End If
                bFailure = True
            End Try
            ' Logged in addition to the exception text, so a failed read shows two error lines.
            If bFailure Then AddLogMessage("modGlobals->ReadGlobProgramSettings Error 102 - Error reading settings file", True)
        Else
            AddLogMessage("modGlobals->ReadGlobProgramSettings Error 101 - Settings File does not exist", True)
            bFailure = True
        End If
        strRead = Nothing
        ts = Nothing
        Return Not (bFailure)
    End Function

    Private Sub X()


    End Sub

    ''' <summary>
    ''' Sends a blocking GET with the stored API key as an apikey header. Returns True only for a
    ''' 200 response, and puts its body into sResponse. Other outcomes return False: a thrown error
    ''' for a 4xx or 5xx status, a network failure, or a non-200 success code. When an exception is
    ''' thrown, sResponse keeps the value the caller passed in. Callers pass String.Empty and also
    ''' check that the body is not empty before parsing.
    ''' </summary>
    Private Function SendHTTPWebRequest(ByVal sURL As String, ByRef sResponse As String) As Boolean
        Dim objStream As Stream
        Dim objReply As StreamReader
        Dim objWReq As HttpWebRequest
        Dim objWResp As HttpWebResponse = Nothing
        Dim strResponse As String
        Dim bComplete As Boolean = False
        ' Logged before the call, so a request that hangs leaves this as the last visible line.
        AddLogMessage("Sending HTTP request..", False)
        ' Lets the log line paint before the request blocks the UI thread. It can also run queued
        ' clicks and timer ticks at this point.
        Application.DoEvents()

        '###############  ADDED FOR TLS 1.2  #############
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

        'Set request
        ' POINTSTREAK_API_URL, when set, takes the place of the API's address.
        If Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("POINTSTREAK_API_URL")) Then sURL = sURL.Replace("https://api.pointstreak.com", Environment.GetEnvironmentVariable("POINTSTREAK_API_URL").TrimEnd("/"c))
        ' Any trailing slash on the variable is trimmed first, so the replaced base joins the path
        ' with a single slash. Only the leading base text is swapped, and the path and ID segments
        ' built by the caller stay as they are.
        objWReq = CType(WebRequest.Create(sURL), HttpWebRequest)
        objWReq.Method = "GET"
        ' The key comes from mySettings, not from the text box.
        objWReq.Headers.Add("apikey", mySettings.apikey)
        Try
            objWResp = CType(objWReq.GetResponse(), HttpWebResponse)
            strResponse = ""
            ' A success code other than 200 still returns False with an empty body, so callers
            ' treat it like a failure.
            If objWResp.StatusCode = HttpStatusCode.OK Then
                bComplete = True
                objStream = objWResp.GetResponseStream()
                objReply = New StreamReader(objStream)
                strResponse = objReply.ReadToEnd()
                objReply.Close()
                objReply.Dispose()
                objStream.Close()
            Else
                strResponse = ""
            End If
            ' sResponse is written only on this path. The reader, the stream and the response are
            ' closed before returning so that the connection is released.
            sResponse = strResponse
            objStream = Nothing
            objWResp.Close()
            objWResp = Nothing
            objWReq = Nothing
            Return bComplete
        Catch ex As Exception
            ' An error status comes with its response in the WebException. Closing it, or a
            ' response whose body failed to read, frees the connection for later requests.
            If TypeOf ex Is WebException AndAlso CType(ex, WebException).Response IsNot Nothing Then CType(ex, WebException).Response.Close()
            ' Covers a response that arrived but whose body failed to read, as well as the
            ' WebException case above.
            If objWResp IsNot Nothing Then objWResp.Close()
            AddLogMessage("Error sending web request..", True)
            If ex.Message IsNot Nothing Then AddLogMessage(ex.Message, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Decides on each tick what to fetch, based on the current wall-clock second. The first tick
    ''' after a reset fetches everything. Later ticks fetch rosters and season stats at second 0,
    ''' and box scores at seconds 10, 20, 30, 40 and 50; each box score with a body is exported. A
    ''' tick in the same second as the last working one does nothing. A second the timer skips is
    ''' not made up. Every request runs on the UI thread with DoEvents calls inside.
    ''' </summary>
    Private Sub tmrFetch_Tick(sender As Object, e As EventArgs) Handles tmrFetch.Tick
        ' The timer is stopped for the whole run because the requests call DoEvents. If it kept
        ' running, a new tick could start while an earlier one is still inside a request.
        tmrFetch.Stop()
        'Only make requests if we have API Key, Game and League ID
        If Not String.IsNullOrEmpty(mySettings.apikey) And Not String.IsNullOrEmpty(mySettings.gameID) And Not String.IsNullOrEmpty(mySettings.leagueID) And Not String.IsNullOrEmpty(mySettings.seasonID) Then
            ' Only the API key, game, league and season IDs are checked. The team link IDs are
            ' not, and an empty one just leaves an empty segment in the roster and stats URLs.
            bFetching = True
            ' The seconds part of the time of day, 0 to 59. For example, 14:05:30 gives 30, which
            ' leads to a box score request if rosters are loaded.
            Dim iCurrentSecond As Integer = Now.TimeOfDay.Seconds
            'First request, so fire it off
            If iLastUpdateSecond = -1 Then
                ' The first run sends all five requests in a row, without the roster check that
                ' the later box score branch has. Rosters and stats are requested first, so the
                ' box score merges find players to update.
                RequestHomeTeamRoster()
                RequestHomeTeamRosterAndStats()
                RequestAwayTeamRoster()
                RequestAwayTeamRosterAndStats()
                Dim bExportNeeded As Boolean = False
                ' bExportNeeded starts False and becomes True only when the box score body
                ' arrived, so a failed box score request causes no export.
                RequestBoxScore(bExportNeeded)
                If bExportNeeded Then
                    ExportGameXML()
                End If
                ' Recording the second stops a second tick within the same second from repeating
                ' the full fetch.
                iLastUpdateSecond = iCurrentSecond
            Else
                ' Ticks that fall in the same second as the last working one skip everything,
                ' including the update of iLastUpdateSecond.
                If iCurrentSecond <> iLastUpdateSecond Then
                    'Request these once a minute
                    If iCurrentSecond Mod 60 = 0 Then
                        ' Each side's roster is fetched before its season stats, so the stats
                        ' merge into players the roster call has just added or updated. A stats
                        ' entry for a player not on the roster is still added, as a new player.
                        RequestHomeTeamRoster()
                        RequestHomeTeamRosterAndStats()
                        RequestAwayTeamRoster()
                        RequestAwayTeamRosterAndStats()
                        'Request box scores every 10 seconds, if we have rosters
                    ElseIf iCurrentSecond Mod 10 = 0 AndAlso _
                    Not (_game Is Nothing) _
                    AndAlso (Not (_game.hometeam Is Nothing) And Not (_game.awayteam Is Nothing)) _
                    AndAlso (Not (_game.hometeam.players Is Nothing) And Not (_game.awayteam.players Is Nothing)) _
                    AndAlso (_game.hometeam.players.Count > 0 And _game.awayteam.players.Count > 0) Then
                        ' Reached only at seconds 10, 20, 30, 40 or 50, because second 0 takes the
                        ' branch above. Both teams need at least one player, since box score
                        ' merges only update players already on a list. Before rosters arrive,
                        ' these ticks only record the second.
                        Dim bExportNeeded As Boolean = False
                        RequestBoxScore(bExportNeeded)
                        If bExportNeeded Then
                            ExportGameXML()
                        End If
                    End If
                    'Set the last time we ran
                    iLastUpdateSecond = iCurrentSecond
                End If
            End If
            ' Restarted only inside the settings check, and not after a Stop pressed during the
            ' run. When any of the four settings is empty the timer stays stopped, and fetching
            ' ends until Start/Stop, New Game or the auto-start enables it again.
            If bFetching Then tmrFetch.Start()
            ' Cleared whenever it was set, so that the next Start/Stop press toggles the timer in
            ' the normal way.
            bFetching = False
        End If
    End Sub

    ''' <summary>
    ''' Sends the home roster request at once, outside the timer's schedule, and merges the result
    ''' into _game in the same way.
    ''' </summary>
    Private Sub TEST_HomeRoster_Click(sender As Object, e As EventArgs) Handles TEST_HomeRoster.Click
        RequestHomeTeamRoster()
    End Sub
    ''' <summary>
    ''' Builds the roster URL from the home team link ID and the season ID, fetches it, and merges
    ''' the players into _game.hometeam. A failed request logs an error. An empty body is skipped
    ''' without any message.
    ''' </summary>
    Private Sub RequestHomeTeamRoster()
        AddLogMessage("Request Home Roster...", False)
        'would need to pull from static
        Dim sJSON As String = String.Empty
        Dim sURL As String = "https://api.pointstreak.com/baseball/team/roster/[TEAMLINKID]/[SEASONID]/json"
        ' The IDs are inserted as raw text into the path. An empty team link ID gives an empty
        ' path segment, and the server's answer to that decides what comes back.
        sURL = sURL.Replace("[TEAMLINKID]", _game.hometeam.teamlinkid)
        sURL = sURL.Replace("[SEASONID]", _game.seasonID)
        If SendHTTPWebRequest(sURL, sJSON) Then
            If Not String.IsNullOrEmpty(sJSON) Then
                AddLogMessage("Success", False)
                ProcessHomeTeamRoster(sJSON)
                If Not _game Is Nothing AndAlso Not _game.hometeam Is Nothing AndAlso Not _game.hometeam.players Is Nothing Then
                    ' The logged count is the list length after the merge. It includes players
                    ' added earlier by stats calls and players left over from earlier rosters,
                    ' since nothing is ever removed.
                    AddLogMessage("Home Roster Length " & _game.hometeam.players.Count.ToString, False)
                End If
            End If
        Else
            AddLogMessage("Error Getting Roster", True)
        End If
    End Sub
    ''' <summary>
    ''' Parses the roster JSON and merges each entry of $.league.player into the home list by
    ''' playerid. The raw text is first saved to HomeRoster.json, replacing the previous copy. Any
    ''' of these is logged and ends the method: a parse error, a player array that cannot be read,
    ''' or an entry missing any field read below. Players before the failing entry stay merged, and
    ''' those after it are skipped.
    ''' </summary>
    Private Sub ProcessHomeTeamRoster(sJSON As String)
        Dim jJOBJ As JObject = Nothing
        AddLogMessage("Process Home Roster...", False)
        File.WriteAllText(sSamplePath & "\HomeRoster.json", sJSON)
        Dim bError As Boolean
        Dim sError As String = ""
        Try
            ' An invalid or truncated body fails here, and nothing is merged.
            jJOBJ = JObject.Parse(sJSON)
        Catch ex As Exception
            If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then
                sError = ex.Message
            End If
            bError = True
        End Try
        If bError Then
            AddLogMessage(sError, True)
            Exit Sub
        End If
        Dim jPlayers As JArray = Nothing
        Try
            ' The selected token is converted to a JArray. A value of another kind fails the
            ' conversion and is logged like a parse error. A missing path gives Nothing, and the
            ' loop below is skipped without any message.
            jPlayers = jJOBJ.SelectToken("$.league.player")
        Catch ex As Exception
            If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
            bError = True
        End Try
        If bError Then
            AddLogMessage(sError, True)
            Exit Sub
        End If
        If jPlayers IsNot Nothing AndAlso jPlayers.Count > 0 Then
            For i As Integer = 0 To jPlayers.Count - 1
                Try
                    ' Each entry is parsed again on its own, so the field lookups below are
                    ' relative to that player.
                    Dim token As JObject = JObject.Parse(jPlayers(i).ToString)
                    ' Trimming outer braces turns a field given as an empty object, whose text is
                    ' {}, into an empty string. Plain strings and numbers pass through unchanged.
                    Dim charsToTrim() As Char = {"{", "}"}
                    Dim pPlayer As New player
                    pPlayer.playerlinkid = token.SelectToken("playerlinkid")
                    ' Entries without a playerlinkid are skipped silently, without an error.
                    If Not pPlayer.playerlinkid Is Nothing Then 'Process real players
                        pPlayer.playerid = token.SelectToken("playerid")
                        ' A missing field makes SelectToken return Nothing, so ToString raises.
                        ' The Catch turns that into an error that stops the rest of the roster.
                        pPlayer.position = token.SelectToken("position").ToString.Trim(charsToTrim)
                        pPlayer.jersey = token.SelectToken("jersey").ToString.Trim(charsToTrim)
                        pPlayer.fname = token.SelectToken("fname").ToString.Trim(charsToTrim)
                        pPlayer.lname = token.SelectToken("lname").ToString.Trim(charsToTrim)
                        pPlayer.bats = token.SelectToken("bats").ToString.Trim(charsToTrim)
                        pPlayer.throws = token.SelectToken("throws").ToString.Trim(charsToTrim)
                        pPlayer.hometown = token.SelectToken("hometown").ToString.Trim(charsToTrim)
                        pPlayer.playername = pPlayer.fname & " " & pPlayer.lname
                        ' For playerid 12 with fname First and lname Last, playername is "First
                        ' Last" and rostername is "[12]First Last".
                        pPlayer.rostername = "[" & pPlayer.playerid & "]" & pPlayer.playername
                        'Add data from this file
                        HomeRoster_AddOrUpdate(pPlayer)
                    End If
                Catch ex As Exception
                    bError = True
                    If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
                End Try
                If bError Then
                    AddLogMessage(sError, True)
                    Exit Sub
                End If
                ' DoEvents between entries keeps the form responsive during long rosters. It also
                ' means button presses can run in the middle of the merge.
                Application.DoEvents()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Merges one roster entry into the home list, matched by playerid. A match gets its names,
    ''' position, jersey, bats, throws and hometown replaced; its playerlinkid, its playerid and
    ''' every stats object stay as they were. With no match, pPlayer itself is appended. players
    ''' must already be a list: if it is Nothing, Any raises, bMatch becomes False, and the Add then
    ''' raises to the caller's Catch.
    ''' </summary>
    Private Sub HomeRoster_AddOrUpdate(pPlayer As player)
        If Not _game Is Nothing AndAlso Not _game.hometeam Is Nothing Then
            Dim bMatch As Boolean
            Try
                bMatch = (_game.hometeam.players.Any(Function(p) p.playerid = pPlayer.playerid))
            Catch
                bMatch = False
            End Try
            If bMatch Then
                Dim FindPlayer As Predicate(Of player) = Function(p) p.playerid = pPlayer.playerid
                ' FindIndex returns the first match, so if the list holds two players with the
                ' same playerid, only the earlier one is updated.
                Dim idx As Integer = _game.hometeam.players.FindIndex(FindPlayer)
                If idx >= 0 Then
                    _game.hometeam.players(idx).bats = pPlayer.bats
                    _game.hometeam.players(idx).fname = pPlayer.fname
                    _game.hometeam.players(idx).hometown = pPlayer.hometown
                    _game.hometeam.players(idx).jersey = pPlayer.jersey
                    _game.hometeam.players(idx).lname = pPlayer.lname
                    _game.hometeam.players(idx).playername = pPlayer.playername
                    _game.hometeam.players(idx).position = pPlayer.position
                    _game.hometeam.players(idx).rostername = pPlayer.rostername
                    _game.hometeam.players(idx).throws = pPlayer.throws
                End If
            Else
                ' The new player keeps the playerlinkid from the roster entry, which the box score
                ' merges later match on.
                _game.hometeam.players.Add(pPlayer)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends the away roster request at once, outside the timer's schedule.
    ''' </summary>
    Private Sub TEST_VRoster_Click(sender As Object, e As EventArgs) Handles TEST_VRoster.Click
        RequestAwayTeamRoster()
    End Sub
    ''' <summary>
    ''' Same flow as the home roster request, but it uses the away team link ID and merges into
    ''' _game.awayteam. Its failure message is the same as the home one, so the log lines around it
    ''' show which team failed.
    ''' </summary>
    Private Sub RequestAwayTeamRoster()
        AddLogMessage("Request Away Roster...", False)
        'would need to pull from static
        Dim sJSON As String = String.Empty
        Dim sURL As String = "https://api.pointstreak.com/baseball/team/roster/[TEAMLINKID]/[SEASONID]/json"
        ' An empty away link ID leaves an empty path segment, as on the home side.
        sURL = sURL.Replace("[TEAMLINKID]", _game.awayteam.teamlinkid)
        sURL = sURL.Replace("[SEASONID]", _game.seasonID)
        If SendHTTPWebRequest(sURL, sJSON) Then
            If Not String.IsNullOrEmpty(sJSON) Then
                AddLogMessage("Success", False)
                ProcessAwayTeamRoster(sJSON)
                If Not _game Is Nothing AndAlso Not _game.awayteam Is Nothing AndAlso Not _game.awayteam.players Is Nothing Then
                    AddLogMessage("Away Roster Length " & _game.awayteam.players.Count.ToString, False)
                End If
            End If
        Else
            AddLogMessage("Error Getting Roster", True)
        End If
    End Sub
    ''' <summary>
    ''' Mirrors ProcessHomeTeamRoster for the away list, saving the raw text to AwayRoster.json. An
    ''' entry missing a field stops the remaining away players in the same way.
    ''' </summary>
    Private Sub ProcessAwayTeamRoster(sJSON As String)
        Dim jJOBJ As JObject = Nothing
        AddLogMessage("Process Away Roster...", False)
        File.WriteAllText(sSamplePath & "\AwayRoster.json", sJSON)
        Dim bError As Boolean
        Dim sError As String = ""
        Try
            jJOBJ = JObject.Parse(sJSON)
        Catch ex As Exception
            If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then
                sError = ex.Message
            End If
            bError = True
        End Try
        If bError Then
            AddLogMessage(sError, True)
            Exit Sub
        End If
        Dim jPlayers As JArray = Nothing
        Try
            ' A non-array value fails the JArray conversion and is logged. A missing path skips
            ' the loop without any message.
            jPlayers = jJOBJ.SelectToken("$.league.player")
        Catch ex As Exception
            If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
            bError = True
        End Try
        If bError Then
            AddLogMessage(sError, True)
            Exit Sub
        End If
        If jPlayers IsNot Nothing AndAlso jPlayers.Count > 0 Then
            For i As Integer = 0 To jPlayers.Count - 1
                Try
                    Dim token As JObject = JObject.Parse(jPlayers(i).ToString)
                    Dim charsToTrim() As Char = {"{", "}"}
                    Dim pPlayer As New player
                    pPlayer.playerlinkid = token.SelectToken("playerlinkid")
                    ' Entries without a playerlinkid are skipped. Every other field read below
                    ' must be present, or the remaining entries are not merged.
                    If Not pPlayer.playerlinkid Is Nothing Then 'Process real players
                        pPlayer.playerid = token.SelectToken("playerid")
                        pPlayer.position = token.SelectToken("position").ToString.Trim(charsToTrim)
                        pPlayer.jersey = token.SelectToken("jersey").ToString.Trim(charsToTrim)
                        pPlayer.fname = token.SelectToken("fname").ToString.Trim(charsToTrim)
                        pPlayer.lname = token.SelectToken("lname").ToString.Trim(charsToTrim)
                        pPlayer.bats = token.SelectToken("bats").ToString.Trim(charsToTrim)
                        pPlayer.throws = token.SelectToken("throws").ToString.Trim(charsToTrim)
                        pPlayer.hometown = token.SelectToken("hometown").ToString.Trim(charsToTrim)
                        pPlayer.playername = pPlayer.fname & " " & pPlayer.lname
                        ' Same format as the home side: playerid 12 with names First and Last
                        ' gives "[12]First Last".
                        pPlayer.rostername = "[" & pPlayer.playerid & "]" & pPlayer.playername
                        'Add data from this file
                        AwayRoster_AddOrUpdate(pPlayer)
                    End If
                Catch ex As Exception
                    If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
                    bError = True
                End Try
                If bError Then
                    AddLogMessage(sError, True)
                    Exit Sub
                End If
                Application.DoEvents()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Mirrors HomeRoster_AddOrUpdate for the away list. It matches by playerid, updates
    ''' descriptive fields only, and appends players it has not seen.
    ''' </summary>
    Private Sub AwayRoster_AddOrUpdate(pPlayer As player)
        If Not _game Is Nothing AndAlso Not _game.awayteam Is Nothing Then
            Dim bMatch As Boolean
            Try
                bMatch = (_game.awayteam.players.Any(Function(p) p.playerid = pPlayer.playerid))
            Catch
                bMatch = False
            End Try
            If bMatch Then
                Dim FindPlayer As Predicate(Of player) = Function(p) p.playerid = pPlayer.playerid
                ' The first matching away player is the one updated. Its playerlinkid and stats
                ' keep their old values.
                Dim idx As Integer = _game.awayteam.players.FindIndex(FindPlayer)
                If idx >= 0 Then
                    _game.awayteam.players(idx).bats = pPlayer.bats
                    _game.awayteam.players(idx).fname = pPlayer.fname
                    _game.awayteam.players(idx).hometown = pPlayer.hometown
                    _game.awayteam.players(idx).jersey = pPlayer.jersey
                    _game.awayteam.players(idx).lname = pPlayer.lname
                    _game.awayteam.players(idx).playername = pPlayer.playername
                    _game.awayteam.players(idx).position = pPlayer.position
                    _game.awayteam.players(idx).rostername = pPlayer.rostername
                    _game.awayteam.players(idx).throws = pPlayer.throws
                End If
            Else
                _game.awayteam.players.Add(pPlayer)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the home season stats request once, outside the timer's schedule.
    ''' </summary>
    Private Sub TEST_HRosterStats_Click(sender As Object, e As EventArgs) Handles TEST_HRosterStats.Click
        RequestHomeTeamRosterAndStats()
    End Sub
    ''' <summary>
    ''' Fetches the team stats JSON once and passes the same text first to the pitching processor
    ''' and then to the batting processor. Each parses the text on its own, so a failure in one does
    ''' not stop the other. Both merge by playerid into _game.hometeam.
    ''' </summary>
    Private Sub RequestHomeTeamRosterAndStats()
        AddLogMessage("Request Home Season Stats...", False)
        'would need to pull from static
        Dim sJSON As String = String.Empty
        Dim sURL As String = "https://api.pointstreak.com/baseball/team/stats/[TEAMLINKID]/[SEASONID]/json"
        sURL = sURL.Replace("[TEAMLINKID]", _game.hometeam.teamlinkid)
        sURL = sURL.Replace("[SEASONID]", _game.seasonID)
        If SendHTTPWebRequest(sURL, sJSON) Then
            If Not String.IsNullOrEmpty(sJSON) Then
                AddLogMessage("Success", False)
                ' Pitching runs first. The DoEvents between the two lets queued UI work run before
                ' batting is parsed.
                ProcessHomeTeamRosterAndStats_Pitching(sJSON)
                Application.DoEvents()
                ProcessHomeTeamRosterAndStats_Batting(sJSON)
                If Not _game Is Nothing AndAlso Not _game.hometeam Is Nothing AndAlso Not _game.hometeam.players Is Nothing Then
                    AddLogMessage("Home Roster Length " & _game.hometeam.players.Count.ToString, False)
                End If
            End If
        Else
            AddLogMessage("Error Getting Roster", True)
        End If
    End Sub

    ''' <summary>
    ''' Reads $.stats.pitching.player and gives each home player a fresh seasonpitching object
    ''' filled from its entry. All twenty fields must be present; one missing field raises and stops
    ''' the pitchers after it. Entries without a playerlinkid are skipped.
    ''' </summary>
    Private Sub ProcessHomeTeamRosterAndStats_Pitching(sJSON As String)
        Dim jJOBJ As JObject = Nothing
        AddLogMessage("Process Home Roster (Pitchers)", False)
        Dim bError As Boolean
        Dim sError As String = ""
        Dim jPlayers As JArray
        Try
            jJOBJ = JObject.Parse(sJSON)
        Catch ex As Exception
            If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then
                sError = ex.Message
            End If
            bError = True
        End Try
        If bError Then
            AddLogMessage(sError, True)
            Exit Sub
        End If
        'Filter by Pitching Players
        jPlayers = Nothing
        Try
            ' A missing pitching section gives Nothing and skips the loop. A value that is not an
            ' array fails the JArray conversion and is logged.
            jPlayers = jJOBJ.SelectToken("$.stats.pitching.player")

        Catch ex As Exception
            If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
            bError = True
        End Try
        If bError Then
            AddLogMessage(sError, True)
            Exit Sub
        End If
        Dim charsToTrim() As Char = {"{", "}"}
        If jPlayers IsNot Nothing AndAlso jPlayers.Count > 0 Then
            For i As Integer = 0 To jPlayers.Count - 1
                Try
                    Dim token As JObject = JObject.Parse(jPlayers(i).ToString)
                    Dim pPlayer As New player
                    pPlayer.playerlinkid = token.SelectToken("playerlinkid")
                    If Not pPlayer.playerlinkid Is Nothing Then 'Process real players
                        pPlayer.playerid = token.SelectToken("playerid")
                        ' Values are kept as trimmed text, so a figure such as an ERA is stored
                        ' exactly as the response spelled it.
                        pPlayer.seasonpitching.wins = token.SelectToken("wins").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.losses = token.SelectToken("losses").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.ip = token.SelectToken("ip").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.runs = token.SelectToken("runs").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.er = token.SelectToken("er").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.hits = token.SelectToken("hits").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.bb = token.SelectToken("bb").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.so = token.SelectToken("so").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.bf = token.SelectToken("bf").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.games = token.SelectToken("games").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.gs = token.SelectToken("gs").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.cg = token.SelectToken("cg").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.cgl = token.SelectToken("cgl").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.sho = token.SelectToken("sho").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.sv = token.SelectToken("sv").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.bsv = token.SelectToken("bsv").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.oobp = token.SelectToken("oobp").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.oslg = token.SelectToken("oslg").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.oavg = token.SelectToken("oavg").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.era = token.SelectToken("era").ToString.Trim(charsToTrim)

                        'Add data from this file
                        HomeRoster_AddOrUpdate_Pitching(pPlayer)
                    End If
                Catch ex As Exception
                    bError = True
                    If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
                End Try
                If bError Then
                    AddLogMessage(sError, True)
                    Exit Sub
                End If
                Application.DoEvents()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Merges one pitching entry by playerid. A match has its whole seasonpitching replaced, so no
    ''' field from an earlier response survives. With no match, the player is appended carrying only
    ''' IDs and pitching stats; the next roster merge fills in the names, because it matches on the
    ''' same playerid.
    ''' </summary>
    Private Sub HomeRoster_AddOrUpdate_Pitching(pPlayer As player)
        If Not _game Is Nothing AndAlso Not _game.hometeam Is Nothing Then
            Dim bMatch As Boolean
            Try
                bMatch = (_game.hometeam.players.Any(Function(p) p.playerid = pPlayer.playerid))
            Catch
                bMatch = False
            End Try
            If bMatch Then
                Dim FindPlayer As Predicate(Of player) = Function(p) p.playerid = pPlayer.playerid
                Dim idx As Integer = _game.hometeam.players.FindIndex(FindPlayer)
                If idx >= 0 Then
                    ' pPlayer is not used after this call, so its pitching object now belongs to
                    ' the listed player alone.
                    _game.hometeam.players(idx).seasonpitching = pPlayer.seasonpitching
                End If
            Else
                _game.hometeam.players.Add(pPlayer)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads $.stats.batting.player from the same stats text and gives each home player a fresh
    ''' seasonbatting object. All sixteen fields must be present; the first entry missing one stops
    ''' the batters after it.
    ''' </summary>
    Private Sub ProcessHomeTeamRosterAndStats_Batting(sJSON As String)
        Dim jJOBJ As JObject = Nothing
        AddLogMessage("Process Home Roster (Batters)", False)
        Dim bError As Boolean
        Dim sError As String = ""
        Dim jPlayers As JArray
        Try
            jJOBJ = JObject.Parse(sJSON)
        Catch ex As Exception
            If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then
                sError = ex.Message
            End If
            bError = True
        End Try
        If bError Then
            AddLogMessage(sError, True)
            Exit Sub
        End If
        'Filter by Batting Players
        jPlayers = Nothing
        Try
            ' Batters and pitchers are separate arrays, so one player can appear in both and
            ' receive both objects.
            jPlayers = jJOBJ.SelectToken("$.stats.batting.player")
        Catch ex As Exception
            If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
            bError = True
        End Try
        If bError Then
            AddLogMessage(sError, True)
            Exit Sub
        End If
        Dim charsToTrim() As Char = {"{", "}"}
        If jPlayers IsNot Nothing AndAlso jPlayers.Count > 0 Then
            For i As Integer = 0 To jPlayers.Count - 1
                Try
                    Dim token As JObject = JObject.Parse(jPlayers(i).ToString)
                    Dim pPlayer As New player
                    pPlayer.playerlinkid = token.SelectToken("playerlinkid")
                    If Not pPlayer.playerlinkid Is Nothing Then 'Process real players
                        pPlayer.playerid = token.SelectToken("playerid")
                        ' Like the other stats, each value is stored as trimmed text and is not
                        ' converted to a number.
                        pPlayer.seasonbatting.ab = token.SelectToken("ab").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.runs = token.SelectToken("runs").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.hits = token.SelectToken("hits").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.bib = token.SelectToken("bib").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.trib = token.SelectToken("trib").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.hr = token.SelectToken("hr").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.rbi = token.SelectToken("rbi").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.bb = token.SelectToken("bb").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.hp = token.SelectToken("hp").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.so = token.SelectToken("so").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.sf = token.SelectToken("sf").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.sb = token.SelectToken("sb").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.dp = token.SelectToken("dp").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.obp = token.SelectToken("obp").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.slg = token.SelectToken("slg").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.avg = token.SelectToken("avg").ToString.Trim(charsToTrim)
                        'Add data from this file
                        HomeRoster_AddOrUpdate_Batting(pPlayer)
                    End If
                Catch ex As Exception
                    bError = True
                    If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
                End Try
                If bError Then
                    AddLogMessage(sError, True)
                    Exit Sub
                End If
                Application.DoEvents()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Merges one batting entry by playerid. It replaces seasonbatting on a match, or appends the
    ''' player with only IDs and batting stats.
    ''' </summary>
    Private Sub HomeRoster_AddOrUpdate_Batting(pPlayer As player)
        If Not _game Is Nothing AndAlso Not _game.hometeam Is Nothing Then
            Dim bMatch As Boolean
            Try
                bMatch = (_game.hometeam.players.Any(Function(p) p.playerid = pPlayer.playerid))
            Catch
                bMatch = False
            End Try
            If bMatch Then
                Dim FindPlayer As Predicate(Of player) = Function(p) p.playerid = pPlayer.playerid
                Dim idx As Integer = _game.hometeam.players.FindIndex(FindPlayer)
                If idx >= 0 Then
                    ' The whole object is swapped, so batting fields missing from this response do
                    ' not keep their earlier values.
                    _game.hometeam.players(idx).seasonbatting = pPlayer.seasonbatting
                End If
            Else
                _game.hometeam.players.Add(pPlayer)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the away season stats request once, outside the timer's schedule.
    ''' </summary>
    Private Sub TEST_VRosterStats_Click(sender As Object, e As EventArgs) Handles TEST_VRosterStats.Click
        RequestAwayTeamRosterAndStats()
    End Sub
    ''' <summary>
    ''' Away counterpart of RequestHomeTeamRosterAndStats. One fetch feeds both the pitching and the
    ''' batting processors, which merge into _game.awayteam by playerid.
    ''' </summary>
    Private Sub RequestAwayTeamRosterAndStats()
        AddLogMessage("Request Away Stats...", False)
        'would need to pull from static
        Dim sJSON As String = String.Empty
        Dim sURL As String = "https://api.pointstreak.com/baseball/team/stats/[TEAMLINKID]/[SEASONID]/json"
        sURL = sURL.Replace("[TEAMLINKID]", _game.awayteam.teamlinkid)
        sURL = sURL.Replace("[SEASONID]", _game.seasonID)
        If SendHTTPWebRequest(sURL, sJSON) Then
            If Not String.IsNullOrEmpty(sJSON) Then
                AddLogMessage("Success", False)
                ' Pitching first, then batting. Each parses the text again, so one failing does
                ' not prevent the other.
                ProcessAwayTeamRosterAndStats_Pitching(sJSON)
                Application.DoEvents()
                ProcessAwayTeamRosterAndStats_Batting(sJSON)
                If Not _game Is Nothing AndAlso Not _game.awayteam Is Nothing AndAlso Not _game.awayteam.players Is Nothing Then
                    AddLogMessage("Away Roster Length " & _game.awayteam.players.Count.ToString, False)
                End If
            End If
        Else
            AddLogMessage("Error Getting Roster", True)
        End If
    End Sub
    ''' <summary>
    ''' Mirrors the home pitching processor for the away list. It requires the same twenty fields
    ''' per entry, and stops at the first entry missing one.
    ''' </summary>
    Private Sub ProcessAwayTeamRosterAndStats_Pitching(sJSON As String)
        Dim jJOBJ As JObject = Nothing
        AddLogMessage("Process Away Roster (Pitchers)", False)
        Dim bError As Boolean
        Dim sError As String = ""
        Dim jPlayers As JArray
        Try
            jJOBJ = JObject.Parse(sJSON)
        Catch ex As Exception
            If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then
                sError = ex.Message
            End If
            bError = True
        End Try
        If bError Then
            AddLogMessage(sError, True)
            Exit Sub
        End If
        'Filter by Pitching Players
        jPlayers = Nothing
        Try
            ' Same path as the home side; which team this is depends only on the team link ID in
            ' the URL.
            jPlayers = jJOBJ.SelectToken("$.stats.pitching.player")
        Catch ex As Exception
            If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
            bError = True
        End Try
        If bError Then
            AddLogMessage(sError, True)
            Exit Sub
        End If
        Dim charsToTrim() As Char = {"{", "}"}
        If jPlayers IsNot Nothing AndAlso jPlayers.Count > 0 Then
            For i As Integer = 0 To jPlayers.Count - 1
                Try
                    Dim token As JObject = JObject.Parse(jPlayers(i).ToString)
                    Dim pPlayer As New player
                    pPlayer.playerlinkid = token.SelectToken("playerlinkid")
                    If Not pPlayer.playerlinkid Is Nothing Then 'Process real players
                        pPlayer.playerid = token.SelectToken("playerid")

                        pPlayer.seasonpitching.wins = token.SelectToken("wins").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.losses = token.SelectToken("losses").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.ip = token.SelectToken("ip").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.runs = token.SelectToken("runs").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.er = token.SelectToken("er").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.hits = token.SelectToken("hits").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.bb = token.SelectToken("bb").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.so = token.SelectToken("so").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.bf = token.SelectToken("bf").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.games = token.SelectToken("games").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.gs = token.SelectToken("gs").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.cg = token.SelectToken("cg").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.cgl = token.SelectToken("cgl").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.sho = token.SelectToken("sho").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.sv = token.SelectToken("sv").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.bsv = token.SelectToken("bsv").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.oobp = token.SelectToken("oobp").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.oslg = token.SelectToken("oslg").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.oavg = token.SelectToken("oavg").ToString.Trim(charsToTrim)
                        pPlayer.seasonpitching.era = token.SelectToken("era").ToString.Trim(charsToTrim)

                        'Add data from this file
                        AwayRoster_AddOrUpdate_Pitching(pPlayer)
                    End If
                Catch ex As Exception
                    bError = True
                    If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
                End Try
                If bError Then
                    AddLogMessage(sError, True)
                    Exit Sub
                End If
                Application.DoEvents()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Merges away pitching by playerid. It replaces seasonpitching on a match, or appends a player
    ''' with only IDs and pitching stats.
    ''' </summary>
    Private Sub AwayRoster_AddOrUpdate_Pitching(pPlayer As player)
        If Not _game Is Nothing AndAlso Not _game.awayteam Is Nothing Then
            Dim bMatch As Boolean
            Try
                bMatch = (_game.awayteam.players.Any(Function(p) p.playerid = pPlayer.playerid))
            Catch
                bMatch = False
            End Try
            If bMatch Then
                Dim FindPlayer As Predicate(Of player) = Function(p) p.playerid = pPlayer.playerid
                Dim idx As Integer = _game.awayteam.players.FindIndex(FindPlayer)
                If idx >= 0 Then
                    ' The whole object is swapped, as on the home side.
                    _game.awayteam.players(idx).seasonpitching = pPlayer.seasonpitching
                End If
            Else
                _game.awayteam.players.Add(pPlayer)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the home batting processor for the away list, with the same sixteen required fields
    ''' per entry.
    ''' </summary>
    Private Sub ProcessAwayTeamRosterAndStats_Batting(sJSON As String)
        Dim jJOBJ As JObject = Nothing
        AddLogMessage("Process Away Roster (Batters)", False)
        Dim bError As Boolean
        Dim sError As String = ""
        Dim jPlayers As JArray
        Try
            jJOBJ = JObject.Parse(sJSON)
        Catch ex As Exception
            If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then
                sError = ex.Message
            End If
            bError = True
        End Try
        If bError Then
            AddLogMessage(sError, True)
            Exit Sub
        End If
        'Filter by Batting Players
        jPlayers = Nothing
        Try
            ' A missing batting section skips the loop without any message.
            jPlayers = jJOBJ.SelectToken("$.stats.batting.player")
        Catch ex As Exception
            If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
            bError = True
        End Try
        If bError Then
            AddLogMessage(sError, True)
            Exit Sub
        End If
        Dim charsToTrim() As Char = {"{", "}"}
        If jPlayers IsNot Nothing AndAlso jPlayers.Count > 0 Then
            For i As Integer = 0 To jPlayers.Count - 1
                Try
                    Dim token As JObject = JObject.Parse(jPlayers(i).ToString)
                    Dim pPlayer As New player
                    pPlayer.playerlinkid = token.SelectToken("playerlinkid")
                    If Not pPlayer.playerlinkid Is Nothing Then 'Process real players
                        pPlayer.playerid = token.SelectToken("playerid")
                        pPlayer.seasonbatting.ab = token.SelectToken("ab").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.runs = token.SelectToken("runs").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.hits = token.SelectToken("hits").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.bib = token.SelectToken("bib").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.trib = token.SelectToken("trib").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.hr = token.SelectToken("hr").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.rbi = token.SelectToken("rbi").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.bb = token.SelectToken("bb").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.hp = token.SelectToken("hp").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.so = token.SelectToken("so").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.sf = token.SelectToken("sf").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.sb = token.SelectToken("sb").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.dp = token.SelectToken("dp").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.obp = token.SelectToken("obp").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.slg = token.SelectToken("slg").ToString.Trim(charsToTrim)
                        pPlayer.seasonbatting.avg = token.SelectToken("avg").ToString.Trim(charsToTrim)

                        'Add data from this file
                        AwayRoster_AddOrUpdate_Batting(pPlayer)
                    End If
                Catch ex As Exception
                    bError = True
                    If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
                End Try
                If bError Then
                    AddLogMessage(sError, True)
                    Exit Sub
                End If
                Application.DoEvents()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Merges away batting by playerid. It replaces seasonbatting on a match, or appends a new
    ''' player.
    ''' </summary>
    Private Sub AwayRoster_AddOrUpdate_Batting(pPlayer As player)
        If Not _game Is Nothing AndAlso Not _game.awayteam Is Nothing Then
            Dim bMatch As Boolean
            Try
                bMatch = (_game.awayteam.players.Any(Function(p) p.playerid = pPlayer.playerid))
            Catch
                bMatch = False
            End Try
            If bMatch Then
                Dim FindPlayer As Predicate(Of player) = Function(p) p.playerid = pPlayer.playerid
                Dim idx As Integer = _game.awayteam.players.FindIndex(FindPlayer)
                If idx >= 0 Then
                    ' The whole object is swapped, so no field from an earlier response survives.
                    _game.awayteam.players(idx).seasonbatting = pPlayer.seasonbatting
                End If
            Else
                _game.awayteam.players.Add(pPlayer)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Requests the box score once. bExportNeeded is not checked here, so no export follows;
    ''' TEST_Export writes the file separately.
    ''' </summary>
    Private Sub TEST_BoxScore_Click(sender As Object, e As EventArgs) Handles TEST_BoxScore.Click
        Dim bExportNeeded As Boolean
        RequestBoxScore(bExportNeeded)
    End Sub
    ''' <summary>
    ''' Fetches the box score for _game.gameID and runs seven processors on the same text: score,
    ''' both batting orders, then game batting and pitching stats for each side. bExportNeeded
    ''' becomes True whenever a non-empty body arrives, even if some processors logged errors, so
    ''' the export still carries whatever did merge. A failed request leaves bExportNeeded as the
    ''' caller set it.
    ''' </summary>
    Private Sub RequestBoxScore(ByRef bExportNeeded As Boolean)
        AddLogMessage("Request Boxscore...", False)
        'would need to pull from static
        Dim sJSON As String = String.Empty
        ' The game ID is inserted as raw text. The tick only calls this method when the game ID is
        ' not empty.
        Dim sURL As String = "https://api.pointstreak.com/baseball/game/boxscore/[GAMEID]/json"
        sURL = sURL.Replace("[GAMEID]", _game.gameID)
        If SendHTTPWebRequest(sURL, sJSON) Then
            If Not String.IsNullOrEmpty(sJSON) Then
                ' Each step parses the text itself and catches its own errors, so one failing does
                ' not stop the next.
                ProcessScoreBoxscore(sJSON)
                ProcessHomeBoxscoreBatOrder(sJSON)
                ProcessAwayBoxscoreBatOrder(sJSON)
                ProcessAwayGameBattingStats(sJSON)
                ProcessAwayGamePitchingStats(sJSON)
                ProcessHomeGameBattingStats(sJSON)
                ProcessHomeGamePitchingStats(sJSON)
                ' Set after every processor has run, so the export that follows reflects the whole
                ' merge of this response.
                bExportNeeded = True
            End If
        Else
            AddLogMessage("Error Getting Roster", True)
        End If
    End Sub
    ''' <summary>
    ''' Copies the score and the runs, hits and errors for each team from $.boxscore into _game. All
    ''' values are stored as trimmed text. Reads go home first and then away, so a missing path
    ''' stops only the reads after it. For example, if only awayscore is missing, all four home
    ''' fields update and all four away fields keep their previous values.
    ''' </summary>
    Private Sub ProcessScoreBoxscore(sJSON As String)
        Dim jJOBJ As JObject = Nothing
        Dim bError As Boolean
        Dim sError As String = String.Empty
        AddLogMessage("Process Scores in Boxscore...", False)
        Try
            jJOBJ = JObject.Parse(sJSON)
        Catch ex As Exception
            If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then
                sError = ex.Message
            End If
            bError = True
        End Try
        If bError Then
            If Not String.IsNullOrEmpty(sError) Then
                AddLogMessage(sError, True)
            End If
        Else
            ' Braces are trimmed so that a value given as an empty object, {}, becomes an empty
            ' string.
            Dim charsToTrim() As Char = {"{", "}"}

            ' A missing path, as before the game starts, makes ToString raise. The Catch logs it and
            ' keeps the reads made before it, and the later steps still run.
            Try
                _game.hometeam.score = jJOBJ.SelectToken("$.boxscore.score.homescore").ToString.Trim(charsToTrim)
                _game.hometeam.runs = jJOBJ.SelectToken("$.boxscore.scoresbyinning.home.runs").ToString.Trim(charsToTrim)
                _game.hometeam.hits = jJOBJ.SelectToken("$.boxscore.scoresbyinning.home.hits").ToString.Trim(charsToTrim)
                _game.hometeam.errors = jJOBJ.SelectToken("$.boxscore.scoresbyinning.home.errors").ToString.Trim(charsToTrim)

                _game.awayteam.score = jJOBJ.SelectToken("$.boxscore.score.awayscore").ToString.Trim(charsToTrim)
                _game.awayteam.runs = jJOBJ.SelectToken("$.boxscore.scoresbyinning.away.runs").ToString.Trim(charsToTrim)
                _game.awayteam.hits = jJOBJ.SelectToken("$.boxscore.scoresbyinning.away.hits").ToString.Trim(charsToTrim)
                _game.awayteam.errors = jJOBJ.SelectToken("$.boxscore.scoresbyinning.away.errors").ToString.Trim(charsToTrim)
            Catch ex As Exception
                If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then AddLogMessage(ex.Message, True)
            End Try

            ' Runs only after a successful parse. A parse failure has already been logged above,
            ' and the method then returns without touching _game.
            Application.DoEvents()
        End If

    End Sub

    ''' <summary>
    ''' Reads the home batting lineup and updates batorder and ingame on players already on the home
    ''' list, matched by playerlinkid. The raw box score is first saved to BoxscoreSample.json,
    ''' replacing it on every box score. Unlike the roster loops, a failing entry is logged and the
    ''' loop moves on to the next one.
    ''' </summary>
    Private Sub ProcessHomeBoxscoreBatOrder(sJSON As String)
        Dim jJOBJ As JObject = Nothing
        Dim bError As Boolean
        Dim sError As String = String.Empty
        AddLogMessage("Process Home Boxscore...", False)
        ' Written before parsing, so the file keeps the response even when that response fails to
        ' parse.
        File.WriteAllText(sSamplePath & "\BoxscoreSample.json", sJSON)
        Dim jPlayers As JArray = Nothing
        Try
            jJOBJ = JObject.Parse(sJSON)
        Catch ex As Exception
            If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then
                sError = ex.Message
            End If
            bError = True
        End Try
        If bError Then
            If Not String.IsNullOrEmpty(sError) Then
                AddLogMessage(sError, True)
            End If
        Else
            Try
                ' A missing lineup gives Nothing and skips the loop. A value that is not an array
                ' is logged and ends the method.
                jPlayers = jJOBJ.SelectToken("$.boxscore.battinglineup.home.order")
            Catch ex As Exception
                If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
                bError = True
            End Try
            If bError Then
                AddLogMessage(sError, True)
                Exit Sub
            End If
            If jPlayers IsNot Nothing AndAlso jPlayers.Count > 0 Then
                For i As Integer = 0 To jPlayers.Count - 1
                    Try
                        Dim token As JObject = JObject.Parse(jPlayers(i).ToString)
                        Dim charsToTrim() As Char = {"{", "}"}
                        Dim pPlayer As New player
                        ' Lineup fields sit one level down, inside a player object, so each path
                        ' starts with "player.".
                        pPlayer.playerlinkid = token.SelectToken("player.playerlinkid")
                        If Not pPlayer.playerlinkid Is Nothing Then 'Process real players
                            ' Both batorder and ingame must be present. If either is missing, the
                            ' entry raises and is logged, and nothing of it is merged.
                            pPlayer.batorder = token.SelectToken("player.order").ToString.Trim(charsToTrim)
                            pPlayer.ingame = token.SelectToken("player.ingame").ToString.Trim(charsToTrim)
                            HomeBatOrder_AddOrUpdate(pPlayer)
                        End If
                    Catch ex As Exception

                        If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
                        If Not String.IsNullOrEmpty(sError) Then
                            AddLogMessage(sError, True)
                            ' sError is cleared after logging, so an exception without a message
                            ' in a later entry does not log this message again.
                            sError = String.Empty
                        End If
                    End Try
                    Application.DoEvents()
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Away counterpart of ProcessHomeBoxscoreBatOrder, without the sample file, since the home
    ''' processor has already saved the same text. Failing entries are logged and skipped.
    ''' </summary>
    Private Sub ProcessAwayBoxscoreBatOrder(sJSON As String)
        Dim jJOBJ As JObject = Nothing
        Dim bError As Boolean
        Dim sError As String = String.Empty
        AddLogMessage("Process Away Boxscore...", False)
        Try
            jJOBJ = JObject.Parse(sJSON)
        Catch ex As Exception
            If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then
                sError = ex.Message
            End If
            bError = True
        End Try
        If bError Then
            If Not String.IsNullOrEmpty(sError) Then
                AddLogMessage(sError, True)
            End If
        Else
            Dim jPlayers As JArray = Nothing
            Try
                ' Same structure as the home lineup, under the away key.
                jPlayers = jJOBJ.SelectToken("$.boxscore.battinglineup.away.order")
            Catch ex As Exception
                If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
                bError = True
            End Try
            If bError Then
                AddLogMessage(sError, True)
                Exit Sub
            End If
            If jPlayers IsNot Nothing AndAlso jPlayers.Count > 0 Then
                For i As Integer = 0 To jPlayers.Count - 1
                    Try
                        Dim token As JObject = JObject.Parse(jPlayers(i).ToString)
                        Dim charsToTrim() As Char = {"{", "}"}
                        Dim pPlayer As New player
                        ' Entries without player.playerlinkid are skipped silently.
                        pPlayer.playerlinkid = token.SelectToken("player.playerlinkid")
                        If Not pPlayer.playerlinkid Is Nothing Then 'Process real players
                            pPlayer.batorder = token.SelectToken("player.order").ToString.Trim(charsToTrim)
                            pPlayer.ingame = token.SelectToken("player.ingame").ToString.Trim(charsToTrim)
                            AwayBatOrder_AddOrUpdate(pPlayer)
                        End If
                    Catch ex As Exception

                        If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
                        If Not String.IsNullOrEmpty(sError) Then
                            AddLogMessage(sError, True)
                            sError = String.Empty
                        End If
                    End Try
                    Application.DoEvents()
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates batorder and ingame on the first home player whose playerlinkid matches. Nothing is
    ''' ever added here, so a lineup entry for a player not yet on the list is dropped without any
    ''' message.
    ''' </summary>
    Private Sub HomeBatOrder_AddOrUpdate(pPlayer As player)
        If Not _game Is Nothing AndAlso Not _game.hometeam Is Nothing Then
            Dim bMatch As Boolean
            Try
                ' The match uses playerlinkid, unlike the roster and season merges, which use
                ' playerid.
                bMatch = (_game.hometeam.players.Any(Function(p) p.playerlinkid = pPlayer.playerlinkid))
            Catch
                bMatch = False
            End Try
            If bMatch Then
                Dim FindPlayer As Predicate(Of player) = Function(p) p.playerlinkid = pPlayer.playerlinkid
                Dim idx As Integer = _game.hometeam.players.FindIndex(FindPlayer)
                If idx >= 0 Then
                    _game.hometeam.players(idx).batorder = pPlayer.batorder
                    _game.hometeam.players(idx).ingame = pPlayer.ingame
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Away counterpart of HomeBatOrder_AddOrUpdate. It only updates existing away players matched
    ''' by playerlinkid, and drops any entry without a match.
    ''' </summary>
    Private Sub AwayBatOrder_AddOrUpdate(pPlayer As player)
        If Not _game Is Nothing AndAlso Not _game.awayteam Is Nothing Then
            Dim bMatch As Boolean
            Try
                bMatch = (_game.awayteam.players.Any(Function(p) p.playerlinkid = pPlayer.playerlinkid))
            Catch
                bMatch = False
            End Try
            If bMatch Then
                Dim FindPlayer As Predicate(Of player) = Function(p) p.playerlinkid = pPlayer.playerlinkid
                Dim idx As Integer = _game.awayteam.players.FindIndex(FindPlayer)
                If idx >= 0 Then
                    _game.awayteam.players(idx).batorder = pPlayer.batorder
                    _game.awayteam.players(idx).ingame = pPlayer.ingame
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Reads $.boxscore.battingstats.away.player and gives each matching away player a fresh
    ''' gamebatting object with eight fields. An entry with a missing field is logged and skipped,
    ''' and the loop goes on with the next player.
    ''' </summary>
    Private Sub ProcessAwayGameBattingStats(sJSON As String)
        Dim jJOBJ As JObject = Nothing
        Dim bError As Boolean
        Dim sError As String = String.Empty
        AddLogMessage("Process Away Boxscore Batting Stats", False)
        Try
            jJOBJ = JObject.Parse(sJSON)
        Catch ex As Exception
            If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then
                sError = ex.Message
            End If
            bError = True
        End Try
        If bError Then
            If Not String.IsNullOrEmpty(sError) Then
                AddLogMessage(sError, True)
            End If
        Else

            Dim jPlayers As JArray = Nothing
            Try
                ' A missing section gives Nothing and skips the loop. A value that is not an array
                ' is logged and ends the method.
                jPlayers = jJOBJ.SelectToken("$.boxscore.battingstats.away.player")
            Catch ex As Exception
                If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
                bError = True
            End Try
            If bError Then
                AddLogMessage(sError, True)
                Exit Sub
            End If
            If jPlayers IsNot Nothing AndAlso jPlayers.Count > 0 Then
                For i As Integer = 0 To jPlayers.Count - 1
                    Try
                        Dim token As JObject = JObject.Parse(jPlayers(i).ToString)
                        Dim charsToTrim() As Char = {"{", "}"}
                        Dim pPlayer As New player
                        ' Here playerlinkid goes through ToString, so an entry without it raises
                        ' and is logged, rather than being skipped without any message as in the
                        ' lineup loops.
                        pPlayer.playerlinkid = token.SelectToken("playerlinkid").ToString.Trim(charsToTrim)
                        If Not pPlayer.playerlinkid Is Nothing Then 'Process real players
                            pPlayer.gamebatting.ab = token.SelectToken("ab").ToString.Trim(charsToTrim)
                            pPlayer.gamebatting.avg = token.SelectToken("avg").ToString.Trim(charsToTrim)
                            pPlayer.gamebatting.bb = token.SelectToken("bb").ToString.Trim(charsToTrim)
                            pPlayer.gamebatting.hits = token.SelectToken("hits").ToString.Trim(charsToTrim)
                            pPlayer.gamebatting.hr = token.SelectToken("hr").ToString.Trim(charsToTrim)
                            pPlayer.gamebatting.rbi = token.SelectToken("rbi").ToString.Trim(charsToTrim)
                            pPlayer.gamebatting.runs = token.SelectToken("runs").ToString.Trim(charsToTrim)
                            pPlayer.gamebatting.so = token.SelectToken("so").ToString.Trim(charsToTrim)
                            ' Players not already on the away list are ignored, so game batting
                            ' only appears once the roster or stats calls have added them.
                            AwayGameBattingStats_AddOrUpdate(pPlayer)
                        End If
                    Catch ex As Exception

                        If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
                        If Not String.IsNullOrEmpty(sError) Then
                            AddLogMessage(sError, True)
                            sError = String.Empty
                        End If
                    End Try
                    Application.DoEvents()
                Next
            End If
        End If
    End Sub


    ''' <summary>
    ''' Home counterpart of ProcessAwayGameBattingStats. It uses the same eight fields and the same
    ''' rule of logging each failing entry and skipping it.
    ''' </summary>
    Private Sub ProcessHomeGameBattingStats(sJSON As String)
        Dim jJOBJ As JObject = Nothing
        Dim bError As Boolean
        Dim sError As String = String.Empty
        AddLogMessage("Process Home Boxscore Batting Stats", False)
        Try
            jJOBJ = JObject.Parse(sJSON)
        Catch ex As Exception
            If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then
                sError = ex.Message
            End If
            bError = True
        End Try
        If bError Then
            If Not String.IsNullOrEmpty(sError) Then
                AddLogMessage(sError, True)
            End If
        Else

            Dim jPlayers As JArray = Nothing
            Try
                jPlayers = jJOBJ.SelectToken("$.boxscore.battingstats.home.player")
            Catch ex As Exception
                If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
                bError = True
            End Try
            If bError Then
                AddLogMessage(sError, True)
                Exit Sub
            End If
            If jPlayers IsNot Nothing AndAlso jPlayers.Count > 0 Then
                For i As Integer = 0 To jPlayers.Count - 1
                    Try
                        Dim token As JObject = JObject.Parse(jPlayers(i).ToString)
                        Dim charsToTrim() As Char = {"{", "}"}
                        Dim pPlayer As New player
                        ' A missing playerlinkid raises here and is logged for this entry only.
                        pPlayer.playerlinkid = token.SelectToken("playerlinkid").ToString.Trim(charsToTrim)
                        If Not pPlayer.playerlinkid Is Nothing Then 'Process real players
                            pPlayer.gamebatting.ab = token.SelectToken("ab").ToString.Trim(charsToTrim)
                            pPlayer.gamebatting.avg = token.SelectToken("avg").ToString.Trim(charsToTrim)
                            pPlayer.gamebatting.bb = token.SelectToken("bb").ToString.Trim(charsToTrim)
                            pPlayer.gamebatting.hits = token.SelectToken("hits").ToString.Trim(charsToTrim)
                            pPlayer.gamebatting.hr = token.SelectToken("hr").ToString.Trim(charsToTrim)
                            pPlayer.gamebatting.rbi = token.SelectToken("rbi").ToString.Trim(charsToTrim)
                            pPlayer.gamebatting.runs = token.SelectToken("runs").ToString.Trim(charsToTrim)
                            pPlayer.gamebatting.so = token.SelectToken("so").ToString.Trim(charsToTrim)
                            HomeGameBattingStats_AddOrUpdate(pPlayer)
                        End If
                    Catch ex As Exception

                        If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
                        If Not String.IsNullOrEmpty(sError) Then
                            AddLogMessage(sError, True)
                            sError = String.Empty
                        End If
                    End Try
                    Application.DoEvents()
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads $.boxscore.pitchingstats.away.player and gives matching away players a fresh
    ''' gamepitching object. Both earnedruns and er are read, so an entry must carry both keys,
    ''' along with the other six, or it is logged and skipped.
    ''' </summary>
    Private Sub ProcessAwayGamePitchingStats(sJSON As String)
        Dim jJOBJ As JObject = Nothing
        Dim bError As Boolean
        Dim sError As String = String.Empty
        AddLogMessage("Process Away Boxscore Pitching Stats", False)
        Try
            jJOBJ = JObject.Parse(sJSON)
        Catch ex As Exception
            If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then
                sError = ex.Message
            End If
            bError = True
        End Try
        If bError Then
            If Not String.IsNullOrEmpty(sError) Then
                AddLogMessage(sError, True)
            End If
        Else
            'Filter by Pitching Players
            Dim jPlayers As JArray = Nothing
            Try
                ' Pitchers are listed separately from batters, so one player can receive both game
                ' objects.
                jPlayers = jJOBJ.SelectToken("$.boxscore.pitchingstats.away.player")
            Catch ex As Exception
                If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
                bError = True
            End Try
            If bError Then
                AddLogMessage(sError, True)
                Exit Sub
            End If
            If jPlayers IsNot Nothing AndAlso jPlayers.Count > 0 Then
                For i As Integer = 0 To jPlayers.Count - 1
                    Try
                        Dim token As JObject = JObject.Parse(jPlayers(i).ToString)
                        Dim charsToTrim() As Char = {"{", "}"}
                        Dim pPlayer As New player
                        ' A missing playerlinkid raises and skips only this entry.
                        pPlayer.playerlinkid = token.SelectToken("playerlinkid").ToString.Trim(charsToTrim)
                        If Not pPlayer.playerlinkid Is Nothing Then 'Process real players
                            pPlayer.gamepitching.bb = token.SelectToken("bb").ToString.Trim(charsToTrim)
                            pPlayer.gamepitching.earnedruns = token.SelectToken("earnedruns").ToString.Trim(charsToTrim)
                            pPlayer.gamepitching.er = token.SelectToken("er").ToString.Trim(charsToTrim)
                            pPlayer.gamepitching.era = token.SelectToken("era").ToString.Trim(charsToTrim)
                            pPlayer.gamepitching.hits = token.SelectToken("hits").ToString.Trim(charsToTrim)
                            pPlayer.gamepitching.ip = token.SelectToken("ip").ToString.Trim(charsToTrim)
                            pPlayer.gamepitching.runs = token.SelectToken("runs").ToString.Trim(charsToTrim)
                            pPlayer.gamepitching.so = token.SelectToken("so").ToString.Trim(charsToTrim)
                            AwayGamePitchingStats_AddOrUpdate(pPlayer)
                        End If
                    Catch ex As Exception

                        If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
                        If Not String.IsNullOrEmpty(sError) Then
                            AddLogMessage(sError, True)
                            sError = String.Empty
                        End If
                    End Try
                    Application.DoEvents()
                Next
            End If
        End If
    End Sub


    ''' <summary>
    ''' Home counterpart of ProcessAwayGamePitchingStats. It requires the same eight fields per
    ''' entry and skips each failing entry after logging it.
    ''' </summary>
    Private Sub ProcessHomeGamePitchingStats(sJSON As String)
        Dim jJOBJ As JObject = Nothing
        Dim bError As Boolean
        Dim sError As String = String.Empty
        AddLogMessage("Process Home Boxscore Pitching Stats", False)
        Try
            jJOBJ = JObject.Parse(sJSON)
        Catch ex As Exception
            If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then
                sError = ex.Message
            End If
            bError = True
        End Try
        If bError Then
            If Not String.IsNullOrEmpty(sError) Then
                AddLogMessage(sError, True)
            End If
        Else

            'Filter by Pitching Players
            Dim jPlayers As JArray = Nothing
            Try
                jPlayers = jJOBJ.SelectToken("$.boxscore.pitchingstats.home.player")
            Catch ex As Exception
                If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
                bError = True
            End Try
            If bError Then
                AddLogMessage(sError, True)
                Exit Sub
            End If
            If jPlayers IsNot Nothing AndAlso jPlayers.Count > 0 Then
                For i As Integer = 0 To jPlayers.Count - 1
                    Try
                        Dim token As JObject = JObject.Parse(jPlayers(i).ToString)
                        Dim charsToTrim() As Char = {"{", "}"}
                        Dim pPlayer As New player
                        ' A missing playerlinkid raises and skips only this entry.
                        pPlayer.playerlinkid = token.SelectToken("playerlinkid").ToString.Trim(charsToTrim)
                        If Not pPlayer.playerlinkid Is Nothing Then 'Process real players
                            pPlayer.gamepitching.bb = token.SelectToken("bb").ToString.Trim(charsToTrim)
                            pPlayer.gamepitching.earnedruns = token.SelectToken("earnedruns").ToString.Trim(charsToTrim)
                            pPlayer.gamepitching.er = token.SelectToken("er").ToString.Trim(charsToTrim)
                            pPlayer.gamepitching.era = token.SelectToken("era").ToString.Trim(charsToTrim)
                            pPlayer.gamepitching.hits = token.SelectToken("hits").ToString.Trim(charsToTrim)
                            pPlayer.gamepitching.ip = token.SelectToken("ip").ToString.Trim(charsToTrim)
                            pPlayer.gamepitching.runs = token.SelectToken("runs").ToString.Trim(charsToTrim)
                            pPlayer.gamepitching.so = token.SelectToken("so").ToString.Trim(charsToTrim)
                            HomeGamePitchingStats_AddOrUpdate(pPlayer)
                        End If
                    Catch ex As Exception

                        If Not ex Is Nothing AndAlso Not ex.Message Is Nothing Then sError = ex.Message
                        If Not String.IsNullOrEmpty(sError) Then
                            AddLogMessage(sError, True)
                            sError = String.Empty
                        End If
                    End Try
                    Application.DoEvents()
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces gamebatting on the first away player whose playerlinkid matches. Unmatched entries
    ''' are dropped, because box score merges never add players.
    ''' </summary>
    Private Sub AwayGameBattingStats_AddOrUpdate(pPlayer As player)
        If Not _game Is Nothing AndAlso Not _game.awayteam Is Nothing Then
            Dim bMatch As Boolean
            Try
                bMatch = (_game.awayteam.players.Any(Function(p) p.playerlinkid = pPlayer.playerlinkid))
            Catch
                bMatch = False
            End Try
            If bMatch Then
                Dim FindPlayer As Predicate(Of player) = Function(p) p.playerlinkid = pPlayer.playerlinkid
                Dim idx As Integer = _game.awayteam.players.FindIndex(FindPlayer)
                If idx >= 0 Then
                    ' The whole object is swapped, so a field missing from this response does not
                    ' keep its earlier value.
                    _game.awayteam.players(idx).gamebatting = pPlayer.gamebatting
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Home counterpart of AwayGameBattingStats_AddOrUpdate. It only updates players matched by
    ''' playerlinkid.
    ''' </summary>
    Private Sub HomeGameBattingStats_AddOrUpdate(pPlayer As player)
        If Not _game Is Nothing AndAlso Not _game.hometeam Is Nothing Then
            Dim bMatch As Boolean
            Try
                bMatch = (_game.hometeam.players.Any(Function(p) p.playerlinkid = pPlayer.playerlinkid))
            Catch
                bMatch = False
            End Try
            If bMatch Then
                Dim FindPlayer As Predicate(Of player) = Function(p) p.playerlinkid = pPlayer.playerlinkid
                Dim idx As Integer = _game.hometeam.players.FindIndex(FindPlayer)
                If idx >= 0 Then
                    _game.hometeam.players(idx).gamebatting = pPlayer.gamebatting
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces gamepitching on the first away player whose playerlinkid matches, and drops
    ''' unmatched entries.
    ''' </summary>
    Private Sub AwayGamePitchingStats_AddOrUpdate(pPlayer As player)
        If Not _game Is Nothing AndAlso Not _game.awayteam Is Nothing Then
            Dim bMatch As Boolean
            Try
                bMatch = (_game.awayteam.players.Any(Function(p) p.playerlinkid = pPlayer.playerlinkid))
            Catch
                bMatch = False
            End Try
            If bMatch Then
                Dim FindPlayer As Predicate(Of player) = Function(p) p.playerlinkid = pPlayer.playerlinkid
                Dim idx As Integer = _game.awayteam.players.FindIndex(FindPlayer)
                If idx >= 0 Then
                    _game.awayteam.players(idx).gamepitching = pPlayer.gamepitching
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Home counterpart for game pitching. It updates by playerlinkid and never adds players.
    ''' </summary>
    Private Sub HomeGamePitchingStats_AddOrUpdate(pPlayer As player)
        If Not _game Is Nothing AndAlso Not _game.hometeam Is Nothing Then
            Dim bMatch As Boolean
            Try
                bMatch = (_game.hometeam.players.Any(Function(p) p.playerlinkid = pPlayer.playerlinkid))
            Catch
                bMatch = False
            End Try
            If bMatch Then
                Dim FindPlayer As Predicate(Of player) = Function(p) p.playerlinkid = pPlayer.playerlinkid
                Dim idx As Integer = _game.hometeam.players.FindIndex(FindPlayer)
                If idx >= 0 Then
                    _game.hometeam.players(idx).gamepitching = pPlayer.gamepitching
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Serializes the whole _game, with both teams and all their players, over the export file. The
    ''' result of SerializeXmlData is not checked, so a failed export shows only in the log.
    ''' </summary>
    Private Sub ExportGameXML()
        AddLogMessage("Exporting XML..", False)
        SerializeXmlData(sExportPath, _game)
    End Sub
    ''' <summary>
    ''' Saves the API key and then toggles fetching. Auto-start is switched off, so its countdown
    ''' cannot turn fetching back on after a manual Stop. The logged value is the timer state: after
    ''' a press during a tick's requests it reads False, because the tick had stopped the timer.
    ''' </summary>
    Private Sub btnStartStop_Click(sender As Object, e As EventArgs) Handles btnStartStop.Click
        SaveToSettings()
        ' Toggling leaves iLastUpdateSecond alone, so a restart resumes the schedule rather than
        ' doing an immediate full fetch. If the tick handler stopped itself over empty settings,
        ' this press turns it on again.
        ' A press during a tick's requests, while the timer is stopped for them, is a Stop.
        If bFetching Then
            bFetching = False
        Else
            tmrFetch.Enabled = Not tmrFetch.Enabled
        End If
        ' Turning auto-start off here means that any press, Start or Stop, takes over from the
        ' countdown.
        If tmrAutoStart.Enabled Then tmrAutoStart.Enabled = False
        AddLogMessage("Running = " & tmrFetch.Enabled.ToString, False)
    End Sub

    ''' <summary>
    ''' Asks for confirmation only when the user closes the window: the reason name UserClosing
    ''' contains "user". Shutdown and other close reasons close without asking. Answering No cancels
    ''' the close, and fetching goes on.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not e Is Nothing AndAlso Not e.CloseReason = System.Windows.Forms.CloseReason.None Then 'Then some close event is initiated, let's check the reason
            'confirm if user close
            If e.CloseReason.ToString.ToLower.Contains("user") Then
                ' The question is modal, so fetch ticks wait until it is answered.
                Dim sResult As DialogResult = MessageBox.Show("Are you sure you want to close? App should be running to read stats.", "Confirm Close", MessageBoxButtons.YesNo)
                If sResult = Windows.Forms.DialogResult.Cancel Or _
                    sResult = Windows.Forms.DialogResult.No Then
                    e.Cancel = True 'Cancel closing here
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Counts down from 15, one step per tick. The title shows the count only from 5 down to 1. At
    ''' 0 this timer turns itself off, restores the title and enables tmrFetch. For example,
    ''' starting from 15, the tenth tick shows "Starts in [5] Seconds" and the fifteenth starts
    ''' fetching.
    ''' </summary>
    Private Sub tmrAutoStart_Tick(sender As Object, e As EventArgs) Handles tmrAutoStart.Tick
        iAutoStartCountDown += -1
        If iAutoStartCountDown <= 5 And _
            iAutoStartCountDown > 0 Then
            Me.Text = "Starts in [" & iAutoStartCountDown.ToString & "] Seconds"
        ElseIf iAutoStartCountDown <= 0 Then
            ' The timer turns itself off first, so the fetch timer is enabled only once.
            tmrAutoStart.Enabled = False
            Me.Text = "PointStreak Fetch"
            ' If iLastUpdateSecond is still -1, the first fetch tick does the full fetch of
            ' rosters, stats and box score.
            tmrFetch.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Clears only the visible list.
    ''' </summary>
    Private Sub btnClearLog_Click(sender As Object, e As EventArgs) Handles btnClearLog.Click
        lstLog.Items.Clear()
    End Sub

    Private Sub lblGameID_Click(sender As Object, e As EventArgs)
        Process.Start("http://baseball.pointstreak.com/")
    End Sub

    ''' <summary>
    ''' Resets the game and every stored ID. If an API key is typed, it saves that key together with
    ''' the cleared IDs and opens FindGameIds modally. After the dialog, the choice is read back
    ''' from _game, and is copied to settings and the boxes and saved only when the league, game and
    ''' season IDs are all set. Otherwise the saved file keeps empty IDs, and the next start loads
    ''' them, so the fetch tick stays idle.
    ''' </summary>
    Private Sub btnFindGameID_Click(sender As Object, e As EventArgs) Handles btnFindGameID.Click
        ' Both timers stop first so no fetch runs while the game is being cleared and chosen
        ' again, and a tick pressed through does not start tmrFetch after it.
        tmrAutoStart.Enabled = False
        tmrFetch.Enabled = False
        bFetching = False
        ' A blank line separates this reset from earlier log output.
        AddLogMessage(" ", False)
        AddLogMessage("Clear Values..", False)
        ' A new instance replaces the old one, so every player list and score from the previous
        ' game is dropped.
        _game = New game()
        mySettings.AwayTeamLinkID = String.Empty
        mySettings.AwayTeamName = String.Empty
        mySettings.gameID = String.Empty
        mySettings.HomeTeamLinkID = String.Empty
        mySettings.HomeTeamName = String.Empty
        mySettings.leagueID = String.Empty
        mySettings.seasonID = String.Empty
        ' Makes the next fetch tick do the full first fetch for the new game.
        iLastUpdateSecond = -1
        txtAwayID.Text = String.Empty
        txtHomeID.Text = String.Empty
        txtGameID.Text = String.Empty
        txtLeagueID.Text = String.Empty
        txtSeaonID.Text = String.Empty
        ' Without a key the dialog is skipped, and only the reset above takes effect.
        If Not txtAPIKey.Text = "" Then
            ' Saved before the dialog, so the typed key is stored even if no game is chosen. The
            ' dialog is also given the key directly.
            SaveToSettings()
            Application.DoEvents()
            Dim frm As New FindGameIds With {.APIKey = mySettings.apikey}
            frm.ShowDialog(Me)


            ' The league, game and season IDs are checked. Team link IDs and names are copied
            ' along without a check of their own.
            If Not String.IsNullOrEmpty(_game.leagueID) And _
                Not String.IsNullOrEmpty(_game.gameID) And _
                Not String.IsNullOrEmpty(_game.seasonID) Then
                mySettings.AwayTeamLinkID = _game.awayteam.teamlinkid
                mySettings.AwayTeamName = _game.awayteam.teamname
                txtAwayID.Text = _game.awayteam.teamlinkid
                mySettings.gameID = _game.gameID
                txtGameID.Text = _game.gameID
                mySettings.HomeTeamLinkID = _game.hometeam.teamlinkid
                mySettings.HomeTeamName = _game.hometeam.teamname
                txtHomeID.Text = _game.hometeam.teamlinkid
                mySettings.leagueID = _game.leagueID
                txtLeagueID.Text = _game.leagueID
                mySettings.seasonID = _game.seasonID
                txtSeaonID.Text = _game.seasonID
                SaveToSettings()

            End If

            ' Closed and disposed after its values have been copied, on both paths.
            frm.Close()
            frm.Dispose()
        End If
        ' Offers to start only when a game ID is set. It calls tmrFetch.Start directly and leaves
        ' tmrAutoStart off.
        If Not String.IsNullOrEmpty(_game.gameID) Then
            If MsgBox("Start?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                tmrFetch.Start()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes the current _game to the export file as it stands, without fetching anything first.
    ''' </summary>
    Private Sub TEST_Export_Click(sender As Object, e As EventArgs) Handles TEST_Export.Click
        ExportGameXML()
    End Sub
End Class
