' Holds the program's shared state: version constants, preference flags loaded at startup, lookup
' tables and per-service search caches, plus helpers that enable or disable editing controls and
' copy or move video files. FileCopy and FileMove both check free space with IsThereSpace first.
' When enableNetworkStreaming is on, they send .mp4 and .m4v files through MyOptimize instead of a
' plain file operation. They report problems through LogError or a retry prompt rather than
' throwing. The UI helpers all work on theForm, which must be assigned before any of them runs.
' Option Compare Text makes every string = and <> in this module case-insensitive, so ".MP4"
' matches ".mp4".
Option Compare Text

Imports System.Text
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports MetaX.MoviePlayer
Imports System.Xml.Serialization
Imports System.Xml
Imports System.IO
Imports System.IO.Directory
Imports System.Web
Imports System.Threading
Imports System.Security.Cryptography
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports InAppPurchaseLibrary
Imports ExpertMultipartFormDataPoster
Imports Newtonsoft.Json
Imports HtmlAgilityPack
Imports System.Management


Partial Module [Global]

    ''' <summary>
    ''' Program version split into major and minor parts, with a separate database format number
    ''' beside them.
    ''' </summary>
    Friend Const MajVersion As Integer = 2
    Friend Const MinVersion As Integer = 90
    Friend Const DBVersion As Integer = 10
    Friend Const desiredLength As Integer = 16

    Friend Const PgmDisplayName As String = "MetaX"

    Friend Const crlf As String = vbCrLf      ' cosmetic text: carriage return line feed

    Friend Const tab As Char = Chr(9)

    Friend tabDepth As Integer
    Friend tabSource As String

    Friend DLSource As String

    ' shareware support

    Friend useCount As Integer
    Friend pirates As ArrayList
    Friend registeredUser As Boolean
    Friend userName As String
    Friend userRegKey As String

    ''' <summary>
    ''' Names under which the use count and the AVI, WMV and MKV warning settings are looked up.
    ''' </summary>
    Friend Const countKeyName As String = "NetworkInstance"
    Friend Const aviWarningKeyName As String = "AviWarning"
    Friend Const wmvWarningKeyName As String = "WmvWarning"
    Friend Const mkvWarningKeyName As String = "MkvWarning"

    Friend maxUseCount As Integer

    ''' <summary>
    ''' Safe to call from a worker thread. Off the UI thread it wraps itself in a delegate and hands
    ''' it to theForm.Invoke. The call then re-enters on the UI thread, where InvokeRequired is
    ''' False, and reads the date text box directly.
    ''' </summary>
    Friend Function GetTbDateText() As String ' used by a backgroundWorker thread; allows Invoke

        If theForm.InvokeRequired Then
            Dim d As New GetTbDateTextCallback(AddressOf GetTbDateText)
            Return theForm.Invoke(d)
        Else
            Return MainForm.tbDate.Text
        End If

    End Function

    ''' <summary>
    ''' Copies src to dest, or, for MP4/M4V with streaming enabled, has MyOptimize write the
    ''' optimized file to dest. It returns False only for empty paths, too little space, a user
    ''' cancel or an exception. A MyOptimize failure is logged but still returns True. When src
    ''' equals dest nothing is copied; with streaming on, an MP4 is optimized in place. Example:
    ''' FileCopy("a.M4V", "b.m4v") with streaming on calls MyOptimize(src, dest, 0); with streaming
    ''' off it copies through the shell dialog.
    ''' </summary>
    Friend Function FileCopy(ByVal src As String, ByVal dest As String) As Boolean
        Dim isMP4 As Boolean = False
        Dim ext As String
        Dim d As FileCopyCallback

        ' Marshals the whole call to the UI thread so the copy and its shell dialogs run there.
        ' The re-entered call does the work, and its result is passed back through Invoke.
        If theForm.InvokeRequired Then
            d = New FileCopyCallback(AddressOf FileCopy)
            Return theForm.Invoke(d, src, dest)
        End If

        ' In VB, Nothing compares equal to "", so a null path is rejected here too, before any
        ' disk access.
        If src = "" OrElse dest = "" Then
            Return False
        End If

        Try
            ' Runs inside the Try, so an exception from the space check is logged by the generic
            ' handler below and returns False.
            If Not IsThereSpace(src, dest) Then
                LogError(My.Resources.LA_Strings.LA_String84)
                Return False
            End If

            ext = Path.GetExtension(src)
            If ext = ".mp4" OrElse ext = ".m4v" Then
                isMP4 = True
            End If

            ' Case-insensitive under Option Compare Text, so two spellings of the same path
            ' differing only in case count as the same file and fall through to the in-place
            ' branch.
            If src <> dest Then
                If enableNetworkStreaming AndAlso isMP4 Then
                    If Not MyOptimize(src, dest, 0) Then
                        LogError(My.Resources.LA_Strings.LA_String85)
                    End If
                Else
                    ' AllDialogs shows the shell progress and conflict dialogs. ThrowException
                    ' turns a user cancel into the OperationCanceledException caught below instead
                    ' of a silent return.
                    FileIO.FileSystem.CopyFile(src, dest, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.ThrowException)
                End If
                Return True
            End If

            ' Source and destination are the same file, so there is nothing to copy. Only in-place
            ' optimization can apply, signalled by passing Nothing as the destination.
            If enableNetworkStreaming Then
                If isMP4 AndAlso Not MyOptimize(src, Nothing, 0) Then
                    LogError(My.Resources.LA_Strings.LA_String85)
                End If
            End If
        Catch ex As OperationCanceledException
            LogError(My.Resources.LA_Strings.LA_String86)
            Return False
        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String87 & ex.Message & ex.StackTrace)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns True only when the destination volume has more than 110% of the source file's size
    ''' free. If the second character of fnDest is not a colon, as with a UNC path, free space comes
    ''' from DriveSpace on the destination folder. Otherwise DriveInfo is built from the drive
    ''' letter. Callers invoke it inside their Try blocks, so a missing source file or a too-short
    ''' destination string surfaces there as a failure.
    ''' </summary>
    Friend Function IsThereSpace(ByVal fnSrc As String, ByVal fnDest As String) As Boolean
        Dim di As DriveInfo
        Dim ds As DriveSpace
        Dim fi As New FileInfo(fnSrc)
        Dim freeSpace As Long

        If fnDest.Substring(1, 1) <> ":" Then
            ds = New DriveSpace(Path.GetDirectoryName(fnDest))
            freeSpace = ds.FreeSpace
        Else
            di = New DriveInfo(fnDest.Substring(0, 1))
            freeSpace = di.AvailableFreeSpace
        End If

        ' The multiplication yields a Double. Example: a 1,000,000,000-byte source needs more than
        ' 1,100,000,000 bytes free, so exactly 1.1 GB free returns False.
        Return fi.Length * 1.1 < freeSpace
    End Function

    ''' <summary>
    ''' Moves src to dest. With streaming on and an .mp4/.m4v extension, MyOptimize does the move
    ''' instead: it writes the optimized file to dest, and then the source is deleted. If both paths
    ''' are the same, only in-place optimization happens. Any failure asks the user whether to
    ''' retry. Yes runs the whole attempt again, including the space check; No returns False. An
    ''' optimize failure is logged but ends with True, leaving the file where it was.
    ''' </summary>
    Friend Function FileMove(ByVal src As String, ByVal dest As String) As Boolean
        Dim ext As String = Path.GetExtension(src)

        If dest = "" OrElse src = "" Then
            LogError("Couldn't move file, src or dest is null.")
            Return False
        End If

        ' The loop only repeats through Continue Do in the handlers. A normal pass reaches Exit Do
        ' after a single attempt.
        Do
            Try
                If Not IsThereSpace(src, dest) Then
                    LogError(My.Resources.LA_Strings.LA_String89)
                    Return False
                End If

                If enableNetworkStreaming Then
                    If ext = ".mp4" OrElse ext = ".m4v" Then
                        ' Clearing dest makes MyOptimize work in place and stops the delete below.
                        ' Deleting src here would remove the only copy of the file.
                        If src = dest Then
                            dest = Nothing
                        End If
                        If MyOptimize(src, dest, 0) Then
                            ' The source is removed only after a successful optimize into a
                            ' different file, so a failed optimize never loses data.
                            If dest IsNot Nothing Then File.Delete(src)
                            Exit Do
                        End If
                        ' Optimization failed. The error is logged, the loop ends and the function
                        ' still returns True, with the source untouched at its original path.
                        LogError(My.Resources.LA_Strings.LA_String85)
                        Exit Do
                    End If
                End If

                ' Reached for every file when streaming is off, and for non-MP4 extensions when it
                ' is on. With dest equal to src, this passes the same path to MoveFile.
                FileIO.FileSystem.MoveFile(src, dest, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.ThrowException)
            Catch ex As OperationCanceledException
                ' A cancel in the shell dialog also offers a retry. Declining returns False
                ' without logging, unlike the general handler below.
                If MyMsgBox(My.Resources.LA_Strings.LA_String90, MsgBoxStyle.YesNo, "") = DialogResult.Yes Then
                    Continue Do
                End If
                Return False
            Catch ex As Exception
                If MyMsgBox(My.Resources.LA_Strings.LA_String90, MsgBoxStyle.YesNo, "") = DialogResult.Yes Then
                    Continue Do
                End If
                LogError(My.Resources.LA_Strings.LA_String91 & dest & ".  " & ex.Message)
                Return False
            End Try
            Exit Do
        Loop

        Return True
    End Function

    ''' <summary>
    ''' Opening a file simply enables or disables every field through EnableAllFields.
    ''' </summary>
    Friend Sub FileOpenMenus(ByVal b As Boolean)
        EnableAllFields(b)
    End Sub

    ''' <summary>
    ''' Toggles the controls that only make sense for a single selected item: archive, IMDB browser
    ''' and the chapter buttons. Disabling also resets the toggle button's tooltip.
    ''' </summary>
    Friend Sub MultiSelectionMenus(ByVal b As Boolean)
        theForm.tsbArchive.Enabled = b
        theForm.tsbIMDBBrowser.Enabled = b
        theForm.btnChapDelete.Enabled = b
        theForm.btnChapMerge.Enabled = b
        theForm.btnChapReset.Enabled = b
        theForm.btnChapSplit.Enabled = b
        If Not b Then
            theForm.tsbToggle.ToolTipText = My.Resources.LA_Strings.LA_String92
        End If
    End Sub

    ''' <summary>
    ''' Passing True locks editing by disabling every field and tool button. Passing False unlocks
    ''' them and then reapplies the restrictions for the current mode. In virtual-entry mode,
    ''' file-based tools stay off while writing stays on. Otherwise the file's extension selects
    ''' which unsupported fields are disabled again. Example: LockItemUpdate(False, ".mkv") enables
    ''' all fields, runs DisableMKVFields, then turns the IMDB ID box and its checkbox back on.
    ''' </summary>
    Friend Sub LockItemUpdate(ByVal b As Boolean, Optional ByVal ext As String = "")
        theForm.tbTitle.Enabled = Not b
        theForm.tbActors.Enabled = Not b
        theForm.tbDate.Enabled = Not b
        theForm.cmbRating.Enabled = Not b
        theForm.lbGenre.Enabled = Not b
        theForm.tbShortDescription.Enabled = Not b
        theForm.tbLongDescription.Enabled = Not b
        theForm.pbCover.Enabled = Not b
        theForm.tbCoverSize.Enabled = Not b
        theForm.cmbKind.Enabled = Not b
        theForm.tbDirector.Enabled = Not b
        theForm.tbProducer.Enabled = Not b
        theForm.tbCast.Enabled = Not b
        theForm.tbScreenWriter.Enabled = Not b
        theForm.tbShow.Enabled = Not b
        theForm.tbSeason.Enabled = Not b
        theForm.tbSeriesDescription.Enabled = Not b
        theForm.tbEpisode.Enabled = Not b
        theForm.tbEpisodeID.Enabled = Not b
        theForm.tbTVNetwork.Enabled = Not b
        theForm.tbCategory.Enabled = Not b
        theForm.tbKeyword.Enabled = Not b
        theForm.tbCopyright.Enabled = Not b
        theForm.tbStudio.Enabled = Not b
        theForm.tbTrackStart.Enabled = Not b
        theForm.tbTrackEnd.Enabled = Not b
        theForm.tbDiskStart.Enabled = Not b
        theForm.tbDiskEnd.Enabled = Not b
        theForm.tbGrouping.Enabled = Not b
        theForm.tbEncoding.Enabled = Not b
        theForm.tbEncodedBy.Enabled = Not b
        theForm.tbComment.Enabled = Not b
        theForm.cmbAdvisory.Enabled = Not b
        theForm.cmbPodcast.Enabled = Not b
        theForm.cmbGapless.Enabled = Not b
        theForm.cmbCompilation.Enabled = Not b
        theForm.cmbHD.Enabled = Not b
        theForm.tbCNID.Enabled = Not b
        theForm.tbIMDBID.Enabled = Not b
        theForm.tbTagSortName.Enabled = Not b
        theForm.tbTagSortArtist.Enabled = Not b
        theForm.tbTagSortAlbumArtist.Enabled = Not b
        theForm.tbTagSortAlbum.Enabled = Not b
        theForm.tbTagSortShow.Enabled = Not b
        theForm.dgvChapters.Enabled = Not b
        theForm.tsbAutoTag.Enabled = Not b
        theForm.tsbArchive.Enabled = Not b
        theForm.tsbPresets.Enabled = Not b
        theForm.tsbGrabber.Enabled = Not b
        theForm.tsbIMDBBrowser.Enabled = Not b
        theForm.tsbToggle.Enabled = Not b
        theForm.tsbWrite.Enabled = Not b
        theForm.btnClear.Enabled = Not b
        theForm.btnResize.Enabled = Not b
        theForm.btnDelete.Enabled = Not b
        theForm.btnEnlarge.Enabled = Not b
        theForm.btnOpenArt.Enabled = Not b
        theForm.btnSearchGo.Enabled = Not b
        theForm.btnChapDelete.Enabled = Not b
        theForm.btnChapMerge.Enabled = Not b
        theForm.btnChapReset.Enabled = Not b
        theForm.btnChapSplit.Enabled = Not b

        ' The enable-everything call comes first so the mode-specific disables that follow take
        ' precedence.
        If Not b Then
            If virtualEntries Then
                EnableAllFields(True)
                theForm.tsbCopy.Enabled = False
                theForm.tsbAutoTag.Enabled = False
                theForm.tsbWatch.Enabled = False
                theForm.tsbOpen.Enabled = False
                theForm.tsbWrite.Enabled = True
                theForm.tsbArchive.Enabled = False
                theForm.tsbCopy.Enabled = False
                theForm.tsbGrabber.Enabled = False
                theForm.tsbIMDBBrowser.Enabled = False
                theForm.tsbPresets.Enabled = False
                theForm.tbMovieName.Enabled = True
                theForm.cmbKind.Enabled = True
                theForm.cbKind.Enabled = True
                theForm.lvResults.Enabled = True
            Else
                EnableAllFields(True)
                ' Compared case-insensitively. An empty ext or any other extension leaves every
                ' field enabled.
                Select Case ext
                    Case ".avi"
                        DisableAVIFields()
                    Case ".mkv"
                        DisableMKVFields()
                        ' Must follow DisableMKVFields, which would otherwise leave the IMDB ID
                        ' fields off for MKV files.
                        theForm.tbIMDBID.Enabled = True
                        theForm.cbIMDBID.Enabled = True
                    Case ".wmv", ".asf"
                        DisableWMVFields()
                End Select
            End If
        End If
    End Sub

    Friend Const NotSign As String = "©"
    Friend Const UTF8LeadByte As String = "Â"
    Friend Const CopyrightSign As Char = Chr(&H1)

    ''' <summary>
    ''' Byte width of a VB Integer, which is a 32-bit Int32.
    ''' </summary>
    Friend Const SizeOfInteger As Integer = 4

    ' user genres
    Friend Const UserGenreDBName As String = "usergenres.DB"
    Friend Const DeletedGenresDBName As String = "deletegenres.DB"

    Friend Const ArchiveName As String = "archive.mxa"
    Friend Const RatingsName As String = "CountryRatings.txt"

    ''' <summary>
    ''' Genres the user added and standard genres the user removed, kept apart from the fixed
    ''' standardGenres list.
    ''' </summary>
    Friend userGenres As New Collection
    Friend deletedGenres As New Collection

    Friend archive As New ArchiveCollection

    Friend Const GetVideoArt As String = "http://getvideoartwork.com/index.php?action=gallery&g2_view=search.SearchScan&g2_form[useDefaultSettings]=1&g2_return=/index.php%3Faction%3Dgallery%26g2_ion%3Dgallery&g2_returnName=albumhttp://getvideoartwork.com/index.php?action=search"

    Friend Const maxShortDescLength As Integer = 255
    Friend Const maxLongDescLength As Integer = 622
    Friend SearchButtonText As String

    Friend Const MinRowsForSB As Integer = 21

    Friend Const maxPathLength As Integer = 255

    Friend Const maxFilesToTag As Integer = 250

    ''' <summary>
    ''' The ini file's name, a reader and writer for it, and its parsed name/value pairs.
    ''' </summary>
    Friend iniFilename As String
    Friend iniFileSR As StreamReader
    Friend iniFileSW As StreamWriter
    Friend iniFileData As Dictionary(Of String, String)

    Friend CSVFileFieldNames() As String = {"filename", "title", "artist", "date", "rating", "genre", "longdescription", "shortdescription", "director", "studio", "album", "albumartist", "actors", "cover", "kind"} ' variable so can be changed to international name
    ''' <summary>
    ''' Declared with upper bound CSVColKind (14), giving 15 slots indexed 0 to 14, one for each CSV
    ''' column constant. A constant added above CSVColKind needs this bound and CSVFileFieldNames to
    ''' grow with it.
    ''' </summary>
    Friend fieldCols(CSVColKind) As Integer  ' Column numbers

    ' Storage for the data
    Friend Const CSVColFilename As Integer = 0
    Friend Const CSVColTitle As Integer = 1
    Friend Const CSVColArtist As Integer = 2
    Friend Const CSVColDate As Integer = 3
    Friend Const CSVColRating As Integer = 4
    Friend Const CSVColGenre As Integer = 5
    Friend Const CSVColLongDesc As Integer = 6
    Friend Const CSVColShortDesc As Integer = 7
    Friend Const CSVColDirector As Integer = 8
    Friend Const CSVColStudio As Integer = 9
    Friend Const CSVColAlbum As Integer = 10
    Friend Const CSVColAlbumArtist As Integer = 11
    Friend Const CSVColActors As Integer = 12
    Friend Const CSVColCover As Integer = 13
    '  Don't change column numbers below this. Can be used in presets
    Friend Const CSVColKind As Integer = 14

    Friend txt1() As Integer = {82, 101, 103, 77, 97, 105, 108}, txt2() As Integer = {82, 101, 103, 78, 97, 109, 101}, txt3() As Integer = {82, 101, 103, 75, 101, 121}

    Friend VMMinimum As Integer

    Friend URLUnsafeChars() As Char
    Friend URLSafeString() As String

    ' other settings

    Friend sectionName As String = "Preferences"

    ' used for automatic enhancing an mp4 file for streaming over network if not already done

    Friend zeroDuration As TimeSpan


    Friend LogFile As StreamWriter

    Friend RegistryRoot As RegistryKey

    Friend myGuid As String
    Friend startLog As Long
    Friend theForm As MainForm


    Friend DBPath As String

    Friend ExePath As String
    Friend ArtPath As String

    Friend fileTagMovieFormat As String
    Friend fileTagTVShowFormat As String

    Friend titleTagMovieFormat As String
    Friend titleTagTVShowFormat As String

    Friend TVRegExString As String
    Friend episodeTagTVShowFormat As String

    Friend MovieRegExString As String

    ''' <summary>
    ''' Indexed by HD level: 0 gives "SD", 1 gives "720p" and 2 gives "1080p".
    ''' </summary>
    Friend HDStrings() As String = {"SD", "720p", "1080p"}

    Friend standardGenres() As String = {"Action & Adventure", "Animation", "Anime", "Classics", "Comedy", "Documentary", "Drama", "Foreign", "Horror", "Independent",
        "Kids & Family", "Music", "Musicals", "Nonfiction", "Reality TV", "Romance", "Sci-Fi & Fantasy", "Short Films", "Special Interest", "Sports", "Thriller", "Western"}

    Friend replacementStrings As New Hashtable

    ''' <summary>
    ''' Six rating values in ascending order, from 0 at index 0 to 99 at index 5.
    ''' </summary>
    Friend ratingStarValues() As Integer = {0, 1, 25, 50, 75, 99}

    Friend peopleSepChar As String

    Friend autoTagPath As String

    Friend autoTagDirectory As String

    ' searching threads

    Friend tTVDBSearch As Thread
    Friend tTMDBSearch As Thread
    Friend tiTunesSearch As Thread
    Friend tTVMazeSearch As Thread

    ''' <summary>
    ''' Paired by name with the search threads above: TVDB, TMDB, iTunes and TVMaze.
    ''' </summary>
    Friend TVDBDied, TMDBDied, iTunesDied, TVMazeDied As Boolean

    ''' <summary>
    ''' Search sources in priority order, with the local source first.
    ''' </summary>
    Friend searchOrder() As Integer = {SearchTypes.Local, SearchTypes.TVDB, SearchTypes.TMDB, SearchTypes.iTunes, SearchTypes.TVMaze}

    Friend threadMPD As MP4Data
    Friend threadStatus As Boolean

    Friend gauntlet As Boolean

    ' true means changing multiple sources terminates but shut down forms remain open
    ' false means changing multiple sources brings up a new editor
    Friend exiting As Boolean

    ' for auto tagging at startup
    Friend MLDBName As String
    Friend watchPath As String
    Friend watchPathTV As String
    Friend watchPathMovie As String

    Friend inAutoTag As Boolean

    Friend moreThanOnePrimary As Boolean

    ' iTunes Stuff

    Friend errorFlag As Boolean

    ''' <summary>
    ''' COM objects from the iTunes type library: the application, its library playlist, movie and
    ''' TV track collections, and a source.
    ''' </summary>
    Friend iTunesApp As iTunesLib.iTunesApp
    Friend lpc As iTunesLib.IITLibraryPlaylist
    Friend movieTracks As iTunesLib.IITTrackCollection
    Friend tvTracks As iTunesLib.IITTrackCollection
    Friend iTunesSrc As iTunesLib.IITSource

    Friend MLfs As FileStream
    Friend MLIfs As FileStream

    Friend MLbr As BinaryReader
    Friend MLbw As BinaryWriter

    Friend MLIsw As StreamWriter

    ' fonts 

    Friend rfont As Font
    Friend ifont As Font
    Friend bfont As Font
    Friend lfont As Font

    ' Archive Stuff

    Friend killSwitch As Boolean
    Friend killSearch As Boolean


    Friend archiveOpen As Boolean

    Friend sortFields() As String

    ''' <summary>
    ''' The fallback cover as a bitmap, and as bytes so it can be stored in archive entries.
    ''' </summary>
    Friend defaultCover As Bitmap
    Friend defaultCoverBytes As Byte() ' stored as array of bytes to bea saved in <cover> tab in archive info.
    Friend mooSound As Stream
    Friend decoding As Boolean      ' true when appdomain loaded to allow reading of .rar archives
    Friend changingActors As Boolean ' true when changing actors list and do not want change reflected to cast list
    Friend changingCast As Boolean ' true when changing cast list and do not want change reflected to actors list
    Friend errorReported As Boolean

    Friend lastDir As String
    Friend PosterH, PosterW As Integer ' TV show movie dimensions - for iTunes cover art
    Friend runOffline As Boolean

    Friend mp As MoviePlayer

    ''' <summary>
    ''' Upper bound 3 gives four strings, indexed 0 to 3.
    ''' </summary>
    Friend tagText(3) As String
    Friend flagLabels() As String
    Friend MLFlag As Byte

    Friend versionFileData As String

    ' regular expression strings
    Friend TVRemovalStrings As New List(Of String) ' When comparing filenames after removing TV show and squeezing spaces out of name
    Friend MovieRemovalStrings As New List(Of String) ' see above

    Friend formFont As Font ' Font used by Xml Mapper and Language Control Dialog

    ''' <summary>
    ''' Two-letter language codes. Language6292Codes below lists the same 21 languages in the same
    ''' order, so index i in both arrays names the same language.
    ''' </summary>
    Friend LanguageCodes() As ISOCode = {New ISOCode("en", "English"), New ISOCode("de", "German"), New ISOCode("fr", "French"), New ISOCode("es", "Spanish"),
        New ISOCode("it", "Italian"), New ISOCode("nl", "Dutch"), New ISOCode("sv", "Swedish"), New ISOCode("da", "Danish"), New ISOCode("no", "Norwegian"),
        New ISOCode("fi", "Finnish"), New ISOCode("pt", "Portuguese"), New ISOCode("pl", "Polish"), New ISOCode("cs", "Czech"), New ISOCode("hu", "Hungarian"),
        New ISOCode("el", "Greek"), New ISOCode("tr", "Turkish"), New ISOCode("ru", "Russian"), New ISOCode("he", "Hebrew"), New ISOCode("ja", "Japanese"),
        New ISOCode("ko", "Korean"), New ISOCode("zh", "Chinese")}    ' Not all languages codes supported by iTunes, but all in code
    ''' <summary>
    ''' Three-letter counterparts of LanguageCodes, in matching order.
    ''' </summary>
    Friend Language6292Codes() As ISOCode = {New ISOCode("eng", "English"), New ISOCode("deu", "German"), New ISOCode("fra", "French"), New ISOCode("spa", "Spanish"),
        New ISOCode("ita", "Italian"), New ISOCode("nld", "Dutch"), New ISOCode("swe", "Swedish"), New ISOCode("dan", "Danish"), New ISOCode("nor", "Norwegian"),
        New ISOCode("fin", "Finnish"), New ISOCode("por", "Portuguese"), New ISOCode("pol", "Polish"), New ISOCode("ces", "Czech"), New ISOCode("hun", "Hungarian"),
        New ISOCode("ell", "Greek"), New ISOCode("tur", "Turkish"), New ISOCode("rus", "Russian"), New ISOCode("heb", "Hebrew"), New ISOCode("jpn", "Japanese"),
        New ISOCode("kor", "Korean"), New ISOCode("zho", "Chinese")}    ' ISO-639-2 codes to support subtitles

    ''' <summary>
    ''' Each entry holds a country's display name, a two-letter code and a three-letter code. Note
    ''' that the United Kingdom uses "UK" rather than "GB".
    ''' </summary>
    Friend searchCountries() As searchCountryStruct = {New searchCountryStruct("United States", "US", "USA"), New searchCountryStruct("United Kingdom", "UK", "GBR"),
        New searchCountryStruct("Germany", "DE", "DEU"), New searchCountryStruct("France", "FR", "FRA"), New searchCountryStruct("Canada", "CA", "CAN"),
        New searchCountryStruct("Australia", "AU", "AUS"), New searchCountryStruct("New Zealand", "NZ", "NZL"), New searchCountryStruct("Ireland", "IE", "IRL"),
        New searchCountryStruct("Italy", "IT", "ITA"), New searchCountryStruct("Spain", "ES", "ESP"), New searchCountryStruct("Netherlands", "NL", "NLD"),
        New searchCountryStruct("Austria", "AT", "AUT"), New searchCountryStruct("Switzerland", "CH", "CHE"), New searchCountryStruct("Sweden", "SE", "SWE"),
        New searchCountryStruct("Denmark", "DK", "DNK"), New searchCountryStruct("Norway", "NO", "NOR"), New searchCountryStruct("Finland", "FI", "FIN"),
        New searchCountryStruct("Brazil", "BR", "BRA"), New searchCountryStruct("Mexico", "MX", "MEX"), New searchCountryStruct("Japan", "JP", "JPN")}

    ''' <summary>
    ''' The country currently chosen from searchCountries.
    ''' </summary>
    Friend searchCountry As searchCountryStruct

    ' looping through quotes in XML attributes
    Friend q As Char

    Friend boundary As String

    ' Xml Mapping Stuff

    Friend NFOMappingData() As XMLMapping
    Friend XMLMappingData() As XMLMapping
    Friend ProfileMappingData() As XMLMapping

    ' cover art Caches - all automatically increased by subroutines below as items are searched and found.

    ' saves the TVDB paths for the covers in the entire season. Saves several seconds for each query.
    Friend TVDBCachedPosters As New Dictionary(Of Integer, TVDBSeasonAltCovers) ' index is seriesID, season

    ' holds cover size and typeCode for covers found on ITMS. typeCode 0 means search for square cover
    ' tyeCode 1 means search for non-square cover. Uses artist|title as key
    Friend retrievedCovers As New Dictionary(Of String, RetrievedCover) ' Key is iTunes ID

    ' boilerplate for iTunes search
    Friend iTunesURL As String
    Friend iTunesArtURL As String

    ' Translation of seasonStrings
    Friend seasonStrings() As SeasonTranslate = {New SeasonTranslate("fr_FR", "Saison"), New SeasonTranslate("fr_CA", "Saison"), New SeasonTranslate("fr_CH", "Saison"),
        New SeasonTranslate("de_DE", "Staffel"), New SeasonTranslate("de_AT", "Staffel"), New SeasonTranslate("de_CH", "Staffel"), New SeasonTranslate("es_ES", "Temporada"),
        New SeasonTranslate("es_MX", "Temporada"), New SeasonTranslate("it_IT", "Stagione"), New SeasonTranslate("it_CH", "Stagione"), New SeasonTranslate("nl_NL", "Seizoen"),
        New SeasonTranslate("sv_SE", "Säsong"), New SeasonTranslate("da_DK", "Sæson"), New SeasonTranslate("no_NO", "Sesong"), New SeasonTranslate("fi_FI", "Kausi"),
        New SeasonTranslate("pt_BR", "Temporada")}
    ''' <summary>
    ''' TVDB session settings, plus series data cached by numeric series ID.
    ''' </summary>
    Friend TVDBDefaultLanguage As ISOCode
    Friend TVDBMirror As String
    Friend TVDBServerTime As Integer
    Friend TVDBSeriesCache As New Dictionary(Of Integer, TVDBCachedSeriesData)
    Friend TVDBAPIKey As String
    Friend TVDBRoot As String
    Friend TVDBToken As String
    ''' <summary>
    ''' iTunes series data uses the TVDB cache type but is keyed by a string rather than a numeric
    ''' ID.
    ''' </summary>
    Friend iTunesSeriesCache As New Dictionary(Of String, TVDBCachedSeriesData)
    Friend TMDBSeriesCache As New Collection
    Friend TVDBSeasonPosterCache As New Collection 'key is id number of season poster collection
    Friend TVDBSeasonsCache As New Collection 'key is id number of season collection
    Friend CoverArtURLCache As New Collection ' used for searching itunes

    Friend iTunesSearchStarted As Boolean

    ' TMDB options
    Friend TMDBToken As String

    Private TMDBApiKey_amp As String
    Private TMDBApiKey_question As String
    Private TMDBRootURL As String
    Private TMDBImageURL As String

    Friend TMDBSeriesCovers As New Dictionary(Of String, List(Of String)) ' key is search url, list is series ID numbers

    ' TVMaze options
    Private TVMazeRootURL As String

    Friend TVMazeSeriesCache As New Collection
    Friend TVMazeSeasonPosterCache As New Collection
    Friend TVMazeSeasonsCache As New Collection

    ''' <summary>
    ''' Episode-order lists cached per show: TVMaze keys them by numeric ID, TMDB by string.
    ''' </summary>
    Friend TVMazeDVDOrderCache As New Dictionary(Of Integer, List(Of TVMazeDVDOrder))
    Friend TMDBDVDOrderCache As New Dictionary(Of String, List(Of TVMazeDVDOrder))

    ' ChapterDB sutff

    Friend Const ChapterDBAPIKey As String = "YOUR_CHAPTERDB_API_KEY"
    Friend Const ChapterDBUserName As String = "sampleuser.example.com"
    ''' <summary>
    ''' Unlike the constant search path beside it, the root URL is a variable assigned at runtime.
    ''' </summary>
    Friend ChapterDBURLRoot As String
    Friend Const ChapterDBSearch As String = "/browse?Criteria.Title="

    ' where profiles are saved by name for each of the apps that are supported

    Friend ProfileCollection As Hashtable

    Friend countryRatingNames() As String
    ''' <summary>
    ''' Country rating tables, plus the names of the countries that have them.
    ''' </summary>
    Friend countryRatings As New List(Of CountryRating)

    ' ratings
    Friend MyMovieRatings(,) As NumberToRating

    Friend advisoryStrings() As String

    ' Preference Loaded Variables
    Friend checkForUpdates As Boolean
    Friend mooWhenDone As Boolean
    Friend disableArchive As Boolean
    Friend originalsInTrash As Boolean
    Friend originalsInDeleted As Boolean
    Friend camelCase As Boolean
    Friend stripInfo As Boolean
    Friend forceArtistsActors As Boolean
    Friend dontWriteArtists As Boolean
    Friend forceEpisodeTrack As Boolean
    Friend autoSearch As Boolean
    Friend getTVDB As Boolean
    Friend getTVMaze As Boolean
    Friend getTMDB As Boolean
    Friend getiTunes As Boolean
    Friend sendToITunes As Boolean
    Friend setDirectorForiTunes As Boolean
    Friend archiveOnly As Boolean
    Friend noConfirms As Boolean
    Friend shutSystemDownOnWrite As Boolean
    Friend shutDownOnWrite As Boolean
    Friend appleTVSync As Boolean
    Friend syncMovieLibrary As Boolean
    Friend saveTaggedInDirMovie As Boolean
    Friend saveTaggedInDirTV As Boolean
    Friend tagAndDeleteMovie As Boolean
    Friend tagAndDeleteTV As Boolean
    Friend stringSubstitution As Boolean
    ''' <summary>
    ''' Read by FileCopy and FileMove. When True, .mp4 and .m4v files go through MyOptimize instead
    ''' of a plain copy or move.
    ''' </summary>
    Friend enableNetworkStreaming As Boolean
    Friend iTunesSharing As Boolean
    Friend airedOverDVD As Boolean
    Friend tvdbAlternateOrder As Boolean
    Friend tvdbStreamingOrder As Boolean
    Friend tvdbProductionOrder As Boolean
    Friend autoCheckAll As Boolean
    Friend fileTagMovie As Boolean
    Friend fileTagTVShow As Boolean
    Friend titleTagMovie As Boolean
    Friend titleTagTVShow As Boolean
    Friend episodeTagTVShow As Boolean
    Friend twoDigits As Boolean
    Friend oneDigitSeason As Boolean
    Friend ellipsize As Boolean
    Friend linkShortToLong As Boolean
    Friend forceLongToShort As Boolean
    Friend forceShortToComment As Boolean
    Friend forceShortToTVSeriesDesc As Boolean
    Friend forceLongToComment As Boolean
    Friend forceLongToSubtitle As Boolean
    Friend forceShortToSubtitle As Boolean
    Friend forceShownameToArtist As Boolean
    Friend forceSeasonToDisc As Boolean
    Friend noTracks As Boolean
    Friend onlyUseFirstSource As Boolean
    Friend forceEpNameToTitle As Boolean
    Friend forceTVEpNameToShort As Boolean
    Friend forceEpNameToSubtitle As Boolean
    Friend dontWriteOnMultiple As Boolean
    Friend clearQAfterAutotagWrite As Boolean
    Friend writeAfterAutoTag As Boolean
    Friend exitOnAutoTag As Boolean
    Friend dontReplaceSearch As Boolean
    Friend saveCoverImage As Boolean
    Friend kodiImageFilename As Boolean
    Friend enableDebug As Boolean
    Friend checkForSquareCover As Boolean
    Friend XBMC As Boolean
    Friend XBMCTVOnly As Boolean
    Friend XBMCNoTVDate As Boolean
    Friend writeWDTVXMLFile As Boolean
    Friend writeNFOFile As Boolean
    Friend writeVsMetaFile As Boolean
    Friend dontUpdateTimestamp As Boolean
    Friend setCreationDate As Boolean
    Friend linkTVEpisodeToSortTitle As Boolean
    Friend forceTitleToSortTitle As Boolean
    Friend dontMatchTViTunes As Boolean
    Friend clearQAfterWrite As Boolean
    Friend includeCommentInCheckAll As Boolean
    Friend useiTunesCoverArt As Boolean
    Friend useGenericNames As Boolean
    Friend dontEllipActors As Boolean
    Friend dontCreateChapter As Boolean
    Friend dontRemoveBrackets As Boolean
    Friend enableVMCheck As Boolean
    Friend filterSearchOnYear As Boolean
    Friend includeCharacterNameInActors As Boolean
    Friend usingPrefFile As Boolean
    Friend stripArticlesForSort As Boolean
    Friend prefResizeCover As Boolean
    Friend prefResizeCoverMaintainAspectRatio As Boolean
    Friend prefResizeCoverByPercentage As Boolean
    Friend ignoreTitleInFile As Boolean
    Friend renameSRT As Boolean
    Friend useEpisodeCoverArt As Boolean
    Friend createKodiAttachment As Boolean
    ''' <summary>
    ''' Read by LockItemUpdate. When True, unlocking enables editing and writing but keeps
    ''' file-based tools such as copy, archive and presets disabled.
    ''' </summary>
    Friend virtualEntries As Boolean
    Friend waitOnHungThread As Boolean
    Friend noAttribution As Boolean
    Friend replaceInvalidFileChars As Boolean
    Friend fixPlex As Boolean
    Friend chapNoCopy As Boolean
    Friend catIDtoKeyword As Boolean
    Friend dontRename As Boolean
    Friend coversInAllLanguages As Boolean
    Friend createPlexMatchFile As Boolean
    Friend useEpisodeNameOverNumber As Boolean
    Friend showOpenFile As Boolean
    Friend showArchive As Boolean
    Friend showPresets As Boolean
    Friend showFrameGrabber As Boolean
    Friend showIMDB As Boolean
    Friend showCheckAll As Boolean
    Friend showWrite As Boolean
    Friend showAutotag As Boolean
    Friend showWatch As Boolean
    Friend showCopy As Boolean
    Friend dontWriteCatID As Boolean
    Friend tvdbExactMatch As Boolean
    Friend dontReadData As Boolean
    Friend preferPremieredInNFO As Boolean
    Friend returnAdultTitles As Boolean
    ''' <summary>
    ''' Target height, width and percentage for optional cover resizing, stored alongside the menu
    ''' size setting.
    ''' </summary>
    Friend prefResizeCoverHeight, prefResizeCoverWidth, prefResizeCoverPercentage, menuItemSize As Integer ' menuItemSize 0=small, 1=medium, 2=large

    Friend frameWidth720p As Integer = 1280
    Friend frameWidth1280p As Integer = 1920

    Friend defaultFileType As String
    Friend thisDefaultFileType As String

    Friend taggedDirTV As String
    Friend taggedDirMovie As String
    Friend taggedDirAlternate As String

    Friend virtualMpd As New MP4Data

    Friend regChecked As Boolean

    Friend systemDirectoryMoved As Boolean

    Friend XPSupport As Boolean

    Friend DontWriteTitle As Boolean 'special hack

    Friend ratings As String

    Friend MMDirectory As String

    Friend logFileDirectory As String

    Friend checkForUpdatesDays As Integer
    Friend lastBillboardVersion As Integer
    Friend Billboard As String

    Friend MP4DebugLevel As Integer


    ''' <summary>
    ''' .NET custom date format: four-digit year, then two-digit month and day, joined by hyphens.
    ''' Capital MM is the month; lowercase mm would mean minutes.
    ''' </summary>
    Friend dateString As String = "yyyy-MM-dd"

    Friend coverArtFilename As String

    Friend myEncoder As Imaging.Encoder
    ''' <summary>
    ''' A parameter set with room for exactly one entry, meant to carry the JPEG quality parameter
    ''' below.
    ''' </summary>
    Friend myEncoderParameters As New Imaging.EncoderParameters(1)
    ''' <summary>
    ''' JPEG quality 90 on the 0 to 100 scale used by GDI+. The L suffix makes it a Long, which
    ''' selects the quality overload of EncoderParameter.
    ''' </summary>
    Friend myEncoderParameter As New Imaging.EncoderParameter(Imaging.Encoder.Quality, 90L)
    Friend jpgEncoder As Imaging.ImageCodecInfo

    ''' <summary>
    ''' Object used only as a SyncLock target, so code that updates button text on different threads
    ''' runs one thread at a time.
    ''' </summary>
    Friend lockSetButtonText As New Object

    ' Copied from http://www.fileformat.info/info/unicode/category/So/list.htm
    Friend invalidFileCharReplacement As String

    ' Windows API

    Friend Const GW_HWNDNEXT As Integer = 2

    ''' <summary>
    ''' The class name is declared as IntPtr so IntPtr.Zero can be passed, which makes FindWindowA
    ''' match on window title alone.
    ''' </summary>
    Friend Declare Function FindWindowA Lib "user32.dll" (ByVal lpClassName As IntPtr, ByVal lpWindowName As String) As IntPtr
    Friend Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hwnd As IntPtr) As Boolean
    Friend Declare Function GetForegroundWindow Lib "user32.dll" () As IntPtr
    Friend Declare Function BringWindowToTop Lib "user32.dll" (ByVal hwnd As IntPtr) As Boolean
    ''' <summary>
    ''' ANSI alias. The caller must pass a pre-sized String buffer and its length in cch. The return
    ''' value is the number of characters copied, with 0 when the window has no title or the call
    ''' fails.
    ''' </summary>
    Friend Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As IntPtr, ByVal lpString As String, ByVal cch As Integer) As Integer
    Friend Declare Function GetParent Lib "user32" (ByVal hwnd As IntPtr) As IntPtr
    Friend Declare Function GetWindow Lib "user32" (ByVal hwnd As IntPtr, ByVal wCmd As Integer) As IntPtr
    Friend Const STANDARD_RIGHTS_REQUIRED As Integer = &HF0000
    Friend Const TOKEN_ASSIGN_PRIMARY As Integer = &H1
    Friend Const TOKEN_DUPLICATE As Integer = &H2
    Friend Const TOKEN_IMPERSONATE As Integer = &H4
    Friend Const TOKEN_QUERY As Integer = &H8
    Friend Const TOKEN_QUERY_SOURCE As Integer = &H10
    Friend Const TOKEN_ADJUST_GROUPS As Integer = &H40
    Friend Const TOKEN_ADJUST_PRIVILEGES As Integer = &H20
    Friend Const TOKEN_ADJUST_SESSIONID As Integer = &H100
    Friend Const TOKEN_ADJUST_DEFAULT As Integer = &H80
    ''' <summary>
    ''' ORs the standard rights with every token right. Here that is &amp;HF0000 plus the bits
    ''' &amp;H1 through &amp;H100, which sum to &amp;H1FF, giving &amp;HF01FF.
    ''' </summary>
    Friend Const TOKEN_ALL_ACCESS As Integer = (STANDARD_RIGHTS_REQUIRED) Or (TOKEN_ASSIGN_PRIMARY) Or (TOKEN_DUPLICATE) Or (TOKEN_IMPERSONATE) Or (TOKEN_QUERY) Or (TOKEN_QUERY_SOURCE) Or (TOKEN_ADJUST_PRIVILEGES) Or (TOKEN_ADJUST_GROUPS) Or (TOKEN_ADJUST_DEFAULT) Or (TOKEN_ADJUST_SESSIONID)

    ''' <summary>
    ''' SetLastError lets Marshal.GetLastWin32Error report why the call failed. A handle obtained
    ''' here has to be released with CloseHandle.
    ''' </summary>
    <DllImport("advapi32.dll", SetLastError:=True)>
    Friend Function OpenProcessToken(ByVal ProcessHandle As IntPtr, ByVal DesiredAccess As UInteger, ByRef TokenHandle As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Releases a kernel handle such as the token from OpenProcessToken. It returns False on
    ''' failure, with the reason available through GetLastWin32Error.
    ''' </summary>
    <DllImport("kernel32.dll", SetLastError:=True)>
    Friend Function CloseHandle(ByVal hObject As IntPtr) As Boolean
    End Function

End Module
