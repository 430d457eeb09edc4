' Clears or writes the metadata tags of MP4, MKV, WMV and AVI files. The NukeTags functions take
' an MP4Data, empty every supported field, and hand the result to that format's writer; the MP4
' variant works through a native MP4V2Wrapper file handle instead of a tag structure. AVIWrite and
' WMVWrite read from the shared threadMPD record and option flags, fill only the fields that are
' toggled, write, and report through threadStatus and killSwitch. For unregistered users, useCount
' is incremented and stored; once it exceeds maxUseCount, the write subs exit before writing and
' the MP4 clear returns False. Option Compare Text makes every string = and <> comparison here
' case-insensitive.
Option Compare Text
Option Strict On
Option Explicit On
Imports HtmlAgilityPack
Imports Microsoft.VisualBasic.FileIO
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports System.IO.IsolatedStorage
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.XPath
Imports System.Timers
Imports System.Security.Permissions
Imports System.Web
Imports System.Deployment.Application
Imports System.Reflection
Imports System.Linq
Imports System.Management
Imports System.Threading.Thread
Imports System.ComponentModel
Imports System.IO
Imports System.Security.Cryptography
Imports MetaX.My.Resources

Partial Module [Global]

    ''' <summary>
    ''' Opens the file for modification, clears the tags, and stores them only when both gauntlet
    ''' checks pass. It returns True when the steps finish, but False when the open fails, the gate
    ''' rejects the call or an exception occurs.
    ''' </summary>
    Friend Function MP4V2NukeTags(ByVal mpd As MP4Data) As Boolean
        Dim success As Boolean
        Dim hFile As IntPtr = IntPtr.Zero
        Dim vbtags As New MP4V2Wrapper.VBMP4Tags
        Dim hp As IntPtr
        Dim td As MP4V2Wrapper.trackDisk

        Dim filename As String = mpd.Filename
        Dim fi As New System.IO.FileInfo(filename)
        Dim lwdt As Date = fi.LastWriteTime
        Try
            ' The path is passed as UTF-8 bytes. A zero handle means the open failed, and the
            ' read-only check below only picks which message is logged.
            hFile = MP4V2Wrapper.MP4Modify(SafeUTF8GetBytes(filename), 0, 0)
            If hFile = IntPtr.Zero Then
                If System.IO.FileAttributes.ReadOnly = (System.IO.File.GetAttributes(filename) And System.IO.FileAttributes.ReadOnly) Then
                    LogError(filename & LA_String130)
                Else
                    LogError(LA_String46 & filename)
                End If
                Return False
            End If

            ' hp is the tag structure that all MP4TagsSet calls edit, and VBMP4TagsStore later
            ' writes it back to hFile. vbtags is filled from the file separately.
            hp = MP4V2Wrapper.VBMP4TagsAlloc()
            MP4V2Wrapper.VBMP4TagsFetch(vbtags, hFile)

            '*** ID
            MP4V2Wrapper.MP4TagsSetName(hp, Nothing)
            ' Setters that take hp only stage a change until the store call, while
            ' MP4XtraTagsRemove and the VBMP4Set calls act on hFile directly.
            MP4V2Wrapper.MP4TagsSetArtist(hp, Nothing)
            MP4V2Wrapper.MP4TagsSetReleaseDate(hp, Nothing)
            MP4V2Wrapper.MP4TagsSetGenre(hp, Nothing)
            MP4V2Wrapper.MP4XtraTagsRemove(hFile, "WM/Genre")
            MP4V2Wrapper.MP4TagsSetDescription(hp, Nothing)
            MP4V2Wrapper.MP4TagsSetLongDescription(hp, Nothing)
            MP4V2Wrapper.MP4XtraTagsRemove(hFile, "WM/SubTitle")
            MP4V2Wrapper.VBMP4SetRating(Nothing, hFile)
            MP4V2Wrapper.MP4XtraTagsRemove(hFile, "WM/ParentalRating")
            MP4V2Wrapper.MP4XtraTagsRemove(hFile, "WM/ParentalRatingReason")
            MP4V2Wrapper.VBMP4SetKind(Nothing, hFile)
            MP4V2Wrapper.VBMP4SetMOVI(Nothing, hFile)
            MP4V2Wrapper.MP4XtraTagsRemove(hFile, "WM/Director")
            MP4V2Wrapper.MP4XtraTagsRemove(hFile, "WM/Producer")
            MP4V2Wrapper.MP4XtraTagsRemove(hFile, "WM/SharedUserRating")
            MP4V2Wrapper.MP4XtraTagsRemove(hFile, "WM/Writer")


            '*** End of ID

            If gauntlet AndAlso (registeredUser OrElse useCount <= maxUseCount) Then
                ' Reached only when gauntlet is set and the user is registered or useCount is at
                ' most maxUseCount: with maxUseCount 10, useCount 10 passes and 11 returns False.
                MP4V2Wrapper.MP4TagsSetAlbum(hp, Nothing)
                MP4V2Wrapper.MP4TagsSetAlbumArtist(hp, Nothing)
                MP4V2Wrapper.MP4TagsSetTVShow(hp, Nothing)
                ' The integer season and episode setters receive -1 where the string setters
                ' receive Nothing.
                MP4V2Wrapper.MP4TagsSetTVSeason(hp, -1)
                MP4V2Wrapper.MP4TagsSetTVEpisode(hp, -1)
                MP4V2Wrapper.MP4TagsSetTVEpisodeID(hp, Nothing)
                MP4V2Wrapper.MP4TagsSetTVNetwork(hp, Nothing)
                MP4V2Wrapper.MP4TagsSetSDES(hp, Nothing)
                MP4V2Wrapper.MP4TagsSetSortName(hp, Nothing)
                MP4V2Wrapper.MP4TagsSetSortArtist(hp, Nothing)
                MP4V2Wrapper.MP4TagsSetSortTVShow(hp, Nothing)
                MP4V2Wrapper.MP4TagsSetSortAlbum(hp, Nothing)
                MP4V2Wrapper.MP4TagsSetSortAlbumArtist(hp, Nothing)
                MP4V2Wrapper.MP4TagsSetCategory(hp, Nothing)
                MP4V2Wrapper.MP4TagsSetKeywords(hp, Nothing)
                MP4V2Wrapper.MP4XtraTagsRemove(hFile, "WM/Category")
                MP4V2Wrapper.MP4XtraTagsRemove(hFile, "WM/Copyright")
                MP4V2Wrapper.MP4TagsSetCopyright(hp, Nothing)
                MP4V2Wrapper.MP4XtraTagsRemove(hFile, "Copyright")
                MP4V2Wrapper.MP4TagsSetGrouping(hp, Nothing)
                MP4V2Wrapper.MP4TagsSetEncodingTool(hp, Nothing)
                MP4V2Wrapper.MP4TagsSetEncodedBy(hp, Nothing)
                MP4V2Wrapper.MP4XtraTagsRemove(hFile, "WM/EncodedBy")
                MP4V2Wrapper.MP4TagsSetComments(hp, Nothing)
                ' td is never assigned, so its default value is passed to both the track and the
                ' disk setters.
                MP4V2Wrapper.MP4TagsSetTrack(hp, td)
                MP4V2Wrapper.MP4TagsSetDisk(hp, td)
                MP4V2Wrapper.MP4XtraTagsRemove(hFile, "Description")
                MP4V2Wrapper.VBMP4ClearContentRating()
                MP4V2Wrapper.VBMP4ClearPodcast()
                MP4V2Wrapper.VBMP4ClearGapless()
                MP4V2Wrapper.VBMP4ClearCompilation()
                MP4V2Wrapper.MP4TagsSetHDVideo(hp, &HFF)
                MP4V2Wrapper.MP4TagsSetContentID(hp, -1)
                MP4V2Wrapper.MP4TagsRemoveArtwork(hp, 0)

                ' The staged hp changes reach the file only if gauntlet still holds and
                ' extraCheck() succeeds; otherwise the function goes on without storing and still
                ' returns True.
                If gauntlet AndAlso extraCheck() Then
                    MP4V2Wrapper.VBMP4TagsStore(hp, hFile)
                End If
            Else
                Return False
            End If

            ' The count is raised and persisted after the clearing steps, even when the store was
            ' skipped.
            If registeredUser = False Then
                useCount += 1
                StoreCount(useCount)
            End If

            ' success is set before the close so the Finally block does not close the handle a
            ' second time. Every early Return or exception leaves success False, and the Finally
            ' close runs instead.
            MP4V2Wrapper.VBMP4TagsFree(vbtags)
            success = True
            MP4V2Wrapper.MP4Close(hFile)
        Catch ex As Exception
            LogError(LA_String136 & ex.Message & ex.StackTrace)
            Return False
        Finally
            If success = False Then
                MP4V2Wrapper.MP4Close(hFile)
            End If
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Builds an MKV tag set with every supported text field emptied, both numeric TV fields set to
    ''' -1, and cover art and chapters set to Nothing. Each field has its toggle set so the writer
    ''' applies it.
    ''' </summary>
    Friend Function MKVNukeTags(ByVal mpd As MP4Data) As Boolean
        Dim mkvtags As New MKVLibrary.MKVLib.MKVTags
        Dim filename As String = mpd.Filename
        Dim fi As New System.IO.FileInfo(filename)
        Dim lwdt As Date = fi.LastWriteTime
        Try
            ' Each value is paired with a True toggle, the same flag the write subs set only for
            ' fields they fill.
            mkvtags.name = ""
            mkvtags.nameToggle = True
            mkvtags.artist = ""
            mkvtags.artistToggle = True
            mkvtags.releaseDate = ""
            mkvtags.releaseDateToggle = True
            mkvtags.genre = ""
            mkvtags.genreToggle = True
            mkvtags.description = ""
            mkvtags.descriptionToggle = True
            mkvtags.longDescription = ""
            mkvtags.longDescriptionToggle = True
            mkvtags.contentRating = ""
            mkvtags.contentRatingToggle = True
            mkvtags.kind = ""
            mkvtags.kindToggle = True
            mkvtags.director = ""
            mkvtags.directorToggle = True
            mkvtags.producer = ""
            mkvtags.producerToggle = True
            mkvtags.screenWriter = ""
            mkvtags.screenwriterToggle = True
            mkvtags.studio = ""
            mkvtags.studioToggle = True
            mkvtags.TVEpisode = -1
            mkvtags.TVEpisodeToggle = True
            mkvtags.TVSeason = -1
            mkvtags.TVSeasonToggle = True
            mkvtags.TVShowName = ""
            mkvtags.TVShowNameToggle = True
            mkvtags.TVEpisodeTitle = ""
            mkvtags.TVEpisodeTitleToggle = True
            mkvtags.sortName = ""
            mkvtags.sortNameToggle = True
            mkvtags.keywords = ""
            mkvtags.keywordsToggle = True
            mkvtags.copyright = ""
            mkvtags.copyrightToggle = True
            mkvtags.encodingTool = ""
            mkvtags.encodingToolToggle = True
            mkvtags.encodedBy = ""
            mkvtags.encodedByToggle = True
            mkvtags.comment = ""
            mkvtags.commentToggle = True
            mkvtags.coverArt.data = Nothing
            mkvtags.coverArtToggle = True
            mkvtags.chapters = Nothing
            mkvtags.chaptersToggle = True

            ' The writer's result goes to the shared threadStatus, not to this function's return
            ' value, so callers need threadStatus to know whether the MKV write succeeded.
            threadStatus = MKVLibrary.MKVLib.WriteMKV(filename, mkvtags, "")
        Catch ex As MKVLibrary.MKVLibException
            LogError(LA_String137 & ex.Message)
            Exit Try
        Catch exx As System.UnauthorizedAccessException
            LogError(LA_String138 & threadMPD.Filename & LA_String139)
        Catch ex As Exception
            ' The error is logged only when CheckAvailVirtualMemory() returns True, but
            ' threadStatus is cleared either way.
            If CheckAvailVirtualMemory() Then LogError(LA_String136 & ex.Message & ex.StackTrace)
            threadStatus = False
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Empties the WMV fields, including both IDs, cover art and chapters, and writes them with
    ''' WriteWMVTags. threadStatus is changed only when an unexpected exception occurs.
    ''' </summary>
    Friend Function WMVNukeTags(ByVal mpd As MP4Data) As Boolean
        Dim wmvTags As New WMVLibrary.mainClass.WMVTags
        Dim filename As String = mpd.Filename
        Dim fi As New System.IO.FileInfo(filename)
        Dim lwdt As Date = fi.LastWriteTime
        Try
            wmvTags.title = ""
            wmvTags.titleToggle = True
            wmvTags.albumArtist = ""
            wmvTags.albumArtistToggle = True
            wmvTags.category = ""
            wmvTags.categoryToggle = True
            wmvTags.releaseDate = ""
            wmvTags.releaseDateToggle = True
            wmvTags.genre = ""
            wmvTags.genreToggle = True
            wmvTags.description = ""
            wmvTags.descriptionToggle = True
            wmvTags.contentRating = ""
            wmvTags.contentRatingToggle = True
            wmvTags.kind = ""
            wmvTags.kindToggle = True
            wmvTags.director = ""
            wmvTags.directorToggle = True
            ' Star rating is numeric, so 0 is written in place of an empty string.
            wmvTags.starRating = 0
            wmvTags.starRatingToggle = True
            wmvTags.producer = ""
            wmvTags.producerToggle = True
            wmvTags.screenWriter = ""
            wmvTags.screenWriterToggle = True
            wmvTags.copyright = ""
            wmvTags.copyrightToggle = True
            wmvTags.contentID = ""
            wmvTags.contentIDToggle = True
            wmvTags.collectionID = ""
            wmvTags.collectionIDToggle = True
            wmvTags.encodingTool = ""
            wmvTags.encodingToolToggle = True
            wmvTags.encodedBy = ""
            wmvTags.encodedByToggle = True
            wmvTags.coverArt.data = Nothing
            wmvTags.coverArtToggle = True
            wmvTags.chapters = Nothing
            wmvTags.chaptersToggle = True

            ' WriteWMVTags returns no status here, so success is judged only by the absence of an
            ' exception.
            WMVLibrary.mainClass.WriteWMVTags(filename, wmvTags)
        Catch ex As WMVLibrary.WMVLibException
            LogError(LA_String140 & ex.Message)
            Exit Try
        Catch exx As System.UnauthorizedAccessException
            LogError(LA_String138 & mpd.Filename & LA_String139)
        Catch ex As Exception
            LogError(LA_String136 & ex.Message & ex.StackTrace)
            threadStatus = False
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Empties the AVI text fields and writes them. This is a smaller set than MKV or WMV, with no
    ''' cover art, chapters or TV fields.
    ''' </summary>
    Friend Function AVINukeTags(ByVal mpd As MP4Data) As Boolean
        Dim aviTags As New AVILibrary.AVILib.AVITags
        Dim filename As String = mpd.Filename
        Dim fi As New System.IO.FileInfo(filename)
        Dim lwdt As Date = fi.LastWriteTime
        Try
            aviTags.name = ""
            aviTags.nameToggle = True
            aviTags.artist = ""
            aviTags.artistToggle = True
            aviTags.releaseDate = ""
            aviTags.releaseDateToggle = True
            aviTags.genre = ""
            aviTags.genreToggle = True
            aviTags.contentRating = ""
            aviTags.contentRatingToggle = True
            aviTags.producer = ""
            aviTags.producerToggle = True
            aviTags.screenwriter = ""
            aviTags.screenwriterToggle = True
            aviTags.studio = ""
            aviTags.studioToggle = True
            aviTags.keywords = ""
            aviTags.keywordsToggle = True
            aviTags.copyright = ""
            aviTags.copyrightToggle = True
            aviTags.encodingTool = ""
            aviTags.encodingToolToggle = True
            aviTags.encodedBy = ""
            aviTags.encodedByToggle = True
            aviTags.comment = ""
            aviTags.commentToggle = True

            ' As with MKV, the actual write result goes to threadStatus, while the return value
            ' reports only whether an unexpected exception occurred.
            threadStatus = AVILibrary.AVILib.WriteAVI(filename, aviTags)
        Catch ex As AVILibrary.AVILibException
            LogError(LA_String141 & ex.Message)
            Exit Try
        Catch exx As System.UnauthorizedAccessException
            LogError(LA_String138 & threadMPD.Filename & LA_String139)
        Catch ex As Exception
            LogError(LA_String136 & ex.Message & ex.StackTrace)
            threadStatus = False
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Builds AVI tags from threadMPD and the global option flags, then writes them. Each field is
    ''' copied when autoCheckAll is on or its own toggle is set. It changes threadMPD's Cast and
    ''' Genre as a side effect, and it reports the result through threadStatus rather than a return
    ''' value.
    ''' </summary>
    Friend Sub AVIWrite(Optional ByVal copy As Boolean = False)
        Dim aviTags As New AVILibrary.AVILib.AVITags
        Try

            ' DontWriteTitle overrides autoCheckAll, so the title is left out even when every
            ' field is otherwise selected.
            If Not DontWriteTitle Then
                If autoCheckAll OrElse threadMPD.TitleToggle Then
                    aviTags.name = NormalizeString(threadMPD.NameFromFormat("Title"), False)
                    aviTags.nameToggle = True
                End If
            End If

            If autoCheckAll OrElse threadMPD.ActorsToggle Then
                If threadMPD.Actors = "" Then
                    aviTags.artist = ""
                Else
                    ' RemoveThumb is applied before the length check, so the limit counts the
                    ' stripped text.
                    Dim strippedArtist = RemoveThumb(threadMPD.Actors)
                    'truncate stripped artist if > 254 chars
                    If strippedArtist.Length > 254 AndAlso Not dontEllipActors Then
                        ' A 300-character string becomes its first 250 characters plus "...",
                        ' giving 253 characters, which fits the 254 limit. dontEllipActors keeps
                        ' the full text.
                        strippedArtist = strippedArtist.Substring(0, 250) & "..."
                    End If
                    ' Runs before the Cast block below, so that block then writes this value as
                    ' the cast, subject to its own truncation check.
                    If forceArtistsActors Then threadMPD.Cast = strippedArtist
                    ' With dontWriteArtists set, artist keeps its default value but its toggle is
                    ' still set to True below.
                    If Not dontWriteArtists Then aviTags.artist = NormalizeString(strippedArtist, False)
                End If
                aviTags.artistToggle = True
            End If

            If autoCheckAll OrElse threadMPD.CastToggle Then
                If threadMPD.Cast = "" Then
                    aviTags.cast = ""
                Else
                    'truncate cast if > 254 chars
                    If threadMPD.Cast.Length > 254 AndAlso Not dontEllipActors Then
                        ' Cast is shortened in threadMPD itself, so later users of the record see
                        ' the shortened text.
                        threadMPD.Cast = threadMPD.Cast.Substring(0, 250) & "..."
                    End If
                    aviTags.cast = NormalizeString(threadMPD.Cast, False)
                End If
                aviTags.castToggle = True
            End If

            If autoCheckAll OrElse threadMPD.MovieDateToggle Then
                aviTags.releaseDate = threadMPD.MovieDate
                aviTags.releaseDateToggle = True
            End If

            If autoCheckAll OrElse threadMPD.GenreToggle Then
                If threadMPD.Genre = "" Then
                    aviTags.genre = ""
                Else
                    ' The replacement is stored back into threadMPD: with ";" as the separator,
                    ' "Drama,Comedy" becomes "Drama;Comedy". An empty Genre skips it.
                    If peopleSepChar <> "," Then threadMPD.Genre = threadMPD.Genre.Replace(",", peopleSepChar)
                    aviTags.genre = threadMPD.Genre
                End If
                aviTags.genreToggle = True
            End If

            If autoCheckAll OrElse threadMPD.RatingToggle Then
                aviTags.contentRating = threadMPD.Rating
                aviTags.contentRatingToggle = True
            End If

            If autoCheckAll OrElse threadMPD.ScreenWriterToggle Then
                aviTags.screenwriter = threadMPD.Screenwriter
                aviTags.screenwriterToggle = True
            End If

            If autoCheckAll OrElse threadMPD.StudioToggle Then
                aviTags.studio = threadMPD.Studio
                aviTags.studioToggle = True
            End If

            If autoCheckAll OrElse threadMPD.ProducerToggle Then
                aviTags.producer = threadMPD.Producer
                aviTags.producerToggle = True
            End If

            ' Past the limit, the sub exits before anything is written and threadStatus is left
            ' unchanged. Fields already filled above are discarded.
            If registeredUser = False AndAlso useCount > maxUseCount Then
                Exit Sub
            Else
                ' This group follows only each field's own toggle; autoCheckAll does not select
                ' it.
                If threadMPD.KeywordToggle Then
                    aviTags.keywords = NormalizeString(threadMPD.Keyword, False)
                    aviTags.keywordsToggle = True
                End If

                If threadMPD.CopyrightToggle Then
                    aviTags.copyright = NormalizeString(threadMPD.Copyright, False)
                    aviTags.copyrightToggle = True
                End If

                If threadMPD.EncodingToolToggle Then
                    aviTags.encodingTool = threadMPD.EncodingTool
                    aviTags.encodingToolToggle = True
                End If

                If threadMPD.EncodedByToggle Then
                    aviTags.encodedBy = threadMPD.EncodedBy
                    aviTags.encodedByToggle = True
                End If

                If threadMPD.CommentToggle Then
                    aviTags.comment = NormalizeString(threadMPD.Comment, False)
                    aviTags.commentToggle = True
                End If
            End If
            ' The count rises before the write, so it is also counted when WriteAVI then fails.
            If registeredUser = False Then
                useCount += 1
                StoreCount(useCount)
            End If

            ' Stores the library's boolean result directly as threadStatus.
            threadStatus = AVILibrary.AVILib.WriteAVI(threadMPD.Filename, aviTags)
        Catch ex As AVILibrary.AVILibException
            ' The message box appears only when CheckAvailVirtualMemory() returns True. killSwitch
            ' and threadStatus are set on either catch path regardless.
            If CheckAvailVirtualMemory() Then MsgBox(LA_String142 & threadMPD.Filename & LA_String8 & ex.Message & crlf & LA_String143 & threadMPD.Filename & LA_String144 & LA_String147)
            killSwitch = True
            threadStatus = False
            Exit Sub
        Catch ex As Exception
            If CheckAvailVirtualMemory() Then MsgBox(LA_String142 & threadMPD.Filename & LA_String8 & ex.Message & LA_String148 & ex.StackTrace & crlf & LA_String143 & threadMPD.Filename & LA_String144 & LA_String147)
            killSwitch = True
            threadStatus = False
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Re-encodes cover as JPEG into mw, using the shared jpgEncoder and myEncoderParameters. If
    ''' either argument is Nothing, it does nothing. A failure is only logged, which can leave mw
    ''' partly written or empty.
    ''' </summary>
    Friend Sub BitmapToMemoryStream(ByRef cover As Image, ByRef mw As MemoryStream)
        Dim mySavedCover As Bitmap
        Try
            If cover IsNot Nothing AndAlso mw IsNot Nothing Then
                ' The image is copied into a new Bitmap and the copy is what gets saved. The copy
                ' is then disposed here, while the caller's image is not touched.
                mySavedCover = New Bitmap(cover)
                mySavedCover.Save(mw, jpgEncoder, myEncoderParameters)
                mySavedCover.Dispose()
                mySavedCover = Nothing
            End If
        Catch ex As Exception
            LogError("Could not save cover to memorystream.")
        End Try
    End Sub
    ''' <summary>
    ''' Returns the JPEG bytes of img. It returns Nothing when img is Nothing or when the stream
    ''' length cannot be converted to Integer.
    ''' </summary>
    Friend Function BitmapToByteArray(ByVal img As Image) As Byte()
        Dim myStream As MemoryStream = New MemoryStream
        Dim byt() As Byte = Nothing
        Dim bytesRead As Integer
        Try
            If img IsNot Nothing Then
                BitmapToMemoryStream(img, myStream)
                ' Saving leaves the position at the end of the stream, so it is rewound before
                ' reading.
                myStream.Seek(0, SeekOrigin.Begin)
                ' Array.Resize creates the array from Nothing. If the save failed and the stream
                ' is empty, the result is a zero-length array rather than Nothing.
                Array.Resize(byt, CType(myStream.Length, Integer))
                ' A lengths above Integer.MaxValue throws on this conversion, and the catch then
                ' leaves byt as Nothing.
                bytesRead = myStream.Read(byt, 0, CType(myStream.Length, Integer))
            End If
        Catch ex As Exception
            LogError("Could not save bitmap to a byte array.  " & ex.Message)
        End Try
        Return byt
    End Function
    ''' <summary>
    ''' The WMV counterpart of AVIWrite. It has more fields, chapters and cover art, and it sets
    ''' threadStatus True itself once WriteWMVTags returns. Unlike AVIWrite, the title is not
    ''' subject to DontWriteTitle.
    ''' </summary>
    Friend Sub WMVWrite(Optional ByVal copy As Boolean = False)
        Dim wmvTags As New WMVLibrary.mainClass.WMVTags
        Try
            If autoCheckAll OrElse threadMPD.TitleToggle Then
                wmvTags.title = NormalizeString(threadMPD.NameFromFormat("Title"), False)
                wmvTags.titleToggle = True
            End If

            If autoCheckAll OrElse threadMPD.ActorsToggle Then
                If threadMPD.Actors = "" Then
                    wmvTags.albumArtist = ""
                Else
                    ' Artist truncation and forceArtistsActors behave as in AVIWrite, but here the
                    ' result goes to albumArtist and is always written when that field is
                    ' selected.
                    Dim strippedArtist = RemoveThumb(threadMPD.Actors)
                    'truncate stripped artist if > 254 chars
                    If strippedArtist.Length > 254 AndAlso Not dontEllipActors Then
                        strippedArtist = strippedArtist.Substring(0, 250) & "..."
                    End If
                    If forceArtistsActors Then threadMPD.Cast = strippedArtist
                    wmvTags.albumArtist = NormalizeString(strippedArtist, False)
                End If
                wmvTags.albumArtistToggle = True
            End If

            If autoCheckAll OrElse threadMPD.MovieDateToggle Then
                wmvTags.releaseDate = threadMPD.MovieDate
                wmvTags.releaseDateToggle = True
            End If

            If autoCheckAll OrElse threadMPD.GenreToggle Then
                If threadMPD.Genre = "" Then
                    wmvTags.genre = ""
                Else
                    If peopleSepChar <> "," Then threadMPD.Genre = threadMPD.Genre.Replace(",", peopleSepChar)
                    wmvTags.genre = threadMPD.Genre
                End If
                wmvTags.genreToggle = True
            End If

            If autoCheckAll OrElse threadMPD.LongDescriptionToggle Then
                ' The long description is rebuilt by CreateLongDescription and saved back into
                ' threadMPD before it is used as the WMV description.
                threadMPD.LongDescription = CreateLongDescription(threadMPD)
                wmvTags.description = threadMPD.LongDescription
                wmvTags.descriptionToggle = True
            End If

            If autoCheckAll OrElse threadMPD.RatingToggle Then
                wmvTags.contentRating = threadMPD.Rating
                wmvTags.contentRatingToggle = True
            End If

            If autoCheckAll OrElse threadMPD.KindToggle Then
                wmvTags.kind = threadMPD.Kind
                wmvTags.kindToggle = True
            End If

            If autoCheckAll OrElse threadMPD.CategoryToggle Then
                wmvTags.category = threadMPD.Category
                wmvTags.categoryToggle = True
            End If

            If autoCheckAll OrElse threadMPD.StarRatingToggle Then
                ' StarRating is used as an index into ratingStarValues, so it must lie within that
                ' array's bounds.
                wmvTags.starRating = ratingStarValues(threadMPD.StarRating)
                wmvTags.starRatingToggle = True
            End If

            If autoCheckAll OrElse threadMPD.DirectorToggle Then
                wmvTags.director = threadMPD.Director
                wmvTags.directorToggle = True
            End If

            If autoCheckAll OrElse threadMPD.ProducerToggle Then
                wmvTags.producer = threadMPD.Producer
                wmvTags.producerToggle = True
            End If

            If autoCheckAll OrElse threadMPD.ScreenWriterToggle Then
                wmvTags.screenWriter = threadMPD.Screenwriter
                wmvTags.screenWriterToggle = True
            End If

            ' Past the limit, the sub exits without writing and leaves threadStatus unchanged.
            If registeredUser = False AndAlso useCount > maxUseCount Then
                Exit Sub
            Else
                ' Like AVIWrite, this group follows only its own toggles, except chapters and
                ' cover, which also respond to autoCheckAll.
                If threadMPD.SortNameToggle Then
                    wmvTags.albumSortOrder = NormalizeString(threadMPD.SortName, False)
                    wmvTags.albumSortOrderToggle = True
                End If

                If threadMPD.CopyrightToggle Then
                    wmvTags.copyright = NormalizeString(threadMPD.Copyright, False)
                    wmvTags.copyrightToggle = True
                End If

                If threadMPD.EncodingToolToggle Then
                    wmvTags.encodingTool = threadMPD.EncodingTool
                    wmvTags.encodingToolToggle = True
                End If

                If threadMPD.EncodedByToggle Then
                    wmvTags.encodedBy = threadMPD.EncodedBy
                    wmvTags.encodedByToggle = True
                End If

                If threadMPD.CNIDToggle Then
                    wmvTags.collectionID = threadMPD.CNID.ToString
                    wmvTags.collectionIDToggle = True
                End If

                If autoCheckAll OrElse threadMPD.ChaptersToggle Then
                    If threadMPD.Chapters IsNot Nothing Then
                        ' Chapters are copied by title and duration only. When threadMPD.Chapters
                        ' is Nothing, the toggle stays unset and the file's chapters are not part
                        ' of the write.
                        Array.Resize(wmvTags.chapters, threadMPD.Chapters.Length)
                        For i1 As Integer = 0 To threadMPD.Chapters.Length - 1
                            wmvTags.chapters(i1).title = threadMPD.Chapters(i1).title
                            wmvTags.chapters(i1).duration = threadMPD.Chapters(i1).duration
                        Next
                        wmvTags.chaptersToggle = True
                    End If
                End If

                If autoCheckAll OrElse threadMPD.CoverToggle Then
                    Dim data() As Byte
                    ' The toggle is set before any checks, so it stays True even when no cover
                    ' data is assigned below.
                    wmvTags.coverArtToggle = True
                    If threadMPD.Cover IsNot Nothing Then
                        ' A cover equal to defaultCoverBytes is skipped, leaving coverArt without
                        ' new data.
                        If CompareCovers(threadMPD.Cover, defaultCoverBytes) = False Then
                            If useiTunesCoverArt Then
                                If GetiTunesCoverArtURLFromQueue() <> "" Then
                                    ' If a URL is queued but no bytes yet, the art is downloaded
                                    ' and queued first. Bytes from the queue take priority, then
                                    ' coverArtFilename, then threadMPD.Cover.
                                    If GetiTunesCoverArtFromQueue() Is Nothing Then SetiTunesCoverArtToQueue(GetCoverArt(GetiTunesCoverArtURLFromQueue()))
                                End If
                                If GetiTunesCoverArtFromQueue() IsNot Nothing Then
                                    data = GetiTunesCoverArtFromQueue()
                                ElseIf coverArtFilename IsNot Nothing Then
                                    data = BitmapByteArrayFromFile(coverArtFilename)
                                Else
                                    data = threadMPD.Cover
                                End If
                            ElseIf coverArtFilename IsNot Nothing Then
                                data = BitmapByteArrayFromFile(coverArtFilename)
                            Else
                                data = threadMPD.Cover
                            End If
                            wmvTags.coverArt = New WMVLibrary.mainClass.coverData
                            wmvTags.coverArt.data = data
                            ' The MIME type is "image/jpeg" whichever of the three sources
                            ' supplied the bytes.
                            wmvTags.coverArt.mimeType = "image/jpeg"
                            wmvTags.coverArtToggle = True
                        End If

                    End If
                End If
            End If
            ' As in AVIWrite, the use is counted before the write is attempted.
            If registeredUser = False Then
                useCount += 1
                StoreCount(useCount)
            End If

            WMVLibrary.mainClass.WriteWMVTags(threadMPD.Filename, wmvTags)

            ' Reached only if WriteWMVTags did not throw.
            threadStatus = True
        Catch ex As WMVLibrary.WMVLibException
            If CheckAvailVirtualMemory() Then MsgBox(LA_String142 & threadMPD.Filename & LA_String8 & ex.Message & LA_String148 & ex.StackTrace & crlf & LA_String143 & threadMPD.Filename & LA_String144 & LA_String147)
            ' Both catch paths show the same message, set killSwitch and clear threadStatus. The
            ' message box depends on CheckAvailVirtualMemory(), but the flags do not.
            killSwitch = True
            threadStatus = False
        Catch ex As Exception
            If CheckAvailVirtualMemory() Then MsgBox(LA_String142 & threadMPD.Filename & LA_String8 & ex.Message & LA_String148 & ex.StackTrace & crlf & LA_String143 & threadMPD.Filename & LA_String144 & LA_String147)
            killSwitch = True
            threadStatus = False
        End Try
    End Sub
End Module
