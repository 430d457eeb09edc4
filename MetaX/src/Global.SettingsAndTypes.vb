' Keeps per-user settings as string values in the current user's registry, gives the program a
' GUID that is generated once and then persisted, keeps a stored count, extracts the host part of
' URLs, and declares the structures, enums and callback delegates shared across the module. Every
' settings call goes through CheckRegistryRoot, which opens or creates the key on first use and
' caches it in RegistryRoot for all later calls. Option Compare Text makes = and other VB string
' comparisons here case-insensitive, which affects the empty-setting check and country-code
' matching. The TVDB cache structures tie a series to its episodes and per-season posters, and
' GetSeasonCover fetches and remembers a season's poster URL on demand.
Option Compare Text

Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Linq
Imports System.ComponentModel
Imports System.Text.Encoding
Imports System.Web
Imports Newtonsoft

Partial Module [Global]
    Friend Function GetBaseURI(url As String) As String
        Dim i = url.IndexOf("//")
        If i = -1 Then
            LogError("Could not get base uri from " & url)
            Return url
        Else
            url = url.Substring(i + 2)
            i = url.IndexOf("/")
            If i <> -1 Then
                Return url.Substring(0, i)
            Else
                i = url.IndexOf("?")
                If i <> -1 Then
                    Return url.Substring(0, i)
                Else
                    Return url
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' The GUID is created on the first call and saved under Config, so every later call, including
    ''' calls in later runs, returns the same string. An empty or missing value counts as absent.
    ''' </summary>
    Friend Function GetGUID() As String
        Dim GUIDStr = GetSetting("Config", "GUID")
        If GUIDStr = "" Then
            'Make new GUID
            GUIDStr = System.Guid.NewGuid.ToString
            SaveSetting("Config", "GUID", GUIDStr)
        End If
        Return GUIDStr
    End Function
    ''' <summary>
    ''' The first call opens the per-user key for keyname, creating it when absent, and caches it in
    ''' RegistryRoot. From then on keyname and needWrite are ignored, and every caller gets that
    ''' same cached key.
    ''' </summary>
    Friend Function CheckRegistryRoot(keyname As String, Optional needWrite As Boolean = True) As Microsoft.Win32.RegistryKey
        If RegistryRoot Is Nothing Then
            Dim reg = Microsoft.Win32.Registry.CurrentUser
            Dim tmpRegRoot = reg.OpenSubKey("Software\Sample Works\MetaX\" & keyname, needWrite)
            If tmpRegRoot Is Nothing Then
                ' CreateSubKey opens the new key for writing, even when needWrite was False.
                tmpRegRoot = reg.CreateSubKey("Software\Sample Works\MetaX\" & keyname)
            End If
            RegistryRoot = tmpRegRoot
            Return tmpRegRoot
        Else
            Return RegistryRoot
        End If
    End Function
    ''' <summary>
    ''' Returns "" both when no key could be obtained and when the value is missing, so callers
    ''' cannot tell the two cases apart.
    ''' </summary>
    Friend Function GetSetting(keyname As String, valuename As String) As String
        Dim regRoot = CheckRegistryRoot(keyname)


        If regRoot Is Nothing Then
            Return ""
        End If
        Dim val As String = regRoot.GetValue(valuename, "")
        Return val
    End Function
    ''' <summary>
    ''' Does nothing when no key is available. Otherwise it writes the value as a registry string,
    ''' replacing any earlier value of that name.
    ''' </summary>
    Friend Sub SaveSetting(keyname As String, valuename As String, value As String)
        Dim regRoot = CheckRegistryRoot(keyname)

        If regRoot Is Nothing Then
            Return
        End If
        regRoot.SetValue(valuename, value)

    End Sub
    Friend Sub DeleteSetting(keyname As String, valuename As String)
        Dim reg = Microsoft.Win32.Registry.CurrentUser
        Dim regRoot = CheckRegistryRoot(keyname)

        If regRoot Is Nothing Then
            Return
        End If
        ' DeleteValue with only a name throws when the value does not exist, so the value is
        ' checked first. Deleting an absent setting therefore does nothing.
        If regRoot.GetValue(valuename) IsNot Nothing Then
            regRoot.DeleteValue(valuename)
        End If
    End Sub

    ''' <summary>
    ''' Writes count as a value named countKeyName inside a subkey of the same name under a fixed
    ''' path outside the program's own settings key, creating the subkey when needed. Any exception
    ''' is swallowed, so a failed write leaves the previous count in place.
    ''' </summary>
    Friend Sub StoreCount(count As Integer)
        Dim reg = Microsoft.Win32.Registry.CurrentUser
        Try
            Dim keyTest = reg.OpenSubKey("Software\Microsoft\Internet Explorer\Media\" & countKeyName, True)
            If keyTest Is Nothing Then
                keyTest = reg.CreateSubKey("Software\Microsoft\Internet Explorer\Media\" & countKeyName)
            End If
            If keyTest Is Nothing Then LogError(My.Resources.LA_Strings.LA_String381)

            keyTest.SetValue(countKeyName, count)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Returns 0 when the subkey doesn't exist. An existing subkey with no value also gives 0,
    ''' because CInt of Nothing is 0. Any exception while opening or converting gives 99.
    ''' </summary>
    Friend Function GetCount() As Integer
        Dim reg = Microsoft.Win32.Registry.CurrentUser
        Try
            Dim keyTest = reg.OpenSubKey("Software\Microsoft\Internet Explorer\Media\" & countKeyName, True)
            If keyTest Is Nothing Then
                Return 0
            End If
            Return CInt(keyTest.GetValue(countKeyName))

        Catch ex As Exception
            Return 99
        End Try
    End Function
    ''' <summary>
    ''' Deletes the PgmDisplayName subtree, with all its values and subkeys, from the vendor key.
    ''' Nothing happens when the vendor key itself is absent.
    ''' </summary>
    Friend Sub NukeRegistryEntries()
        Dim reg = Microsoft.Win32.Registry.CurrentUser
        Dim keyTest = reg.OpenSubKey("Software\Sample Works", True)
        If keyTest IsNot Nothing Then
            keyTest.DeleteSubKeyTree(PgmDisplayName)
        End If
    End Sub

    ''' <summary>
    ''' ToString returns name, so lists display the entry by name. The constructor never sets
    ''' Code6292, so it stays Nothing until it is assigned directly.
    ''' </summary>
    Public Structure ISOCode
        Public code As String
        Public name As String
        Public Code6292 As String
        Public translationAvailable As Boolean
        Public Sub New(c As String, nm As String, Optional t As Boolean = False)
            code = c
            name = nm
            translationAvailable = t
        End Sub
        Public Overrides Function ToString() As String
            Return name
        End Function
    End Structure

    Friend Structure searchCountryStruct
        Public countryName As String
        Public countryAbbr As String
        Public threeCharAbbr As String
        Public Sub New(cn As String, cab As String, threeChar As String)
            countryName = cn
            countryAbbr = cab
            threeCharAbbr = threeChar
        End Sub
        Public Overrides Function ToString() As String
            Return countryName
        End Function
        ''' <summary>
        ''' The input's length decides which field is compared: two characters are checked against
        ''' countryAbbr and three against threeCharAbbr. Under Option Compare Text "us" matches
        ''' "US", and any other length returns False.
        ''' </summary>
        Public Function Matches(s As String) As Boolean
            If s.Length = 2 AndAlso s = countryAbbr Then
                Return True
            ElseIf s.Length = 3 AndAlso s = threeCharAbbr Then
                Return True
            End If
            Return False
        End Function
    End Structure

    Friend Structure chapterData
        Implements IComparable
        Friend number As Integer
        Friend title As String
        Friend duration As TimeSpan
        Friend UID As ULong
        ''' <summary>
        ''' Orders chapters by number alone, so sorting a list of chapterData puts it in number
        ''' order. Entries with equal numbers compare as 0, whatever their title, duration or UID.
        ''' </summary>
        Public Function CompareTo(x As Object) As Integer Implements IComparable.CompareTo
            Dim other As chapterData = CType(x, chapterData)
            If number > other.number Then
                Return 1
            ElseIf number < other.number Then
                Return -1
            End If
            Return 0
        End Function
    End Structure

    ''' <summary>
    ''' Pairs an XML element name with an MP4FieldNumber.
    ''' </summary>
    Friend Structure XMLMapping
        Public XMLName As String
        Public FieldIndex As MP4FieldNumber
        Public Sub New(x As String, f As MP4FieldNumber)
            XMLName = x
            FieldIndex = f
        End Sub
    End Structure

    Friend Structure NumberToRating
        Public ratingNumber As Integer
        Public ratingString As String
        Public Sub New(i As Integer, s As String)
            ratingNumber = i
            ratingString = s
        End Sub
    End Structure

    Friend Structure TVDBSeries
        Friend name As String
        Friend seriesDescription As String
        Friend copyright As String
        Friend ID As Integer
        Friend debutDate As Date
        Public Overrides Function ToString() As String
            Return name
        End Function
    End Structure

    Friend Structure TVDBSeasonAndEpisodesCover
        Public coverURL As String
        Public episodes As Dictionary(Of Integer, String)
        Public Sub New(cu As String)
            coverURL = cu
            episodes = New Dictionary(Of Integer, String)
        End Sub
    End Structure

    Friend Structure TVDBCachedSeriesData
        Friend actors As String
        Friend director As String
        Friend producer As String
        Friend screenwriter As String
        Friend rating As String
        Friend genre As String
        Friend network As String
        Friend showname As String
        Friend seriesDescription As String
        Friend coverURL As String
        Friend duration As TimeSpan
        Friend seriesDebut As Date
        Friend seriesID As Integer
        Friend episodes As List(Of TVDBCachedEpisodeData)
        Friend covers As List(Of TVDBCachedPoster)
        Friend coverArt As Collection
        Friend airedOrder As Boolean
        ''' <summary>
        ''' The argument is unused. Calling this constructor is what creates the three collections;
        ''' an instance built without it has Nothing in episodes, covers and coverArt.
        ''' </summary>
        Friend Sub New(foo As Boolean)
            episodes = New List(Of TVDBCachedEpisodeData)
            covers = New List(Of TVDBCachedPoster)
            coverArt = New Collection
        End Sub
        ''' <summary>
        ''' Looks up the season in covers and returns its Url. When the season is absent, the URL is
        ''' fetched with the seriesID parameter (not the field of the same name) and appended. With
        ''' useEpisodeCoverArt set it returns Nothing without looking.
        ''' </summary>
        Friend Function GetSeasonCover(seriesID As Integer, season As Integer) As String
            Dim poster As New TVDBCachedPoster
            If useEpisodeCoverArt Then
                Return Nothing
            End If
            ' Creates the list for an instance built without the constructor, then fetches and
            ' records this season directly, because a new list cannot already hold it.
            If covers Is Nothing Then
                covers = New List(Of TVDBCachedPoster)
                poster.Season = season
                poster.Url = TVDBGetSeasonPoster(seriesID, season)
                covers.Add(poster)
                ' Contains tests the Collection's keys, and the URL is its own key, so each URL
                ' enters CoverArtURLCache at most once.
                If poster.Url IsNot Nothing AndAlso Not CoverArtURLCache.Contains(poster.Url) Then
                    CoverArtURLCache.Add(poster.Url, poster.Url)
                End If
                Return poster.Url
            End If
            For Each poster In covers
                If poster.Season = season Then
                    Return poster.Url
                End If
            Next
            ' A Nothing result is appended as well, so the loop above finds this season next time
            ' and returns Nothing instead of fetching again.
            poster.Season = season
            poster.Url = TVDBGetSeasonPoster(seriesID, season)
            covers.Add(poster)
            If poster.Url IsNot Nothing AndAlso Not CoverArtURLCache.Contains(poster.Url) Then
                CoverArtURLCache.Add(poster.Url, poster.Url)
            End If
            Return poster.Url
        End Function
    End Structure

    ''' <summary>
    ''' The constructor creates empty altCovers and seasons collections. seasons maps an Integer key
    ''' to a cover URL plus that entry's episode dictionary.
    ''' </summary>
    Friend Structure TVDBSeasonAltCovers
        Public coverURL As String
        Public altCovers As ArrayList
        Public seasons As Dictionary(Of Integer, TVDBSeasonAndEpisodesCover)
        Public Sub New(cu As String)
            coverURL = cu
            altCovers = New ArrayList
            seasons = New Dictionary(Of Integer, TVDBSeasonAndEpisodesCover)
        End Sub
    End Structure

    Friend Structure ChapDBItem
        Public Name As String
        Public ID As String
        Public Chapters As ArrayList
        Public Duration As TimeSpan
        ''' <summary>
        ''' Returns Name, followed by two tabs and hh:mm:ss when Duration is not zero (Nothing
        ''' compares as TimeSpan.Zero). A 1 h 30 min 5 s item gives the name, two tabs and
        ''' "01:30:05". The hh part holds 0 to 23 hours and days are dropped, so 25 hours prints
        ''' "01:00:00".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim s As String = Name
            If Not Duration = Nothing Then
                s = s & vbTab & vbTab & Duration.ToString("hh\:mm\:ss")
            End If
            Return s
        End Function
    End Structure

    Friend Structure SeasonTranslate
        Public lang As String
        Public translated As String
        Public Sub New(l As String, t As String)
            lang = l
            translated = t
        End Sub
    End Structure

    Friend Structure RetrievedCover
        Public url As String
        Public cover As Byte()
        Public Sub New(u As String, c As Byte())
            url = u
            cover = c
        End Sub
    End Structure

    ''' <summary>
    ''' Groups one country's rating entries under its name and abbreviation. ToString gives name for
    ''' list display.
    ''' </summary>
    Friend Structure CountryRating
        Public name As String
        Public abbr As String
        Public ratings As knownRatingsData()
        Public Sub New(n As String, a As String, r As knownRatingsData())
            name = n
            abbr = a
            ratings = r
        End Sub
        Public Overrides Function ToString() As String
            Return name
        End Function
    End Structure

    ''' <summary>
    ''' ToString returns displayString, so lists show that text while atomString is carried
    ''' alongside it.
    ''' </summary>
    Friend Structure knownRatingsData
        Friend atomString As String
        Friend displayString As String
        Public Sub New(ast As String, ds As String)
            atomString = ast
            displayString = ds
        End Sub
        Public Overrides Function ToString() As String
            Return displayString
        End Function
    End Structure

    Public Structure BillboardItem
        Public itemLevel As Integer
        Public itemNumber As Integer
        Public itemDate As Date
        Public itemMessage As String
    End Structure

    Public Delegate Sub ExportPreferencesCallback(s As String)

    ''' <summary>
    ''' Values are explicit and must fit in a Byte. Max sits one past IMDB, the last field; the
    ''' record markers MLFlag, Bitvector and endCode follow it.
    ''' </summary>
    Friend Enum FieldNumber As Byte
        EndOfFile = 0
        Title = 1
        Kind = 2
        Director = 3
        Producer = 4
        Screenwriter = 5
        Actors = 6
        Cast = 7
        MovieDate = 8
        Rating = 9
        Genre = 10
        TVShow = 11
        TVSeason = 12
        TVEpisodeID = 13
        TVEpisode = 14
        TVNetwork = 15
        ShortDescription = 16
        LongDescription = 17
        ASIN = 18
        Cover = 19
        FeedURL = 20
        EpisodeURL = 21
        Category = 22
        Keyword = 23
        Advisory = 24
        Podcast = 25
        Copyright = 26
        Tracks = 27
        Disks = 28
        Grouping = 29
        EncodingTool = 30
        Comment = 31
        Gapless = 32
        Compilation = 33
        SortName = 34
        SortArtist = 35
        SortAlbumArtist = 36
        SortAlbum = 37
        SortShow = 38
        Chapters = 39
        Toggles = 40
        ToggleState = 41
        Flags = 42
        Filename = 43
        Duration = 44
        HD = 45
        CNID = 46
        offset = 47
        Studio = 48
        Album = 49
        AlbumArtist = 50
        EncodedBy = 51
        DiskStart = 52
        DiskEnd = 53
        TrackStart = 54
        TrackEnd = 55
        TVSeriesDescription = 56
        StarRating = 57
        KodiNFO = 58
        IMDB = 59
        Max = 60
        MLFlag = 61
        Bitvector = 62
        endCode = 63
    End Enum

    Public Delegate Function FileCopyCallback(src As String, dest As String) As Boolean
    Public Delegate Function FileMoveCallback(src As String, dest As String) As Boolean
    Public Delegate Function GetTbDateTextCallback() As String
    Public Delegate Function GetiTunesCoverArtFromQueueCallback() As Byte()
    Public Delegate Function GetiTunesCoverArtURLFromQueueCallback() As String

    Friend Enum MP4FieldNumber As Integer
        movie = 0
        tvshow = 1
        musicvideo = 2
        invalid = 3
        title = 4
        year = 5
        shortDesc = 6
        longDesc = 7
        art = 8
        rating = 9
        genre = 10
        director = 11
        actor = 12
        season = 13
        episode = 14
        episodetitle = 15
        album = 16
        studio = 17
        id = 18
        chapter = 19
        seriesName = 20
        sorttitle = 21
        albumartist = 22
        dateadded = 23
        premiered = 24
    End Enum

    Friend Structure PersonInfo
        Public characterName As String
        Public peopleType As String
        Public personName As String
    End Structure

    ''' <summary>
    ''' ByRef lets the invoked method replace the caller's string.
    ''' </summary>
    Public Delegate Sub SetErrorCallback(ByRef errorText As String)
    Public Delegate Function SetMyMsgBoxCallback(s As String, ms As MsgBoxStyle, t As String) As DialogResult
    Public Delegate Sub SetStatusCallback(ByRef statusText As String)
    Public Delegate Sub SetiTunesCoverArtToQueueCallback(cover As Byte())
    Public Delegate Sub SetiTunesCoverArtURLToQueueCallback(url As String)

    Private Structure TMDBID
        Public ID As String
        Public desc As String
    End Structure

    Friend Structure TVDBCachedEpisodeData
        Friend title As String
        Friend director As String
        Friend epName As String
        Friend moviedate As String
        Friend ldesc As String
        Friend sdesc As String
        Friend screenwriter As String
        Friend producer As String
        Friend coverURL As String
        Friend rating As String
        Friend epNum As Integer
        Friend season As Integer
        Friend cnid As Integer
        Friend TVDBId As Long
        Friend episodeDetailsRetrieved As Boolean
        Friend airedData As Boolean
    End Structure

    Friend Structure TVDBCachedPoster
        Friend ID As Integer
        Friend Season As Integer
        Friend Episode As Integer
        Friend Url As String
    End Structure

    Friend Structure TVDBSeasonCover
        Public seasonNumber As Integer
        Public coverURL As String
        Public cover As Image
    End Structure

    Friend Structure TVMazeDVDOrder
        Public seasonNumber As Integer
        Public episodeNumber As Integer
        Public episodeName As String
    End Structure

    Public Delegate Sub UpdatePreferencesCallback(cb As CheckBox, ByRef b As Boolean, s As String)

    Friend Structure posterData
        Friend pb As PictureBox
        Friend lbl As Label
    End Structure

    Friend Structure selectionMarks
        Friend selStart As Integer
        Friend selEnd As Integer
        Friend selFont As Font
    End Structure

    Friend Enum systemType As Integer
        preXP = 0
        XP = 1
        Vista = 2
        Windows7 = 3
        Unknown = 4
    End Enum

    Friend Enum tagTypeEnum As Integer
        ttComplete = 0
        ttOpen = 1
        ttClose = 2
        ttUnknown = 3
    End Enum
End Module
