Imports System.Linq
Imports System.Net
Imports System.Threading
Imports InAppPurchaseLibrary

''' <summary>
''' The web-service stand-in (stubs/services/services.py) on a free port of 127.0.0.1, with the
''' program's service settings pointed at it and read as MainForm_Load reads them.
''' </summary>
Public Class ServicesFixture
    Implements IDisposable
    Private ReadOnly server As Process

    Public Sub New()
        Dim l As New Sockets.TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(root, "stubs", "services", "services.py"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c, "\"c))
        Loop
        server = Process.Start(New ProcessStartInfo("python3", """" & Path.Combine(root, "stubs", "services", "services.py") & """ " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        server.BeginOutputReadLine()
        server.BeginErrorReadLine()
        For i = 1 To 100
            Try
                Using c As New Sockets.TcpClient("127.0.0.1", port)
                End Using
                Exit For
            Catch ex As Sockets.SocketException
                Thread.Sleep(100)
            End Try
        Next
        Dim url = "http://127.0.0.1:" & port
        Dim s = MetaX.My.MySettings.Default
        s("TVDBRoot") = url & "/v4/"
        s("TMDBRoot") = url & "/3/"
        s("TVMazeRoot") = url & "/tvmaze/"
        s("iTunesURL") = url & "/search?media="
        s("ChapterDBURLRoot") = url
        s("Download") = url & "/downloads/"
        DLSource = s.Download
        ReadServiceSettings()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
        server.WaitForExit()
    End Sub
End Class

Friend Module OnlineSupport
    ''' <summary>
    ''' The program's search (Search button) with only source src on (a SearchTypes value) for
    ''' title, the selected entry of kind cmbKind index kind; returns what src listed.
    ''' </summary>
    Friend Function Search(src As Integer, kind As Integer, title As String) As List(Of String)
        Dim f = MainWindow()
        getTVDB = src = SearchTypes.TVDB : getTMDB = src = SearchTypes.TMDB : getiTunes = src = SearchTypes.iTunes : getTVMaze = src = SearchTypes.TVMaze
        OnUI(Sub()
                 f.cmbKind.SelectedIndex = kind
                 f.tbMovieName.Text = title
                 f.btnSearchGo_Click(Nothing, Nothing)
             End Sub)
        Dim t = {tTVDBSearch, tTMDBSearch, tiTunesSearch, tTVMazeSearch}(src - SearchTypes.TVDB)
        Assert.True(t.Join(30000))
        Return OnUI(Function() f.lvResults.Items.Cast(Of ListViewItem).Where(Function(i) i.ImageIndex = src).Select(Function(i) i.Text).OrderBy(Function(s) s).ToList())
    End Function
End Module

''' <summary>Online search, registration and update check against the service stand-in.</summary>
Public Class OnlineTests
    Implements IClassFixture(Of ServicesFixture)

    ' Each source lists the catalog's matches for a title, and nothing for a title it lacks.
    <Theory>
    <InlineData(3, 3, "Copper Street", "Copper Street (2018)")>
    <InlineData(4, 0, "Harbor Lights", "Harbor Lights (1987)|Harbor Lights (2015)")>
    <InlineData(5, 0, "Harbor Lights", "Harbor Lights (1987)|Harbor Lights (2015)")>
    <InlineData(6, 3, "Copper Street", "Copper Street (2018)")>
    Public Sub SearchListsCatalogMatchesAndNothingForUnknownTitle(src As Integer, kind As Integer, title As String, expected As String)
        OpenInQueue(MakeMedia("mp4", title))
        Assert.Equal(expected.Split("|"c), Search(src, kind, title))
        Assert.Empty(Search(src, kind, "Qwzx Unheard Of"))
    End Sub

    ' A movie with no certification for the search country (US) gets no rating from TMDB, not the
    ' next country's.
    <Fact>
    Public Sub TMDBRatingIsNotTakenFromAnotherCountry()
        MainWindow()
        Assert.Equal("", TMDBGetMovieRating("1004"))
    End Sub

    ' The purchase stand-in answers unpaid, so the user is not registered and a trial at its limit
    ' may not store tags; a test's own purchase makes both pass.
    <Fact>
    Public Sub RegistrationRefusesUntilPurchased()
        MainWindow()
        Dim count = useCount
        Try
            useCount = maxUseCount
            regChecked = False
            CheckRegistration()
            Assert.True(regChecked)
            Assert.False(registeredUser)
            Assert.False(extraCheck())
            InAppPurchase.SetPurchasedForTest("MetaX", True)
            CheckRegistration()
            Assert.True(registeredUser)
            Assert.True(extraCheck())
        Finally
            InAppPurchase.SetPurchasedForTest("MetaX", False)
            CheckRegistration()
            useCount = count
        End Try
    End Sub

    ' The update check runs for a registered user only, and offers the update because the version
    ' file served (2.91) is newer than the program (2.90).
    <Fact>
    Public Sub UpdateCheckOffersNewerServedVersion()
        MainWindow()
        Dim n = Dialogs.Count
        Try
            OnUI(Sub() LookForUpdates(True))
            Assert.DoesNotContain(Dialogs.Skip(n), Function(d) d.StartsWith("dlgCheckForUpdates"))
            InAppPurchase.SetPurchasedForTest("MetaX", True)
            OnUI(Sub() LookForUpdates(True))
            Assert.Contains(Dialogs.Skip(n), Function(d) d.StartsWith("dlgCheckForUpdates"))
        Finally
            InAppPurchase.SetPurchasedForTest("MetaX", False)
            CheckRegistration()
        End Try
    End Sub
End Class
