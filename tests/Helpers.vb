' The program's files share one folder, so no two tests may run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Shared steps of the tests: each test body runs on its own STA thread, as the forms need, in an
''' emptied program folder.
''' </summary>
Public Module Helpers
    ''' <summary>
    ''' The folder frmMain_Load builds from LocalApplicationData (HOME is a temporary folder).
    ''' </summary>
    Public ReadOnly sAppFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "ObraVia", "PointStreakAPI")

    ''' <summary>
    ''' On a busy machine Mono's WinForms was seen to fail its first XOpenDisplay ("Could not open
    ''' display") unless the process had opened the display once already, so the tests do that.
    ''' </summary>
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (pDisplayName As IntPtr) As IntPtr
    Private pDisplay As IntPtr = IntPtr.Zero

    ''' <summary>
    ''' Empties the program folder, then runs the body on a new STA thread and passes on its
    ''' failure.
    ''' </summary>
    Public Sub RunOnUI(body As Action)
        If pDisplay = IntPtr.Zero Then pDisplay = XOpenDisplay(IntPtr.Zero)
        If Directory.Exists(sAppFolder) Then Directory.Delete(sAppFolder, True)
        Dim exFailure As Exception = Nothing
        Dim tUI As New Thread(Sub()
                                  Try
                                      body()
                                  Catch ex As Exception
                                      exFailure = ex
                                  End Try
                              End Sub)
        tUI.SetApartmentState(ApartmentState.STA)
        tUI.Start()
        tUI.Join()
        If exFailure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(exFailure).Throw()
    End Sub

    ''' <summary>
    ''' Opens the main window as the program does: New, then Show, which runs frmMain_Load.
    ''' </summary>
    Public Function OpenMain() As frmMain
        Dim fMain As New frmMain
        fMain.Show()
        Application.DoEvents()
        Return fMain
    End Function

    ''' <summary>
    ''' Lets the message loop run, timers included, until bDone gives True or iSeconds pass.
    ''' </summary>
    Public Function PumpUntil(bDone As Func(Of Boolean), Optional iSeconds As Integer = 20) As Boolean
        Dim dEnd As DateTime = Now.AddSeconds(iSeconds)
        Do Until bDone()
            If Now > dEnd Then Return False
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Presses the button with this text on whichever dialog opens next, as a user would. The
    ''' returned timer stops once it has answered, and its Tag then holds that dialog's title.
    ''' </summary>
    Public Function AnswerNextDialog(sButton As String) As System.Windows.Forms.Timer
        Dim tmrAnswer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler tmrAnswer.Tick, Sub()
                                       Dim bAnswer As Button = Nothing
                                       For Each fOpen As Form In Application.OpenForms
                                           For Each cControl As Control In fOpen.Controls
                                               If TypeOf cControl Is Button AndAlso cControl.Text = sButton AndAlso fOpen.Modal Then
                                                   bAnswer = cControl
                                                   tmrAnswer.Tag = fOpen.Text
                                               End If
                                           Next
                                       Next
                                       If bAnswer IsNot Nothing Then
                                           tmrAnswer.Stop()
                                           bAnswer.PerformClick()
                                       End If
                                   End Sub
        tmrAnswer.Start()
        Return tmrAnswer
    End Function

    ''' <summary>
    ''' Writes a settings file as Start/Stop would save it.
    ''' </summary>
    Public Sub SaveSettings(sKey As String, sLeague As String, sSeason As String, sGame As String, sHome As String, sAway As String)
        Directory.CreateDirectory(sAppFolder)
        Dim mySettings As New clsSettings With {.apikey = sKey, .leagueID = sLeague, .seasonID = sSeason, .gameID = sGame, .HomeTeamLinkID = sHome, .AwayTeamLinkID = sAway}
        Using sw As New StreamWriter(Path.Combine(sAppFolder, "PointStreakSettings.xml"))
            Dim xs As New XmlSerializer(GetType(clsSettings))
            xs.Serialize(sw, mySettings)
        End Using
    End Sub

    ''' <summary>
    ''' Reads back the settings file the program wrote.
    ''' </summary>
    Public Function ReadSettings() As clsSettings
        Using sr As New StreamReader(Path.Combine(sAppFolder, "PointStreakSettings.xml"))
            Dim xs As New XmlSerializer(GetType(clsSettings))
            Return CType(xs.Deserialize(sr), clsSettings)
        End Using
    End Function
End Module

''' <summary>
''' The stand-in API, started once for a test class on a free loopback port, with the program
''' pointed at it through POINTSTREAK_API_URL. It serves a copy of its data file that tests edit.
''' </summary>
Public Class ApiFixture
    Implements IDisposable
    Public ReadOnly sDataPath As String = Path.GetTempFileName()
    Private ReadOnly api As PointStreakApi

    Public Sub New()
        ResetData()
        Dim tcpFree As New Sockets.TcpListener(IPAddress.Loopback, 0)
        tcpFree.Start()
        Dim iPort As Integer = CType(tcpFree.LocalEndpoint, IPEndPoint).Port
        tcpFree.Stop()
        api = New PointStreakApi(iPort, "test-key", sDataPath)
        api.Start()
        Environment.SetEnvironmentVariable("POINTSTREAK_API_URL", "http://127.0.0.1:" & iPort.ToString)
    End Sub

    ''' <summary>
    ''' Puts the stand-in's own data back, undoing a test's edits.
    ''' </summary>
    Public Sub ResetData()
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data.json"), sDataPath, True)
    End Sub

    ''' <summary>
    ''' Edits the data file as a user would; the next request reads the edit.
    ''' </summary>
    Public Sub EditData(sOld As String, sNew As String)
        Dim sData As String = File.ReadAllText(sDataPath)
        Assert.Contains(sOld, sData)
        File.WriteAllText(sDataPath, sData.Replace(sOld, sNew))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        api.Stop()
        Environment.SetEnvironmentVariable("POINTSTREAK_API_URL", Nothing)
    End Sub
End Class
