''' <summary>
''' The main window's jobs, driven through its own controls as a user would.
''' </summary>
Public Class frmMainTests
    ''' <summary>
    ''' Settings saved before opening fill every ID box and the key box and switch the countdown
    ''' timer on. The test then records each title change until the fetch timer turns on, so it sees
    ''' the whole countdown from 5 to 1 and the switch to fetching.
    ''' </summary>
    <Fact()> Public Sub LaunchWithSettingsFillsTheBoxesAndCountsDownToStart()
        RunOnUI(Sub()
                    SaveSettings("key-1", "77", "2026", "3001", "501", "502")
                    Dim fMain As frmMain = OpenMain()
                    Assert.Equal("key-1", fMain.txtAPIKey.Text)
                    Assert.Equal({"77", "2026", "3001", "501", "502"}, {fMain.txtLeagueID.Text, fMain.txtSeaonID.Text, fMain.txtGameID.Text, fMain.txtHomeID.Text, fMain.txtAwayID.Text})
                    Assert.True(fMain.tmrAutoStart.Enabled)
                    ' Faster ticks, same count: the title must pass "Starts in [5] Seconds" first.
                    fMain.tmrAutoStart.Interval = 20
                    Dim lTitles As New List(Of String)
                    ' Each title change is appended in order, so a skipped, repeated or
                    ' out-of-order title makes the equality check below fail.
                    AddHandler fMain.TextChanged, Sub() lTitles.Add(fMain.Text)
                    ' The countdown is over once the fetch timer is on, which marks the hand-off
                    ' from counting down to fetching.
                    Assert.True(PumpUntil(Function() fMain.tmrFetch.Enabled))
                    ' Turning fetching off again keeps fetch ticks out of the rest of this test.
                    fMain.tmrFetch.Enabled = False
                    ' There are six titles: five countdown steps, then the program title set when
                    ' fetching starts.
                    Assert.Equal({"Starts in [5] Seconds", "Starts in [4] Seconds", "Starts in [3] Seconds", "Starts in [2] Seconds", "Starts in [1] Seconds", "PointStreak Fetch"}, lTitles)
                    fMain.Dispose()
                End Sub)
    End Sub

    ''' <summary>
    ''' No settings are saved first in this test, so opening the window reports a missing settings
    ''' file and leaves both timers off.
    ''' </summary>
    <Fact()> Public Sub LaunchWithoutSettingsLogsTheErrorAndStartsNothing()
        RunOnUI(Sub()
                    Dim fMain As frmMain = OpenMain()
                    ' The error is the first list line. Contains is used because a time prefix
                    ' precedes the message.
                    Assert.Contains("[ERROR] modGlobals->ReadGlobProgramSettings Error 101 - Settings File does not exist", fMain.lstLog.Items(0).ToString)
                    Assert.False(fMain.tmrAutoStart.Enabled)
                    Assert.False(fMain.tmrFetch.Enabled)
                    fMain.Dispose()
                End Sub)
    End Sub

    ''' <summary>
    ''' The first click saves the key from the box over the stored one and starts fetching. The
    ''' second click stops fetching, and each click logs the new running state.
    ''' </summary>
    <Fact()> Public Sub StartStopSavesTheTypedKeyAndTogglesFetching()
        RunOnUI(Sub()
                    SaveSettings("old-key", "77", "2026", "3001", "501", "502")
                    Dim fMain As frmMain = OpenMain()
                    fMain.txtAPIKey.Text = "typed-key"
                    fMain.btnStartStop.PerformClick()
                    Assert.Equal("typed-key", ReadSettings().apikey)
                    ' Only the key changes; the stored game ID survives the save.
                    Assert.Equal("3001", ReadSettings().gameID)
                    Assert.True(fMain.tmrFetch.Enabled)
                    ' Starting by hand also cancels a pending auto-start countdown.
                    Assert.False(fMain.tmrAutoStart.Enabled)
                    Assert.EndsWith("Running = True", fMain.lstLog.Items(fMain.lstLog.Items.Count - 1).ToString)
                    fMain.btnStartStop.PerformClick()
                    Assert.False(fMain.tmrFetch.Enabled)
                    Assert.EndsWith("Running = False", fMain.lstLog.Items(fMain.lstLog.Items.Count - 1).ToString)
                    fMain.Dispose()
                End Sub)
    End Sub

    ''' <summary>
    ''' Items(0) is already taken by a line logged while the window opened, so the two new lines
    ''' land at 1 and 2. The file holds that same first line, which Skip(1) passes over.
    ''' </summary>
    <Fact()> Public Sub LogLinesReachListAndFileAndClearLogEmptiesTheList()
        RunOnUI(Sub()
                    Dim fMain As frmMain = OpenMain()
                    fMain.AddLogMessage("a note", False)
                    fMain.AddLogMessage("a fault", True)
                    Dim sLines() As String = File.ReadAllLines(Path.Combine(sAppFolder, "Log.txt"))
                    ' NOTE is padded with a space to the width of ERROR, so a note reads like
                    ' "09:05 > [NOTE ] a note".
                    Assert.Matches("^\d\d:\d\d > \[NOTE \] a note$", fMain.lstLog.Items(1).ToString)
                    Assert.Matches("^\d\d:\d\d > \[ERROR\] a fault$", fMain.lstLog.Items(2).ToString)
                    Assert.Equal({fMain.lstLog.Items(1).ToString, fMain.lstLog.Items(2).ToString}, sLines.Skip(1))
                    fMain.btnClearLog.PerformClick()
                    Assert.Equal(0, fMain.lstLog.Items.Count)
                    ' Clearing empties only the list; the file keeps all three lines.
                    Assert.Equal(3, File.ReadAllLines(Path.Combine(sAppFolder, "Log.txt")).Length)
                    fMain.Dispose()
                End Sub)
    End Sub

    ''' <summary>
    ''' With the opening line plus 1000 added lines the list holds 1001 entries uncleared. Only the
    ''' next line, arriving while it already holds more than 1000, empties it first, leaving just
    ''' that line. The file is never trimmed, so it ends with 1002 lines.
    ''' </summary>
    <Fact()> Public Sub VisibleLogIsEmptiedPastAThousandLines()
        RunOnUI(Sub()
                    Dim fMain As frmMain = OpenMain()
                    For i As Integer = 1 To 1000
                        fMain.AddLogMessage("line " & i.ToString, False)
                    Next
                    Assert.Equal(1001, fMain.lstLog.Items.Count)
                    fMain.AddLogMessage("one more", False)
                    Assert.Equal(1, fMain.lstLog.Items.Count)
                    Assert.Equal(1002, File.ReadAllLines(Path.Combine(sAppFolder, "Log.txt")).Length)
                    fMain.Dispose()
                End Sub)
    End Sub

    <Fact()> Public Sub ExportWritesTheGameWithSeasonAndGameFigures()
        RunOnUI(Sub()
                    Dim fMain As frmMain = OpenMain()
                    fMain._game.gameID = "3001"
                    fMain._game.hometeam.teamname = "Harbor Cranes"
                    fMain._game.awayteam.teamname = "Valley Foxes"
                    Dim pPlayer As New player With {.playerid = "11", .playerlinkid = "9001", .fname = "Ada"}
                    pPlayer.seasonbatting.avg = ".312"
                    pPlayer.seasonpitching.era = "2.45"
                    pPlayer.gamebatting.hits = "2"
                    pPlayer.gamepitching.ip = "6.0"
                    fMain._game.hometeam.players.Add(pPlayer)
                    ' The export writes the game as XML whose root children mirror the game's
                    ' fields. Each player's season and game figures are nested under their own
                    ' elements.
                    fMain.TEST_Export.PerformClick()
                    Dim xGame As XElement = XDocument.Load(Path.Combine(sAppFolder, "PS_BSE_Export.xml")).Root
                    Assert.Equal("3001", xGame.Element("gameID").Value)
                    Assert.Equal("Harbor Cranes", xGame.Element("hometeam").Element("teamname").Value)
                    Assert.Equal("Valley Foxes", xGame.Element("awayteam").Element("teamname").Value)
                    Dim xPlayer As XElement = xGame.Element("hometeam").Element("players").Element("player")
                    Assert.Equal("Ada", xPlayer.Element("fname").Value)
                    Assert.Equal(".312", xPlayer.Element("seasonbatting").Element("avg").Value)
                    Assert.Equal("2.45", xPlayer.Element("seasonpitching").Element("era").Value)
                    Assert.Equal("2", xPlayer.Element("gamebatting").Element("hits").Value)
                    Assert.Equal("6.0", xPlayer.Element("gamepitching").Element("ip").Value)
                    ' Held open by another reader: the export logs the failure, and the next one writes.
                    fMain._game.gameID = "3002"
                    ' Opening with FileShare.Read allows only other readers, so the export cannot
                    ' open the file for writing while this stream is open.
                    Using fsReader As New FileStream(Path.Combine(sAppFolder, "PS_BSE_Export.xml"), FileMode.Open, FileAccess.Read, FileShare.Read)
                        fMain.TEST_Export.PerformClick()
                    End Using
                    ' The failure is the second-to-last line, so the failed export logs one more
                    ' line after it.
                    Assert.EndsWith("[ERROR] Serializing Failed", fMain.lstLog.Items(fMain.lstLog.Items.Count - 2).ToString)
                    ' With the reader closed, the same export succeeds and replaces the file with
                    ' game 3002.
                    fMain.TEST_Export.PerformClick()
                    Assert.Equal("3002", XDocument.Load(Path.Combine(sAppFolder, "PS_BSE_Export.xml")).Root.Element("gameID").Value)
                    fMain.Dispose()
                End Sub)
    End Sub

    ''' <summary>
    ''' Finding game IDs always clears the ID boxes, the game and the countdown. Only with a key in
    ''' the key box does it go on to open the dialog and save settings.
    ''' </summary>
    <Fact()> Public Sub NewGameClearsTheGameAndOpensTheDialogOnlyWithAKey()
        RunOnUI(Sub()
                    SaveSettings("key-1", "77", "2026", "3001", "501", "502")
                    Dim fMain As frmMain = OpenMain()
                    fMain._game.hometeam.players.Add(New player With {.playerid = "11"})
                    fMain.txtAPIKey.Text = String.Empty
                    Dim tmrAnswer As System.Windows.Forms.Timer = AnswerNextDialog("Cancel")
                    fMain.btnFindGameID.PerformClick()
                    Assert.True(tmrAnswer.Enabled) ' no dialog was there to answer
                    ' Stopping the unused answer timer keeps it from answering a later dialog in
                    ' this test.
                    tmrAnswer.Stop()
                    Assert.Equal({"", "", "", "", ""}, {fMain.txtLeagueID.Text, fMain.txtSeaonID.Text, fMain.txtGameID.Text, fMain.txtHomeID.Text, fMain.txtAwayID.Text})
                    ' After clearing, the game ID is Nothing rather than an empty string.
                    Assert.Null(fMain._game.gameID)
                    Assert.Empty(fMain._game.hometeam.players)
                    Assert.False(fMain.tmrAutoStart.Enabled)

                    fMain.txtAPIKey.Text = "key-1"
                    tmrAnswer = AnswerNextDialog("Cancel")
                    fMain.btnFindGameID.PerformClick()
                    ' The answer timer's Tag holds the title of the dialog it answered.
                    Assert.Equal("Find Game IDs", tmrAnswer.Tag)
                    ' Settings are saved with the emptied game ID and the current key, and
                    ' cancelling the dialog leaves fetching off.
                    Assert.Equal("", ReadSettings().gameID)
                    Assert.Equal("key-1", ReadSettings().apikey)
                    Assert.False(fMain.tmrFetch.Enabled)
                    fMain.Dispose()
                End Sub)
    End Sub

    ''' <summary>
    ''' Closing asks for confirmation: No cancels the close and leaves the form alive, while Yes
    ''' lets it close and dispose.
    ''' </summary>
    <Fact()> Public Sub CloseAsksAndNoKeepsTheWindowOpen()
        RunOnUI(Sub()
                    Dim fMain As frmMain = OpenMain()
                    Dim tmrAnswer As System.Windows.Forms.Timer = AnswerNextDialog("No")
                    fMain.Close()
                    Assert.Equal("Confirm Close", tmrAnswer.Tag)
                    Assert.False(fMain.IsDisposed)
                    AnswerNextDialog("Yes")
                    fMain.Close()
                    ' Close disposed the form, so this test needs no Dispose call.
                    Assert.True(fMain.IsDisposed)
                End Sub)
    End Sub
End Class
