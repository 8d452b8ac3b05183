''' <summary>
''' The dialog behind New Game. It lists a league's seasons and a season's games, and OK writes
''' the chosen league, season and game IDs and both teams into the _game of the frmMain that owns
''' it. Cancel, or closing the window, writes nothing.
''' </summary>
Public Class FindGameIds
    ''' <summary>
    ''' Sent as the "apikey" header of every request the dialog makes.
    ''' </summary>
    Public Property APIKey() As String
        Get
            Return _APIKey
        End Get
        Set(ByVal value As String)
            _APIKey = value
        End Set
    End Property
    Private _APIKey As String
    ''' <summary>
    ''' The seasons and games of the last answers, in the order lstSeasons and lstGames show them.
    ''' </summary>
    Dim jSeasons As JArray
    Dim jGames As JArray

    Private Sub btnSeasons_Click(sender As Object, e As EventArgs) Handles btnSeasons.Click
        lstGames.Items.Clear()
        lstSeasons.Items.Clear()
        lblMessage.Text = String.Empty
        If String.IsNullOrEmpty(txtLeagueID.Text.Trim) Then
            lblMessage.Text = "Enter a League ID"
            Exit Sub
        End If
        Dim sURL As String = "https://api.pointstreak.com/baseball/league/seasons/[LEAGUEID]/json"
        sURL = sURL.Replace("[LEAGUEID]", txtLeagueID.Text.Trim)
        jSeasons = RequestList(sURL, "$.league.season")
        If jSeasons IsNot Nothing Then
            For Each jSeason As JToken In jSeasons
                lstSeasons.Items.Add(jSeason("name").ToString)
            Next
        End If
    End Sub

    Private Sub lstSeasons_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstSeasons.SelectedIndexChanged
        lstGames.Items.Clear()
        lblMessage.Text = String.Empty
        If lstSeasons.SelectedIndex < 0 Then Exit Sub
        Dim sURL As String = "https://api.pointstreak.com/baseball/season/schedule/[SEASONID]/json"
        sURL = sURL.Replace("[SEASONID]", jSeasons(lstSeasons.SelectedIndex)("seasonid").ToString)
        jGames = RequestList(sURL, "$.schedule.game")
        If jGames IsNot Nothing Then
            For Each jGame As JToken In jGames
                lstGames.Items.Add(jGame("gamedate").ToString & "  " & jGame("awayteam").ToString & " at " & jGame("hometeam").ToString)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes the seven values of the chosen game into the owner's _game and closes. Without a
    ''' chosen game the dialog stays open and writes nothing.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If lstSeasons.SelectedIndex < 0 OrElse lstGames.SelectedIndex < 0 Then
            lblMessage.Text = "Choose a season and a game"
            Exit Sub
        End If
        Dim jGame As JToken = jGames(lstGames.SelectedIndex)
        Dim fMain As frmMain = CType(Me.Owner, frmMain)
        fMain._game.leagueID = txtLeagueID.Text.Trim
        fMain._game.seasonID = jSeasons(lstSeasons.SelectedIndex)("seasonid").ToString
        fMain._game.gameID = jGame("gameid").ToString
        fMain._game.hometeam.teamlinkid = jGame("homelinkid").ToString
        fMain._game.hometeam.teamname = jGame("hometeam").ToString
        fMain._game.awayteam.teamlinkid = jGame("awaylinkid").ToString
        fMain._game.awayteam.teamname = jGame("awayteam").ToString
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' GET with the apikey header. Returns the list at sPath of the answer, or Nothing when the
    ''' request fails or the answer holds no such list; the reason is shown in lblMessage.
    ''' </summary>
    Private Function RequestList(sURL As String, sPath As String) As JArray
        Dim jList As JArray = Nothing
        ' POINTSTREAK_API_URL, when set, takes the place of the API's address, as in frmMain.
        If Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("POINTSTREAK_API_URL")) Then sURL = sURL.Replace("https://api.pointstreak.com", Environment.GetEnvironmentVariable("POINTSTREAK_API_URL").TrimEnd("/"c))
        Try
            Dim wc As New WebClient
            wc.Encoding = System.Text.Encoding.UTF8
            wc.Headers.Add("apikey", APIKey)
            jList = JObject.Parse(wc.DownloadString(sURL)).SelectToken(sPath)
            If jList Is Nothing Then lblMessage.Text = "Nothing found"
        Catch ex As Exception
            lblMessage.Text = "Error sending web request: " & ex.Message
        End Try
        Return jList
    End Function
End Class
