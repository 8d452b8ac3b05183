' A stand-in for the PointStreak web API (https://api.pointstreak.com), which no machine here can
' reach. It answers, on 127.0.0.1, the GET requests that frmMain and FindGameIds send, in the JSON
' shapes they read, building each answer from the records of its data file.
''' <summary>
''' Serves the roster, season stats, box score, league seasons and season schedule paths. The data
''' file is read again on every request, so an edit shows in the next answer. A missing or wrong
''' apikey header gets 401, an unknown path or ID 404.
''' </summary>
Public Class PointStreakApi
    Private _listener As New HttpListener
    Private _sKey As String
    Private _sDataPath As String

    Public Sub New(iPort As Integer, sKey As String, sDataPath As String)
        _listener.Prefixes.Add("http://127.0.0.1:" & iPort.ToString & "/")
        _sKey = sKey
        _sDataPath = sDataPath
    End Sub

    ''' <summary>
    ''' Starts listening and answers the requests one at a time on a background thread.
    ''' </summary>
    Public Sub Start()
        _listener.Start()
        Dim tServe As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        tServe.Start()
    End Sub

    Public Sub [Stop]()
        _listener.Close()
    End Sub

    Private Sub Serve()
        Do While _listener.IsListening
            Dim ctxRequest As HttpListenerContext
            Try
                ctxRequest = _listener.GetContext()
            Catch
                Exit Do
            End Try
            Dim iStatus As Integer
            Dim sBody As String
            Try
                sBody = Answer(ctxRequest.Request.Url.AbsolutePath, ctxRequest.Request.Headers("apikey"), iStatus)
            Catch ex As Exception
                iStatus = 500
                sBody = "{""error"": " & New JValue(ex.Message).ToString & "}"
            End Try
            Dim bBody() As Byte = System.Text.Encoding.UTF8.GetBytes(sBody)
            ctxRequest.Response.StatusCode = iStatus
            ctxRequest.Response.ContentType = "application/json; charset=utf-8"
            ctxRequest.Response.OutputStream.Write(bBody, 0, bBody.Length)
            ctxRequest.Response.Close()
        Loop
    End Sub

    ''' <summary>
    ''' The answer to one GET of sPath with the apikey header sKey; iStatus gets its status.
    ''' </summary>
    Public Function Answer(sPath As String, sKey As String, ByRef iStatus As Integer) As String
        If sKey <> _sKey Then
            iStatus = 401
            Return "{""error"": ""invalid apikey""}"
        End If
        Dim jData As JObject = JObject.Parse(File.ReadAllText(_sDataPath))
        Dim sParts() As String = sPath.Trim("/"c).Split("/"c)
        Dim jAnswer As JObject = Nothing
        If sParts(0) = "baseball" AndAlso sParts(sParts.Length - 1) = "json" Then
            Select Case String.Join("/", sParts.Skip(1).Take(2)) & "/" & sParts.Length.ToString
                Case "team/roster/6" : jAnswer = Roster(jData, sParts(3), sParts(4))
                Case "team/stats/6" : jAnswer = Stats(jData, sParts(3), sParts(4))
                Case "game/boxscore/5" : jAnswer = Boxscore(jData, sParts(3))
                Case "league/seasons/5" : jAnswer = Seasons(jData, sParts(3))
                Case "season/schedule/5" : jAnswer = Schedule(jData, sParts(3))
            End Select
        End If
        If jAnswer Is Nothing Then
            iStatus = 404
            Return "{""error"": ""not found""}"
        End If
        iStatus = 200
        Return jAnswer.ToString
    End Function

    ''' <summary>
    ''' $.league.player: the team's players with their roster fields.
    ''' </summary>
    Private Function Roster(jData As JObject, sTeam As String, sSeason As String) As JObject
        If Not TeamInSeason(jData, sTeam, sSeason) Then Return Nothing
        Dim jPlayers As New JArray
        For Each jPlayer As JObject In jData("players").Where(Function(j) j("teamlinkid").ToString = sTeam)
            Dim jEntry As JObject = jPlayer.DeepClone()
            jEntry.Remove("teamlinkid")
            jEntry.Remove("batting")
            jEntry.Remove("pitching")
            jPlayers.Add(jEntry)
        Next
        Return Nest("league", "player", jPlayers)
    End Function

    ''' <summary>
    ''' $.stats.pitching.player and $.stats.batting.player: the IDs and season line of each of the
    ''' team's players that has one.
    ''' </summary>
    Private Function Stats(jData As JObject, sTeam As String, sSeason As String) As JObject
        If Not TeamInSeason(jData, sTeam, sSeason) Then Return Nothing
        Dim jStats As New JObject
        For Each sLine As String In {"pitching", "batting"}
            Dim jPlayers As New JArray
            For Each jPlayer As JObject In jData("players").Where(Function(j) j("teamlinkid").ToString = sTeam AndAlso j(sLine) IsNot Nothing)
                Dim jEntry As New JObject(New JProperty("playerlinkid", jPlayer("playerlinkid")), New JProperty("playerid", jPlayer("playerid")))
                jEntry.Merge(jPlayer(sLine))
                jPlayers.Add(jEntry)
            Next
            jStats(sLine) = New JObject(New JProperty("player", jPlayers))
        Next
        Return New JObject(New JProperty("stats", jStats))
    End Function

    ''' <summary>
    ''' $.boxscore of one game. A side's score and runs are the sum of its players' game runs, its
    ''' hits the sum of their game hits; its errors stand on the game record. A side with no batting
    ''' lines yet, as before the game starts, has its lineup alone: no score, innings or game lines.
    ''' </summary>
    Private Function Boxscore(jData As JObject, sGame As String) As JObject
        Dim jGame As JObject = jData("games").FirstOrDefault(Function(j) j("gameid").ToString = sGame)
        If jGame Is Nothing Then Return Nothing
        Dim jScore As New JObject
        Dim jInnings As New JObject
        Dim jLineup As New JObject
        Dim jBatting As New JObject
        Dim jPitching As New JObject
        For Each sSide As String In {"home", "away"}
            Dim jSide As JObject = jGame(sSide)
            jLineup(sSide) = New JObject(New JProperty("order", New JArray(jSide("lineup").Select(Function(j) New JObject(New JProperty("player", j))))))
            If jSide("batting") Is Nothing Then Continue For
            Dim iRuns As Integer = jSide("batting").Sum(Function(j) CInt(j("runs").ToString))
            Dim iHits As Integer = jSide("batting").Sum(Function(j) CInt(j("hits").ToString))
            jScore(sSide & "score") = iRuns.ToString
            jInnings(sSide) = New JObject(New JProperty("runs", iRuns.ToString), New JProperty("hits", iHits.ToString), New JProperty("errors", jSide("errors")))
            jBatting(sSide) = New JObject(New JProperty("player", jSide("batting")))
            jPitching(sSide) = New JObject(New JProperty("player", jSide("pitching")))
        Next
        Return New JObject(New JProperty("boxscore", New JObject(New JProperty("score", jScore), New JProperty("scoresbyinning", jInnings),
            New JProperty("battinglineup", jLineup), New JProperty("battingstats", jBatting), New JProperty("pitchingstats", jPitching))))
    End Function

    ''' <summary>
    ''' $.league.season: the league's seasons.
    ''' </summary>
    Private Function Seasons(jData As JObject, sLeague As String) As JObject
        If Not jData("leagues").Any(Function(j) j("leagueid").ToString = sLeague) Then Return Nothing
        Dim jSeasons As New JArray
        For Each jSeason As JObject In jData("seasons").Where(Function(j) j("leagueid").ToString = sLeague)
            jSeasons.Add(New JObject(New JProperty("seasonid", jSeason("seasonid")), New JProperty("name", jSeason("name"))))
        Next
        Return Nest("league", "season", jSeasons)
    End Function

    ''' <summary>
    ''' $.schedule.game: the season's games with both teams' link IDs and names.
    ''' </summary>
    Private Function Schedule(jData As JObject, sSeason As String) As JObject
        If Not jData("seasons").Any(Function(j) j("seasonid").ToString = sSeason) Then Return Nothing
        Dim jGames As New JArray
        For Each jGame As JObject In jData("games").Where(Function(j) j("seasonid").ToString = sSeason)
            Dim jEntry As New JObject(New JProperty("gameid", jGame("gameid")), New JProperty("gamedate", jGame("gamedate")))
            For Each sSide As String In {"home", "away"}
                Dim sTeam As String = jGame(sSide)("teamlinkid").ToString
                jEntry(sSide & "linkid") = sTeam
                jEntry(sSide & "team") = jData("teams").FirstOrDefault(Function(j) j("teamlinkid").ToString = sTeam)("teamname")
            Next
            jGames.Add(jEntry)
        Next
        Return Nest("schedule", "game", jGames)
    End Function

    ''' <summary>
    ''' True when the data holds the team in that season.
    ''' </summary>
    Private Function TeamInSeason(jData As JObject, sTeam As String, sSeason As String) As Boolean
        Return jData("teams").Any(Function(j) j("teamlinkid").ToString = sTeam AndAlso j("seasonid").ToString = sSeason)
    End Function

    ''' <summary>
    ''' {sOuter: {sInner: jList}}
    ''' </summary>
    Private Function Nest(sOuter As String, sInner As String, jList As JArray) As JObject
        Return New JObject(New JProperty(sOuter, New JObject(New JProperty(sInner, jList))))
    End Function
End Class
