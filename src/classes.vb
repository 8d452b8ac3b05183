' Holds the state of one baseball game as plain objects, with every figure kept as a String
' exactly as it is assigned. A game owns two team objects. Each team holds a roster list and a
' batting-order list of player objects. Each player carries four stat objects: season pitching,
' season batting, game batting and game pitching. clsSettings keeps the key and the game, season,
' league and team identifiers apart from the game. clsLog appends finished text lines to a file.
' Apart from clsLog.AddMSG, the members only store and return values, so nothing here parses,
' checks or computes a figure.
Imports Newtonsoft.Json
''' <summary>
''' A team's name, totals and two player lists. The lists are created when the field is declared, so
''' a new team starts with both lists empty rather than Nothing. Because player is a class, adding
''' the same player object to players and battingorder shares it, and a change made through one list
''' shows in the other.
''' </summary>
<Serializable()> Public Class team
#Region "Private Variables"
    ''' <summary>
    ''' Every backing field is a String and starts as Nothing until its property is set; no default
    ''' such as "0" is supplied.
    ''' </summary>
    Private _teamname As String
    Private _shortname As String
    ''' <summary>
    ''' Because score, runs, hits and errors are text, comparing two teams' values as strings goes
    ''' by characters, not by number: "10" sorts before "9" because "1" comes before "9". Parse the
    ''' values before comparing or adding them.
    ''' </summary>
    Private _score As String
    Private _runs As String
    Private _hits As String
    Private _errors As String
    ''' <summary>
    ''' The team's own identifier. clsSettings holds HomeTeamLinkID and AwayTeamLinkID as separate
    ''' copies, and nothing in these classes keeps them in step with this value.
    ''' </summary>
    Private _teamlinkid As String
#End Region

#Region "Properties"
    ''' <summary>
    ''' Holds a list of all players on the roster
    ''' </summary>
    ''' <remarks></remarks>
    Public players As New List(Of player)

    ''' <summary>
    ''' Placeholder list for the batting order and field positions of players in the game
    ''' </summary>
    ''' <remarks></remarks>
    Public battingorder As New List(Of player)

    ''' <summary>
    ''' Specifies the team location and nickname
    ''' </summary>
    ''' <remarks></remarks>
    Public Property teamname() As String
        Get
            Return _teamname
        End Get
        Set(ByVal value As String)
            ' The setter stores the value exactly as given, with no trimming or checking, so
            ' Nothing or an empty string is kept.
            _teamname = value
        End Set
    End Property

    ''' <summary>
    ''' Specifies the short name of the team (generally uses three letters)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property shortname() As String
        Get
            Return _shortname
        End Get
        Set(ByVal value As String)
            _shortname = value
        End Set
    End Property

    ''' <summary>
    ''' The current score of the game
    ''' </summary>
    ''' <remarks></remarks>
    Public Property score() As String
        Get
            ' score and runs have separate backing fields, so setting one never changes the other;
            ' code that treats them as the same total has to set both.
            Return _score
        End Get
        Set(ByVal value As String)
            _score = value
        End Set
    End Property

    ''' <summary>
    ''' The total runs scored in the game
    ''' </summary>
    ''' <remarks></remarks>
    Public Property runs() As String
        Get
            Return _runs
        End Get
        Set(ByVal value As String)
            _runs = value
        End Set
    End Property

    ''' <summary>
    ''' The total hits scored in the game
    ''' </summary>
    ''' <remarks></remarks>
    Public Property hits() As String
        Get
            Return _hits
        End Get
        Set(ByVal value As String)
            _hits = value
        End Set
    End Property

    ''' <summary>
    ''' The total errors committed during the game
    ''' </summary>
    ''' <remarks></remarks>
    Public Property errors() As String
        Get
            Return _errors
        End Get
        Set(ByVal value As String)
            _errors = value
        End Set
    End Property

    ''' <summary>
    ''' A unique identifier for the team
    ''' </summary>
    ''' <remarks></remarks>
    Public Property teamlinkid() As String
        Get
            Return _teamlinkid
        End Get
        Set(ByVal value As String)
            _teamlinkid = value
        End Set
    End Property
#End Region
End Class
''' <summary>
''' One person on a roster, with identity, handedness and game-status fields and four stat objects.
''' The stat objects are created when the field is declared, so each is present but empty on a new
''' player.
''' </summary>
<Serializable()> Public Class player
    Public Property playerlinkid() As String
        Get
            Return _playerlinkid
        End Get
        Set(ByVal value As String)
            _playerlinkid = value
        End Set
    End Property
    Public Property playerid() As String
        Get
            Return _playerid
        End Get
        Set(ByVal value As String)
            _playerid = value
        End Set
    End Property
    Public Property position() As String
        Get
            Return _position
        End Get
        Set(ByVal value As String)
            _position = value
        End Set
    End Property
    Public Property jersey() As String
        Get
            Return _jersey
        End Get
        Set(ByVal value As String)
            _jersey = value
        End Set
    End Property
    ''' <summary>
    ''' playername, fname, lname and rostername are stored separately. Setting fname or lname does
    ''' not rebuild playername, so each field has to be set on its own.
    ''' </summary>
    Public Property playername() As String
        Get
            Return _playername
        End Get
        Set(ByVal value As String)
            _playername = value
        End Set
    End Property
    Public Property fname() As String
        Get
            Return _fname
        End Get
        Set(ByVal value As String)
            _fname = value
        End Set
    End Property
    Public Property lname() As String
        Get
            Return _lname
        End Get
        Set(ByVal value As String)
            _lname = value
        End Set
    End Property
    Public Property bats() As String
        Get
            Return _bats
        End Get
        Set(ByVal value As String)
            _bats = value
        End Set
    End Property
    Public Property throws() As String
        Get
            Return _throws
        End Get
        Set(ByVal value As String)
            _throws = value
        End Set
    End Property
    Public Property hometown() As String
        Get
            Return _hometown
        End Get
        Set(ByVal value As String)
            _hometown = value
        End Set
    End Property
    Public Property rostername() As String
        Get
            Return _rostername
        End Get
        Set(ByVal value As String)
            _rostername = value
        End Set
    End Property
    ''' <summary>
    ''' The batting slot is held as text. Sorting players by it as a string puts "10" before "2",
    ''' because the first characters "1" and "2" are compared. Convert it to a number before
    ''' ordering a lineup by it.
    ''' </summary>
    Public Property batorder() As String
        Get
            Return _batorder
        End Get
        Set(ByVal value As String)
            _batorder = value
        End Set
    End Property
    ''' <summary>
    ''' Whether the player is in the game is held as a String, not a Boolean, so any test on it has
    ''' to compare text such as the exact value the caller stores.
    ''' </summary>
    Public Property ingame() As String
        Get
            Return _ingame
        End Get
        Set(ByVal value As String)
            _ingame = value
        End Set
    End Property
    Private _playerlinkid As String
    Private _playerid As String
    Private _position As String
    Private _jersey As String
    Private _playername As String
    Private _fname As String
    Private _lname As String
    Private _bats As String
    Private _throws As String
    Private _hometown As String
    Private _rostername As String
    Private _batorder As String
    Private _ingame As String
    ''' <summary>
    ''' Season pitching figures use the pitching class. Unlike gamepitching, that class has
    ''' season-only totals such as wins, saves and starts.
    ''' </summary>
    Public seasonpitching As New pitching
    Public seasonbatting As New seasonbatting
    ''' <summary>
    ''' Game figures are kept apart from season figures, so updating a game line never changes the
    ''' season objects above. Any combining of the two is left to the caller.
    ''' </summary>
    Public gamebatting As New gamebatting
    Public gamepitching As New gamepitching
End Class
''' <summary>
''' Season pitching totals for one player. The empty constructor leaves every field Nothing, so a
''' caller reading a figure that was never set gets Nothing, not zero.
''' </summary>
<Serializable()> Public Class pitching
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Innings pitched are kept as the text assigned, so a value with a decimal part is stored as
    ''' is and is not converted or rounded.
    ''' </summary>
    Public Property ip() As String
        Get
            Return _ip
        End Get
        Set(ByVal value As String)
            _ip = value
        End Set
    End Property
    Public Property runs() As String
        Get
            Return _runs
        End Get
        Set(ByVal value As String)
            _runs = value
        End Set
    End Property
    Public Property er() As String
        Get
            Return _er
        End Get
        Set(ByVal value As String)
            _er = value
        End Set
    End Property
    Public Property hits() As String
        Get
            Return _hits
        End Get
        Set(ByVal value As String)
            _hits = value
        End Set
    End Property
    Public Property bb() As String
        Get
            Return _bb
        End Get
        Set(ByVal value As String)
            _bb = value
        End Set
    End Property
    Public Property so() As String
        Get
            Return _so
        End Get
        Set(ByVal value As String)
            _so = value
        End Set
    End Property
    ''' <summary>
    ''' era is a stored value, not derived from er and ip. Changing er or ip leaves era unchanged
    ''' until it is set again.
    ''' </summary>
    Public Property era() As String
        Get
            Return _era
        End Get
        Set(ByVal value As String)
            _era = value
        End Set
    End Property
    Public Property wins() As String
        Get
            Return _wins
        End Get
        Set(ByVal value As String)
            _wins = value
        End Set
    End Property
    Public Property losses() As String
        Get
            Return _losses
        End Get
        Set(ByVal value As String)
            _losses = value
        End Set
    End Property
    Public Property bf() As String
        Get
            Return _bf
        End Get
        Set(ByVal value As String)
            _bf = value
        End Set
    End Property
    Public Property games() As String
        Get
            Return _games
        End Get
        Set(ByVal value As String)
            _games = value
        End Set
    End Property
    Public Property gs() As String
        Get
            Return _gs
        End Get
        Set(ByVal value As String)
            _gs = value
        End Set
    End Property
    Public Property cg() As String
        Get
            Return _cg
        End Get
        Set(ByVal value As String)
            _cg = value
        End Set
    End Property
    Public Property cgl() As String
        Get
            Return _cgl
        End Get
        Set(ByVal value As String)
            _cgl = value
        End Set
    End Property
    Public Property sho() As String
        Get
            Return _sho
        End Get
        Set(ByVal value As String)
            _sho = value
        End Set
    End Property
    Public Property sv() As String
        Get
            Return _sv
        End Get
        Set(ByVal value As String)
            _sv = value
        End Set
    End Property
    Public Property bsv() As String
        Get
            Return _bsv
        End Get
        Set(ByVal value As String)
            _bsv = value
        End Set
    End Property
    ''' <summary>
    ''' The three opponent rates are stored the same way as era: set directly and never recomputed
    ''' from hits, bb or bf.
    ''' </summary>
    Public Property oobp() As String
        Get
            Return _oobp
        End Get
        Set(ByVal value As String)
            _oobp = value
        End Set
    End Property
    Public Property oslg() As String
        Get
            Return _oslg
        End Get
        Set(ByVal value As String)
            _oslg = value
        End Set
    End Property
    Public Property oavg() As String
        Get
            Return _oavg
        End Get
        Set(ByVal value As String)
            _oavg = value
        End Set
    End Property
    Private _ip As String
    Private _runs As String
    Private _er As String
    Private _hits As String
    Private _bb As String
    Private _so As String
    Private _era As String
    Private _wins As String
    Private _losses As String
    Private _bf As String
    Private _games As String
    Private _gs As String
    Private _cg As String
    Private _cgl As String
    Private _sho As String
    Private _sv As String
    Private _bsv As String
    Private _oobp As String
    Private _oslg As String
    Private _oavg As String
End Class

''' <summary>
''' Settings for the game being followed: the key plus identifiers and names for the game, season,
''' league and both teams. Only the key gets a value in the constructor. Every other property stays
''' Nothing until it is assigned.
''' </summary>
<Serializable()> Public Class clsSettings
    Public Sub New()
        ' The key is filled in at construction, so apikey is never Nothing on a new instance
        ' unless it is later set to Nothing.
        _key = "YOUR_API_KEY"
    End Sub
    Public Property apikey() As String
        Get
            Return _key
        End Get
        Set(ByVal value As String)
            _key = value
        End Set
    End Property
    ''' <summary>
    ''' gameID, seasonID and leagueID duplicate the same-named properties on game. These classes do
    ''' not copy one into the other, so both have to be set.
    ''' </summary>
    Public Property gameID() As String
        Get
            Return _gameID
        End Get
        Set(ByVal value As String)
            _gameID = value
        End Set
    End Property
    Public Property seasonID() As String
        Get
            Return _seasonID
        End Get
        Set(ByVal value As String)
            _seasonID = value
        End Set
    End Property
    Public Property leagueID() As String
        Get
            Return _leagueID
        End Get
        Set(ByVal value As String)
            _leagueID = value
        End Set
    End Property
    ''' <summary>
    ''' The home and away team names and link IDs here are separate from the team objects on game,
    ''' so renaming a team there does not change these values.
    ''' </summary>
    Public Property HomeTeamLinkID() As String
        Get
            Return _HomeTeamLinkID
        End Get
        Set(ByVal value As String)
            _HomeTeamLinkID = value
        End Set
    End Property
    Public Property HomeTeamName() As String
        Get
            Return _HomeTeamName
        End Get
        Set(ByVal value As String)
            _HomeTeamName = value
        End Set
    End Property
    Public Property AwayTeamLinkID() As String
        Get
            Return _AwayTeamLinkID
        End Get
        Set(ByVal value As String)
            _AwayTeamLinkID = value
        End Set
    End Property
    Public Property AwayTeamName() As String
        Get
            Return _AwayTeamName
        End Get
        Set(ByVal value As String)
            _AwayTeamName = value
        End Set
    End Property
        Private _key As String
        Private _gameID As String
        Private _seasonID As String
        Private _leagueID As String
        Private _HomeTeamLinkID As String
        Private _HomeTeamName As String
        Private _AwayTeamLinkID As String
        Private _AwayTeamName As String
