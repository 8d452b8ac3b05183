' The start of the stand-in for the PointStreak web API (see PointStreakApi.vb): no machine here
' can reach the real one, so the program is pointed at this one through POINTSTREAK_API_URL.
''' <summary>
''' mono PointStreakApi.exe PORT APIKEY [DATAFILE]: serves DATAFILE (data.json beside the program
''' when left out) on http://127.0.0.1:PORT/ to requests whose apikey header is APIKEY.
''' </summary>
Module Program
    Sub Main(args() As String)
        If args.Length < 2 Then
            Console.WriteLine("Usage: mono PointStreakApi.exe PORT APIKEY [DATAFILE]")
            Exit Sub
        End If
        Dim sDataPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data.json")
        If args.Length > 2 Then sDataPath = Path.GetFullPath(args(2))
        Dim api As New PointStreakApi(CInt(args(0)), args(1), sDataPath)
        api.Start()
        Console.WriteLine("PointStreak API stand-in on http://127.0.0.1:" & args(0) & "/ serving " & sDataPath)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
