''' <summary>
''' The live fetch and the Find Game IDs dialog, against the stand-in API.
''' </summary>
Public Class FetchTests
    Implements IClassFixture(Of ApiFixture)
    Private ReadOnly api As ApiFixture

    Public Sub New(fixture As ApiFixture)
        api = fixture
        api.ResetData()
    End Sub

    ''' <summary>
    ''' Single throws when no player or more than one player has this playerid, so each lookup also
    ''' checks that the ID is not duplicated.
    ''' </summary>
    Private Function Player(tTeam As team, sPlayerID As String) As player
        Return tTeam.players.Single(Function(p) p.playerid = sPlayerID)
    End Function

    ''' <summary>
    ''' True when any lstLog line contains "[ERROR]".
    ''' </summary>
    Private Function LogHasError(fMain As frmMain) As Boolean
        Return fMain.lstLog.Items.Cast(Of String).Any(Function(s) s.Contains("[ERROR]"))
    End Function

    ''' <summary>
    ''' RunOnUI empties the program folder first, so the export file can only appear through this
    ''' run's fetch; PumpUntil lets the timers run until it does.
    ''' </summary>
    <Fact()> Public Sub FirstFetchExportsBothTeamsWithFiguresOrderAndScores()
        RunOnUI(Sub()
                    SaveSettings("test-key", "77", "2026", "3001", "501", "502")
                    Dim fMain As frmMain = OpenMain()
                    fMain.btnStartStop.PerformClick()
                    Assert.True(PumpUntil(Function() File.Exists(Path.Combine(sAppFolder, "PS_BSE_Export.xml"))))
                    fMain.btnStartStop.PerformClick()
                    Assert.False(LogHasError(fMain))
                    Dim xGame As XElement = XDocument.Load(Path.Combine(sAppFolder, "PS_BSE_Export.xml")).Root
                    Dim xHome As XElement = xGame.Element("hometeam")
                    Dim xAway As XElement = xGame.Element("awayteam")
                    Assert.Equal({"2", "2", "4", "1"}, {"score", "runs", "hits", "errors"}.Select(Function(s) xHome.Element(s).Value))
                    Assert.Equal({"1", "1", "3", "0"}, {"score", "runs", "hits", "errors"}.Select(Function(s) xAway.Element(s).Value))
                    Assert.Equal(5, xHome.Element("players").Elements.Count)
                    Assert.Equal(4, xAway.Element("players").Elements.Count)
                    ' One player is checked against three answers: the roster gives the name in
                    ' rostername ("[14]Dale Moss"), the stats path gives seasonbatting and the box
                    ' score gives batorder, ingame and gamebatting.
                    Dim xMoss As XElement = xHome.Element("players").Elements.Single(Function(x) x.Element("playerid").Value = "14")
                    Assert.Equal("[14]Dale Moss", xMoss.Element("rostername").Value)
                    Assert.Equal({"2", "1"}, {xMoss.Element("batorder").Value, xMoss.Element("ingame").Value})
                    Assert.Equal(".264", xMoss.Element("seasonbatting").Element("avg").Value)
                    Assert.Equal("1", xMoss.Element("gamebatting").Element("hr").Value)
                    ' An away player shows that season and game pitching lines arrive together
                    ' with an ingame of "0".
                    Dim xQuade As XElement = xAway.Element("players").Elements.Single(Function(x) x.Element("playerid").Value = "21")
                    Assert.Equal("0", xQuade.Element("ingame").Value)
                    Assert.Equal("3.44", xQuade.Element("seasonpitching").Element("era").Value)
                    Assert.Equal("2", xQuade.Element("gamepitching").Element("earnedruns").Value)
                    fMain.Dispose()
                End Sub)
    End Sub

    <Fact()> Public Sub BoxScoreBeforeTheGameStartsLogsTheMissingScoreExportsAndKeepsFetching()
        RunOnUI(Sub()
                    SaveSettings("test-key", "77", "2026", "3001", "501", "502")
                    ' String.Replace renames every match, and the pattern includes the array
                    ' bracket, so the game sides lose their batting arrays. The box score then
                    ' answers with lineups only.
                    api.EditData("""batting"": [", """battingLater"": [")
                    Dim fMain As frmMain = OpenMain()
                    fMain.btnStartStop.PerformClick()
                    Assert.True(PumpUntil(Function() File.Exists(Path.Combine(sAppFolder, "PS_BSE_Export.xml"))))
                    ' After the error the fetch timer is still on, and the export has already been
                    ' written.
                    Assert.True(fMain.tmrFetch.Enabled)
                    fMain.btnStartStop.PerformClick()
                    Assert.True(LogHasError(fMain))
                    Dim xHome As XElement = XDocument.Load(Path.Combine(sAppFolder, "PS_BSE_Export.xml")).Root.Element("hometeam")
                    Assert.Null(xHome.Element("score"))
                    ' batorder still arrives from the lineup even though the side has no score.
                    Assert.Equal("1", xHome.Element("players").Elements.Single(Function(x) x.Element("playerid").Value = "13").Element("batorder").Value)
                    fMain.Dispose()
                End Sub)
    End Sub

    ''' <summary>
    ''' The order matters. The stats path creates the five players with figures but no names, and
    ''' the roster call that follows must fill in those same five rather than add more.
    ''' </summary>
    <Fact()> Public Sub RosterFetchesMatchOnPlayerIdAndAddNoDuplicate()
        RunOnUI(Sub()
                    SaveSettings("test-key", "77", "2026", "3001", "501", "502")
                    Dim fMain As frmMain = OpenMain()
                    ' Season stats first: the players come in with figures and no names.
                    fMain.TEST_HRosterStats.PerformClick()
                    Assert.Equal(5, fMain._game.hometeam.players.Count)
                    Assert.Null(Player(fMain._game.hometeam, "12").lname)
                    fMain.TEST_HomeRoster.PerformClick()
                    Assert.Equal(5, fMain._game.hometeam.players.Count)
                    Assert.Equal("Okafor", Player(fMain._game.hometeam, "12").lname)
                    Assert.Equal(".307", Player(fMain._game.hometeam, "12").seasonbatting.avg)
                    ' The edit keeps playerid 12 but changes the link ID, position, jersey and
                    ' last name. The form updates the fields shown below, rebuilds rostername,
                    ' keeps the first playerlinkid "9002" and leaves the count at 5.
                    api.EditData("""playerlinkid"": ""9002"", ""playerid"": ""12"", ""position"": ""C"", ""jersey"": ""7"", ""fname"": ""Ben"", ""lname"": ""Okafor""",
                                 """playerlinkid"": ""9092"", ""playerid"": ""12"", ""position"": ""1B"", ""jersey"": ""70"", ""fname"": ""Ben"", ""lname"": ""Okafor-Ruiz""")
                    fMain.TEST_HomeRoster.PerformClick()
                    Assert.Equal(5, fMain._game.hometeam.players.Count)
                    Dim pBen As player = Player(fMain._game.hometeam, "12")
                    Assert.Equal({"1B", "70", "Okafor-Ruiz", "[12]Ben Okafor-Ruiz", "9002"}, {pBen.position, pBen.jersey, pBen.lname, pBen.rostername, pBen.playerlinkid})
                    fMain.Dispose()
                End Sub)
    End Sub

    <Fact()> Public Sub BoxScoreDropsUnknownPlayersSkipsBadLinesAndDoesNotExport()
        RunOnUI(Sub()
                    SaveSettings("test-key", "77", "2026", "3001", "501", "502")
                    ' This adds a game batting line for playerlinkid 9999, which is on no roster,
                    ' ahead of 9003's line. It has 2 hits and 0 runs.
                    api.EditData("{""playerlinkid"": ""9003"", ""ab"": ""4""", "{""playerlinkid"": ""9999"", ""ab"": ""5"", ""avg"": "".400"", ""bb"": ""0"", ""hits"": ""2"", ""hr"": ""0"", ""rbi"": ""0"", ""runs"": ""0"", ""so"": ""0""}, {""playerlinkid"": ""9003"", ""ab"": ""4""")
                    ' The "so" field is removed from the line that ends this way, and the
                    ' assertions below show it belongs to player 14.
                    api.EditData("""rbi"": ""2"", ""runs"": ""1"", ""so"": ""0""}", """rbi"": ""2"", ""runs"": ""1""}")
                    Dim fMain As frmMain = OpenMain()
                    ' Both rosters are loaded first so that box score lines have players to match.
                    ' The unknown 9999 is dropped, and the home count stays 5.
                    fMain.TEST_HomeRoster.PerformClick()
                    fMain.TEST_VRoster.PerformClick()
                    fMain.TEST_BoxScore.PerformClick()
                    Assert.Equal(5, fMain._game.hometeam.players.Count)
                    Assert.DoesNotContain(fMain._game.hometeam.players, Function(p) p.playerlinkid = "9999")
                    Assert.Equal("6", fMain._game.hometeam.hits)
                    Assert.True(LogHasError(fMain))
                    ' The line without "so" leaves player 14 with no game hits, while the lines
                    ' for players 15 and 13 are still read.
                    Assert.Null(Player(fMain._game.hometeam, "14").gamebatting.hits)
                    Assert.Equal("2", Player(fMain._game.hometeam, "15").gamebatting.hits)
                    Assert.Equal("1", Player(fMain._game.hometeam, "13").batorder)
                    ' Only the TEST_ fetch buttons are pressed and Start is never pressed, so the
                    ' export file must not appear in the folder RunOnUI emptied.
                    Assert.False(File.Exists(Path.Combine(sAppFolder, "PS_BSE_Export.xml")))
                    fMain.Dispose()
                End Sub)
    End Sub

    <Fact()> Public Sub WrongKeyLogsErrorsAndLeavesTheGameUnchanged()
        RunOnUI(Sub()
                    SaveSettings("wrong-key", "77", "2026", "3001", "501", "502")
                    Dim fMain As frmMain = OpenMain()
                    fMain.TEST_HomeRoster.PerformClick()
                    fMain.TEST_BoxScore.PerformClick()
                    Assert.Contains(fMain.lstLog.Items.Cast(Of String), Function(s) s.Contains("[ERROR]") AndAlso s.Contains("401"))
                    Assert.EndsWith("[ERROR] Error Getting Roster", fMain.lstLog.Items(fMain.lstLog.Items.Count - 1).ToString)
                    ' Neither the roster fetch nor the box score fetch may change the game after a
                    ' 401.
                    Assert.Empty(fMain._game.hometeam.players)
                    Assert.Null(fMain._game.hometeam.score)
                    fMain.Dispose()
                End Sub)
    End Sub

    <Fact()> Public Sub RosterEntryWithoutAFieldEndsTheListAndKeepsEarlierPlayers()
        RunOnUI(Sub()
                    SaveSettings("test-key", "77", "2026", "3001", "501", "502")
                    ' Removing hometown from the third home player's entry stops the roster at
                    ' that entry. Of five players only 11 and 12 are kept, and an error is logged.
                    api.EditData("""lname"": ""Ibarra"", ""bats"": ""L"", ""throws"": ""R"", ""hometown"": ""Toledo""", """lname"": ""Ibarra"", ""bats"": ""L"", ""throws"": ""R""")
                    Dim fMain As frmMain = OpenMain()
                    fMain.TEST_HomeRoster.PerformClick()
                    Assert.True(LogHasError(fMain))
                    Assert.Equal({"11", "12"}, fMain._game.hometeam.players.Select(Function(p) p.playerid))
                    fMain.Dispose()
                End Sub)
    End Sub

    <Fact()> Public Sub NewGameDialogPutsTheChosenGameIntoTheMainFormAndStarts()
        RunOnUI(Sub()
                    Dim fMain As frmMain = OpenMain()
                    fMain.txtAPIKey.Text = "test-key"
                    ' The starting values differ from any real outcome, so the asserts fail if the
                    ' tick handler never ran.
                    Dim iUnknownSeasons As Integer = -1
                    Dim sUnknownMessage As String = Nothing
                    Dim sWrittenByEmptyOK As String = "not run"
                    Dim tmrDrive As New System.Windows.Forms.Timer With {.Interval = 100}
                    AddHandler tmrDrive.Tick, Sub()
                                                  ' The timer polls every 100 ms until the dialog is
                                                  ' open, then stops so that the steps below run once.
                                                  Dim fFind As FindGameIds = Application.OpenForms.OfType(Of FindGameIds).FirstOrDefault()
                                                  If fFind Is Nothing Then Return
                                                  tmrDrive.Stop()
                                                  fFind.txtLeagueID.Text = "99"
                                                  fFind.btnSeasons.PerformClick()
                                                  iUnknownSeasons = fFind.lstSeasons.Items.Count
                                                  sUnknownMessage = fFind.lblMessage.Text
                                                  ' OK with no season or game chosen must leave the
                                                  ' dialog open and _game.gameID still Nothing.
                                                  fFind.btnOK.PerformClick()
                                                  sWrittenByEmptyOK = fMain._game.gameID
                                                  fFind.txtLeagueID.Text = "77"
                                                  fFind.btnSeasons.PerformClick()
                                                  ' Setting SelectedIndex raises SelectedIndexChanged,
                                                  ' which loads the season's games before lstGames is
                                                  ' set.
                                                  fFind.lstSeasons.SelectedIndex = 0
                                                  fFind.lstGames.SelectedIndex = 0
                                                  ' The next modal dialog with a Yes button is
                                                  ' answered by a timer, so the test does not wait
                                                  ' forever on it.
                                                  AnswerNextDialog("Yes")
                                                  fFind.btnOK.PerformClick()
                                              End Sub
                    tmrDrive.Start()
                    ' The asserts below rely on this click returning only after tmrDrive has
                    ' driven the dialog and it has closed.
                    fMain.btnFindGameID.PerformClick()
                    Assert.Equal(0, iUnknownSeasons)
                    Assert.Contains("404", sUnknownMessage)
                    Assert.Null(sWrittenByEmptyOK)
                    Dim gGame As game = fMain._game
                    Assert.Equal({"77", "2026", "3001", "501", "Harbor Cranes", "502", "Valley Foxes"}, {gGame.leagueID, gGame.seasonID, gGame.gameID, gGame.hometeam.teamlinkid, gGame.hometeam.teamname, gGame.awayteam.teamlinkid, gGame.awayteam.teamname})
                    Assert.Equal({"77", "2026", "3001", "501", "502"}, {fMain.txtLeagueID.Text, fMain.txtSeaonID.Text, fMain.txtGameID.Text, fMain.txtHomeID.Text, fMain.txtAwayID.Text})
                    ' The away team's name also reaches the settings file the program wrote.
                    Assert.Equal("Valley Foxes", ReadSettings().AwayTeamName)
                    Assert.True(fMain.tmrFetch.Enabled)
                    ' The fetch timer is switched off before Dispose so that no further fetch
                    ' starts.
                    fMain.tmrFetch.Enabled = False
                    fMain.Dispose()
                End Sub)
    End Sub
End Class