End Class

''' <summary>
''' One player's season batting figures, held as text in the form they are assigned, like
''' pitching.
''' </summary>
<Serializable()> Public Class seasonbatting
    ''' <summary>
    ''' ab, hits, bb, hp and sf are kept as separate text values. The rates obp, slg and avg at the
    ''' end are stored alongside them, not computed from them.
    ''' </summary>
    Public Property ab() As String
        Get
            Return _ab
        End Get
        Set(ByVal value As String)
            _ab = value
        End Set
    End Property
    Public Property runs() As String
        Get
            Return _runs
        End Get
        Set(ByVal value As String)
            _runs = value
        End Set
    End Property
    Public Property hits() As String
        Get
            Return _hits
        End Get
        Set(ByVal value As String)
            _hits = value
        End Set
    End Property
    Public Property bib() As String
        Get
            Return _bib
        End Get
        Set(ByVal value As String)
            _bib = value
        End Set
    End Property
    Public Property trib() As String
        Get
            Return _trib
        End Get
        Set(ByVal value As String)
            _trib = value
        End Set
    End Property
    Public Property hr() As String
        Get
            Return _hr
        End Get
        Set(ByVal value As String)
            _hr = value
        End Set
    End Property
    Public Property rbi() As String
        Get
            Return _rbi
        End Get
        Set(ByVal value As String)
            _rbi = value
        End Set
    End Property
    Public Property bb() As String
        Get
            Return _bb
        End Get
        Set(ByVal value As String)
            _bb = value
        End Set
    End Property
    Public Property hp() As String
        Get
            Return _hp
        End Get
        Set(ByVal value As String)
            _hp = value
        End Set
    End Property
    Public Property so() As String
        Get
            Return _so
        End Get
        Set(ByVal value As String)
            _so = value
        End Set
    End Property
    Public Property sf() As String
        Get
            Return _sf
        End Get
        Set(ByVal value As String)
            _sf = value
        End Set
    End Property
    Public Property sb() As String
        Get
            Return _sb
        End Get
        Set(ByVal value As String)
            _sb = value
        End Set
    End Property
    Public Property dp() As String
        Get
            Return _dp
        End Get
        Set(ByVal value As String)
            _dp = value
        End Set
    End Property
    ''' <summary>
    ''' obp, slg and avg keep whatever text they are given, and nothing here recalculates them when
    ''' ab, hits or bb change.
    ''' </summary>
    Public Property obp() As String
        Get
            Return _obp
        End Get
        Set(ByVal value As String)
            _obp = value
        End Set
    End Property
    Public Property slg() As String
        Get
            Return _slg
        End Get
        Set(ByVal value As String)
            _slg = value
        End Set
    End Property
    Public Property avg() As String
        Get
            Return _avg
        End Get
        Set(ByVal value As String)
            _avg = value
        End Set
    End Property
    Private _ab As String
    Private _runs As String
    Private _hits As String
    Private _bib As String
    Private _trib As String
    Private _hr As String
    Private _rbi As String
    Private _bb As String
    Private _hp As String
    Private _so As String
    Private _sf As String
    Private _sb As String
    Private _dp As String
    Private _obp As String
    Private _slg As String
    Private _avg As String
End Class

''' <summary>
''' One player's batting figures in the current game, held as text like pitching.
''' </summary>
<Serializable()> Public Class gamebatting
    ''' <summary>
    ''' Holds only eight figures, a subset of the season batting fields, so game values such as
    ''' doubles or stolen bases have no place here.
    ''' </summary>
    Public Property ab() As String
        Get
            Return _ab
        End Get
        Set(ByVal value As String)
            _ab = value
        End Set
    End Property
    Public Property avg() As String
        Get
            Return _avg
        End Get
        Set(ByVal value As String)
            _avg = value
        End Set
    End Property
    Public Property bb() As String
        Get
            Return _bb
        End Get
        Set(ByVal value As String)
            _bb = value
        End Set
    End Property
    Public Property hits() As String
        Get
            Return _hits
        End Get
        Set(ByVal value As String)
            _hits = value
        End Set
    End Property
    Public Property hr() As String
        Get
            Return _hr
        End Get
        Set(ByVal value As String)
            _hr = value
        End Set
    End Property
    Public Property rbi() As String
        Get
            Return _rbi
        End Get
        Set(ByVal value As String)
            _rbi = value
        End Set
    End Property
    Public Property runs() As String
        Get
            Return _runs
        End Get
        Set(ByVal value As String)
            _runs = value
        End Set
    End Property
    Public Property so() As String
        Get
            Return _so
        End Get
        Set(ByVal value As String)
            _so = value
        End Set
    End Property
    Private _ab As String
    Private _avg As String
    Private _bb As String
    Private _hits As String
    Private _hr As String
    Private _rbi As String
    Private _runs As String
    Private _so As String
End Class

''' <summary>
''' One player's pitching figures in the current game, held as text like pitching.
''' </summary>
<Serializable()> Public Class gamepitching
    Public Property bb() As String
        Get
            Return _bb
        End Get
        Set(ByVal value As String)
            _bb = value
        End Set
    End Property
    ''' <summary>
    ''' earnedruns and er are two separate fields. Setting one leaves the other unchanged, so a
    ''' reader must use the same one the writer filled.
    ''' </summary>
    Public Property earnedruns() As String
        Get
            Return _earnedruns
        End Get
        Set(ByVal value As String)
            _earnedruns = value
        End Set
    End Property
    Public Property er() As String
        Get
            Return _er
        End Get
        Set(ByVal value As String)
            _er = value
        End Set
    End Property
    ''' <summary>
    ''' A game-level era is stored as given, like the season one, and is not derived from er and ip.
    ''' </summary>
    Public Property era() As String
        Get
            Return _era
        End Get
        Set(ByVal value As String)
            _era = value
        End Set
    End Property
    Public Property hits() As String
        Get
            Return _hits
        End Get
        Set(ByVal value As String)
            _hits = value
        End Set
    End Property
    Public Property ip() As String
        Get
            Return _ip
        End Get
        Set(ByVal value As String)
            _ip = value
        End Set
    End Property
    Public Property runs() As String
        Get
            Return _runs
        End Get
        Set(ByVal value As String)
            _runs = value
        End Set
    End Property
    Public Property so() As String
        Get
            Return _so
        End Get
        Set(ByVal value As String)
            _so = value
        End Set
    End Property
    Private _bb As String
    Private _earnedruns As String
    Private _er As String
    Private _era As String
    Private _hits As String
    Private _ip As String
    Private _runs As String
    Private _so As String
End Class

''' <summary>
''' The one game being followed: its IDs and both teams. The teams are created with the game, so
''' they are never Nothing on a new instance. ExportGameXML writes the whole object with
''' XmlSerializer.
''' </summary>
<Serializable()> Public Class game
    ''' <summary>
    ''' The home team, with its roster, batting order and game totals
    ''' </summary>
    Public hometeam As New team

    ''' <summary>
    ''' The away team, with its roster, batting order and game totals
    ''' </summary>
    Public awayteam As New team

    ''' <summary>
    ''' The game's identifiers are set from outside. The two teams above exist from construction,
    ''' but these three values are Nothing until assigned.
    ''' </summary>
    Public Property gameID() As String
        Get
            Return _gameID
        End Get
        Set(ByVal value As String)
            _gameID = value
        End Set
    End Property
    Public Property leagueID() As String
        Get
            Return _leagueID
        End Get
        Set(ByVal value As String)
            _leagueID = value
        End Set
    End Property
    Public Property seasonID() As String
        Get
            Return _seasonID
        End Get
        Set(ByVal value As String)
            _seasonID = value
        End Set
    End Property
    Private _gameID As String
    Private _leagueID As String
    Private _seasonID As String
End Class

''' <summary>
''' The permanent log: every line that AddLogMessage shows is appended to the file at LogLoc.
''' </summary>
<Serializable()> Public Class clsLog
    ''' <summary>
    ''' The full path of the log file. Its folder must exist before the first line is added.
    ''' </summary>
    Public Property LogLoc() As String
        Get
            ' The path is read on each AddMSG call, so changing LogLoc redirects later lines to
            ' the new file without moving earlier ones.
            Return _LogLoc
        End Get
        Set(ByVal value As String)
            _LogLoc = value
        End Set
    End Property
    Private _LogLoc As String

    ''' <summary>
    ''' Appends one finished line to the log file. The line already carries its [NOTE ] or [ERROR]
    ''' mark, so IsError adds nothing to it.
    ''' </summary>
    Public Sub AddMSG(sMSG As String, IsError As Boolean)
        ' File.AppendAllText creates the file if it is missing and otherwise adds to its end. Each
        ' call adds Environment.NewLine so every message lands on its own line. If LogLoc is
        ' Nothing or empty, the call throws instead of writing.
        File.AppendAllText(LogLoc, sMSG & Environment.NewLine)
    End Sub
End Class
