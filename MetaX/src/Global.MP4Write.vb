' Writes the metadata held in the shared threadMPD record into an MP4 file through MP4V2Wrapper,
' and reports the outcome in the shared threadStatus and killSwitch flags. The file is opened with
' MP4Modify. Standard fields are set on a separately allocated tag buffer (taghandle), while
' extended WM/ strings, the movie atom, rating, kind, chapters and track language are written
' against the file handle directly. Fields are gated by autoCheckAll or their own toggle, some by
' the toggle alone, and an empty value usually clears the field. The buffer reaches VBMP4TagsStore
' only near the end, and the handle is closed either in the main path or in Finally, keyed on
' moveOn; under Option Compare Text, literal comparisons such as Kind = "TV Show" ignore case.
Option Compare Text

Imports System.IO
Imports System.Management

Partial Module [Global]


    'Buffers for Thread Use

    'threadStat

    'gauntlet
    'killswitch

    'default cover art

    'tvdb

    Sub MP4V2Write(Optional ByVal copy As Boolean = False)
        ' Set to True just before the normal MP4Close so that the Finally block does not close the
        ' handle a second time.
        Dim moveOn As Boolean
        ' Filled by VBMP4TagsFetch from the open file and released by VBMP4TagsFree on the normal
        ' path; the tag writes below go through taghandle instead.
        Dim vbtags As MP4V2Wrapper.VBMP4Tags = Nothing
        Dim mp4handle As IntPtr
        ' Never assigned in this method, so the track and disk setters below receive its default
        ' structure value when track data is off or unset.
        Dim ispDisk As MP4V2Wrapper.trackDisk
        Dim episodeNumberText As String
        Dim pos As Integer
        Dim checkAtom As String
        Dim startTime As Date = Now
        Dim taghandle As IntPtr
        Dim coverBytes() As Byte
        Try

            ' enableDebug selects MP4DebugLevel as the library's log level, otherwise 0 is passed;
            ' the file name goes to the native call as UTF-8 bytes from SafeUTF8GetBytes.
            If enableDebug = True Then
                mp4handle = MP4V2Wrapper.MP4Modify(SafeUTF8GetBytes(threadMPD.Filename), MP4DebugLevel, 0)
            Else
                mp4handle = MP4V2Wrapper.MP4Modify(SafeUTF8GetBytes(threadMPD.Filename), 0, 0)
            End If
            ' A zero handle means the file could not be opened for modification. The read-only
            ' attribute is checked only to choose the error message, and if that check itself
            ' throws (for instance on a missing file) the exception text is logged instead.
            If mp4handle = IntPtr.Zero Then

                Try
                    If (File.GetAttributes(threadMPD.Filename) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                        LogError(threadMPD.Filename + My.Resources.LA_Strings.LA_String130)
                    Else
                        LogError(My.Resources.LA_Strings.LA_String46 + threadMPD.Filename)
                    End If
                Catch ex As Exception
                    LogError(My.Resources.LA_Strings.LA_String131 + ex.Message)
                End Try


                ' threadStatus carries this method's result: False here, True only after the
                ' normal close.
                threadStatus = False
                Exit Sub
            End If
            ' Every MP4TagsSet* call below targets this buffer rather than the file handle, and
            ' the buffer is handed to the file handle only by VBMP4TagsStore near the end.
            taghandle = MP4V2Wrapper.VBMP4TagsAlloc()

            Call MP4V2Wrapper.VBMP4TagsFetch(vbtags, mp4handle)

            If autoCheckAll = True OrElse threadMPD.TitleToggle Then

                ' DontWriteTitle overrides both autoCheckAll and the toggle. The emptiness test is
                ' on Title, but the value written is the formatted NameFromFormat("Title").
                If DontWriteTitle = False Then
                    If threadMPD.Title = "" Then
                        Call MP4V2Wrapper.MP4TagsSetName(taghandle, Nothing)
                    Else
                        Call MP4V2Wrapper.MP4TagsSetName(taghandle, SafeUTF8GetBytes(threadMPD.NameFromFormat("Title")))
                    End If
                End If
            End If

            If autoCheckAll = True OrElse threadMPD.ActorsToggle = True Then
                If threadMPD.Actors = "" Then
                    Call MP4V2Wrapper.MP4TagsSetArtist(taghandle, Nothing)
                Else
                    Dim noThumbs As String
                    ' The actor list passes through RemoveThumb first, so the length limit, the
                    ' forced cast and the artist write below all use that result.
                    noThumbs = RemoveThumb(threadMPD.Actors)

                    ' Lists longer than 254 characters are cut to the first 250
                    ' characters plus "...". For example, 300 characters become 253.
                    If noThumbs.Length > 254 AndAlso dontEllipActors = False Then
                        noThumbs = noThumbs.Substring(0, 250) + "..."
                    End If

                    ' This runs before the CreateITUNAtom call below, so the forced cast ends up in
                    ' the movie atom written there.
                    If forceArtistsActors = True Then
                        threadMPD.Cast = noThumbs
                    End If

                    ' Actors is replaced only after the cast above was taken from it. For a TV show,
                    ' both the in-memory value and the artist written below become the show name.
                    If forceShownameToArtist = True AndAlso threadMPD.Kind = "TV Show" Then
                        threadMPD.Actors = threadMPD.TVShow
                        noThumbs = threadMPD.TVShow
                    End If

                    If dontWriteArtists = False Then
                        Call MP4V2Wrapper.MP4TagsSetArtist(taghandle, SafeUTF8GetBytes(NormalizeString(noThumbs, False)))
                    End If

                End If
            End If

            ' For a TV show with iTunesSharing on, the album artist is always the show name, with
            ' no toggle check and no NormalizeString; the toggle branch applies only otherwise.
            If iTunesSharing = True AndAlso threadMPD.Kind = "TV Show" Then
                Call MP4V2Wrapper.MP4TagsSetAlbumArtist(taghandle, SafeUTF8GetBytes(threadMPD.TVShow))
            Else
                If autoCheckAll = True OrElse threadMPD.AlbumArtistToggle = True Then
                    If threadMPD.albumArtist = "" Then
                        Call MP4V2Wrapper.MP4TagsSetAlbumArtist(taghandle, Nothing)
                    Else
                        Call MP4V2Wrapper.MP4TagsSetAlbumArtist(taghandle, SafeUTF8GetBytes(threadMPD.albumArtist))
                    End If
                End If
            End If

            ' These two sort fields are written here with no toggle check and without
            ' NormalizeString. When their toggles are set, the SortAlbumToggle and
            ' SortAlbumArtistToggle blocks further down write them again, normalized, and those
            ' later values win.
            If threadMPD.SortAlbum = "" Then
                Call MP4V2Wrapper.MP4TagsSetSortAlbum(taghandle, Nothing)
            Else
                Call MP4V2Wrapper.MP4TagsSetSortAlbum(taghandle, SafeUTF8GetBytes(threadMPD.SortAlbum))
            End If

            If threadMPD.SortAlbumArtist = "" Then
                Call MP4V2Wrapper.MP4TagsSetSortAlbumArtist(taghandle, Nothing)
            Else
                Call MP4V2Wrapper.MP4TagsSetSortAlbumArtist(taghandle, SafeUTF8GetBytes(threadMPD.SortAlbumArtist))
            End If

            If autoCheckAll = True OrElse threadMPD.MovieDateToggle = True Then

                If threadMPD.MovieDate = "" Then
                    Call MP4V2Wrapper.MP4TagsSetReleaseDate(taghandle, Nothing)
                Else
                    Call MP4V2Wrapper.MP4TagsSetReleaseDate(taghandle, SafeUTF8GetBytes(threadMPD.MovieDate))
                End If
            End If

            If autoCheckAll = True OrElse threadMPD.GenreToggle = True Then
                ' The genre goes to both the standard tag and the WM/Genre extended tag, so an
                ' empty genre clears both.
                If threadMPD.Genre = "" Then
                    Call MP4V2Wrapper.MP4TagsSetGenre(taghandle, Nothing)
                    Call MP4V2Wrapper.MP4XtraTagsRemove(mp4handle, "WM/Genre")
                Else
                    Call MP4V2Wrapper.MP4TagsSetGenre(taghandle, SafeUTF8GetBytes(threadMPD.Genre))
                    Call MP4V2Wrapper.VBMP4XtraSetString("WM/Genre", threadMPD.Genre, mp4handle)
                End If
            End If


            ' gauntlet gates the descriptions, the star rating and every extended tag after the
            ' unregistered-use Exit Sub below.
            If gauntlet = True Then
                ' The result of CreateShortDescription is stored back into threadMPD before it is
                ' written, so the in-memory record changes even when the tags are later not
                ' stored.
                If autoCheckAll = True OrElse threadMPD.ShortDescriptionToggle = True Then
                    'Description
                    threadMPD.ShortDescription = CreateShortDescription(threadMPD)
                    If threadMPD.ShortDescription = "" Then
                        Call MP4V2Wrapper.MP4TagsSetDescription(taghandle, Nothing)
                    Else
                        Call MP4V2Wrapper.MP4TagsSetDescription(taghandle, SafeUTF8GetBytes(threadMPD.ShortDescription))
                    End If
                    ' WM/SubTitle can be written here, then in the forceLongToSubtitle block from the
                    ' long description and in the forceEpNameToSubtitle block from the episode name,
                    ' in that order, depending on which options are on.
                    If forceShortToSubtitle = True Then
                        Call MP4V2Wrapper.VBMP4XtraSetString("WM/SubTitle", threadMPD.ShortDescription, mp4handle)
                    End If
                End If
            End If

            ' -1 means no star rating. Other values index ratingStarValues to get the number
            ' written to WM/SharedUserRating; an index at or past the array end is only logged.
            ' Example: with a five-element array, rating 4 writes element 4 and rating 5 logs.
            If threadMPD.StarRating <> -1 AndAlso gauntlet = True Then
                If autoCheckAll = True OrElse threadMPD.StarRatingToggle = True Then
                    If threadMPD.StarRating >= ratingStarValues.Length Then

                        LogStatus(My.Resources.LA_Strings.LA_String132 + CType(threadMPD.StarRating, String))
                    Else
                        Call MP4V2Wrapper.VBMP4XtraSetInt("WM/SharedUserRating", ratingStarValues(threadMPD.StarRating), mp4handle)
                    End If
                End If
            End If

            If gauntlet = True Then
                If autoCheckAll = True OrElse threadMPD.LongDescriptionToggle = True Then
                    'Long Description
                    threadMPD.LongDescription = CreateLongDescription(threadMPD)
                    If threadMPD.LongDescription = "" Then
                        Call MP4V2Wrapper.MP4TagsSetLongDescription(taghandle, Nothing)
                    Else
                        Call MP4V2Wrapper.MP4TagsSetLongDescription(taghandle, SafeUTF8GetBytes(threadMPD.LongDescription))
                    End If
                    If forceLongToSubtitle = True Then
                        Call MP4V2Wrapper.VBMP4XtraSetString("WM/SubTitle", threadMPD.LongDescription, mp4handle)
                    End If
                End If
            End If


            If autoCheckAll = True OrElse threadMPD.RatingToggle = True Then

                ' An empty rating makes no call at all, so the file's rating is not cleared.
                ' Setting a rating also removes the WM/ParentalRating and WM/ParentalRatingReason
                ' extended tags.
                If threadMPD.Rating <> "" Then
                    Call MP4V2Wrapper.VBMP4SetRating(SafeUTF8GetBytes(threadMPD.Rating), mp4handle)
                    Call MP4V2Wrapper.MP4XtraTagsRemove(mp4handle, "WM/ParentalRating")
                    Call MP4V2Wrapper.MP4XtraTagsRemove(mp4handle, "WM/ParentalRatingReason")
                End If
            End If

            ' Any one of the five toggles regenerates the whole movie atom from threadMPD through
            ' CreateITUNAtom, including a Cast forced from the actors above. When all five fields
            ' are empty no atom call is made.
            If threadMPD.DirectorToggle OrElse threadMPD.ProducerToggle OrElse threadMPD.CastToggle OrElse threadMPD.ScreenWriterToggle OrElse threadMPD.StudioToggle OrElse autoCheckAll Then
                If threadMPD.Director = "" AndAlso threadMPD.Producer = "" AndAlso threadMPD.Cast = "" AndAlso threadMPD.Screenwriter = "" AndAlso threadMPD.Studio = "" Then
                    checkAtom = Nothing

                Else

                    checkAtom = CreateITUNAtom(threadMPD)
                    Call MP4V2Wrapper.VBMP4SetMOVI(SafeUTF8GetBytes(checkAtom), mp4handle)

                End If
            End If


            ' Director, producer and screenwriter are kept here only as extended WM/ tags, besides
            ' the movie atom above: a value is written, an empty one removes the tag.
            If autoCheckAll = True OrElse threadMPD.DirectorToggle = True Then

                If threadMPD.Director = "" Then
                    Call MP4V2Wrapper.MP4XtraTagsRemove(mp4handle, "WM/Director")
                    ' This runs after the MP4TagsSetArtist actor write above on the same handle. With
                    ' setDirectorForiTunes on, the director replaces the artist, and an empty
                    ' director clears the artist that was set earlier.
                    If setDirectorForiTunes = True Then Call MP4V2Wrapper.MP4TagsSetArtist(taghandle, Nothing)
                Else
                    Call MP4V2Wrapper.VBMP4XtraSetString("WM/Director", threadMPD.Director, mp4handle)
                    If setDirectorForiTunes = True Then Call MP4V2Wrapper.MP4TagsSetArtist(taghandle, SafeUTF8GetBytes(threadMPD.Director))
                End If
            End If

            If autoCheckAll = True OrElse threadMPD.ProducerToggle = True Then
                If threadMPD.Producer = "" Then
                    Call MP4V2Wrapper.MP4XtraTagsRemove(mp4handle, "WM/Producer")
                Else
                    Call MP4V2Wrapper.VBMP4XtraSetString("WM/Producer", threadMPD.Producer, mp4handle)
                End If
            End If

            If autoCheckAll = True OrElse threadMPD.ScreenWriterToggle = True Then
                If threadMPD.Screenwriter = "" Then
                    Call MP4V2Wrapper.MP4XtraTagsRemove(mp4handle, "WM/Writer")
                Else
                    Call MP4V2Wrapper.VBMP4XtraSetString("WM/Writer", threadMPD.Screenwriter, mp4handle)
                End If
            End If

            'XTENDEDTAGS
            If gauntlet = False OrElse (registeredUser = False AndAlso useCount > maxUseCount) Then
                ' Every later write, including VBMP4TagsStore and the use count, is skipped here;
                ' threadStatus keeps its previous value and Finally closes the file. With
                ' maxUseCount 10, useCount 10 passes (10 > 10 is false) and is raised to 11 at the
                ' end, so the next call stops here.
                Exit Sub
            End If


            ' With iTunesSharing, a TV show that has a season gets an album built as TVShow +
            ' LA_String134 + season number, bypassing the album toggle.
            If iTunesSharing = True AndAlso threadMPD.Kind = "TV Show" AndAlso threadMPD.TVSeason <> -1 Then
                Call MP4V2Wrapper.MP4TagsSetAlbum(taghandle, SafeUTF8GetBytes(threadMPD.TVShow + My.Resources.LA_Strings.LA_String134 + CType(threadMPD.TVSeason, String)))
            Else
                If autoCheckAll = True OrElse threadMPD.AlbumToggle = True Then
                    ' With copy set, the album is passed through SafeUTF8GetBytes even when empty
                    ' instead of as Nothing. Without it, both Kind branches make the same calls.
                    If copy = True Then
                        Call MP4V2Wrapper.MP4TagsSetAlbum(taghandle, SafeUTF8GetBytes(threadMPD.album))
                    Else

                        If threadMPD.Kind = "TV Show" Then
                            If threadMPD.album = "" Then
                                Call MP4V2Wrapper.MP4TagsSetAlbum(taghandle, Nothing)
                            Else
                                Call MP4V2Wrapper.MP4TagsSetAlbum(taghandle, SafeUTF8GetBytes(threadMPD.album))
                            End If
                        Else
                            If threadMPD.album = "" Then
                                Call MP4V2Wrapper.MP4TagsSetAlbum(taghandle, Nothing)
                            Else
                                Call MP4V2Wrapper.MP4TagsSetAlbum(taghandle, SafeUTF8GetBytes(threadMPD.album))
                            End If
                        End If
                    End If
                End If
            End If

            If autoCheckAll = True OrElse threadMPD.TVShowToggle = True Then
                If threadMPD.TVShow = "" Then
                    Call MP4V2Wrapper.MP4TagsSetTVShow(taghandle, Nothing)
                Else
                    Call MP4V2Wrapper.MP4TagsSetTVShow(taghandle, SafeUTF8GetBytes(NormalizeString(threadMPD.TVShow, False)))
                End If
            End If

            If autoCheckAll = True OrElse threadMPD.TVSeasonToggle = True Then
                ' Both branches pass TVSeason unchanged, -1 included; the episode number below is
                ' handled the same way.
                If threadMPD.TVSeason = -1 Then
                    Call MP4V2Wrapper.MP4TagsSetTVSeason(taghandle, -1)
                Else
                    Call MP4V2Wrapper.MP4TagsSetTVSeason(taghandle, threadMPD.TVSeason)
                End If
            End If

            If autoCheckAll = True OrElse threadMPD.TVEpisodeToggle = True Then
                If threadMPD.TVEpisode = -1 Then
                    Call MP4V2Wrapper.MP4TagsSetTVEpisode(taghandle, -1)
                Else
                    Call MP4V2Wrapper.MP4TagsSetTVEpisode(taghandle, threadMPD.TVEpisode)
                End If

            End If

            If autoCheckAll = True OrElse (threadMPD.TVEpisodeIDToggle AndAlso threadMPD.Kind = "TV Show") Then
                ' In the sharing case the episode ID is the normalized formatted episode name,
                ' prefixed with the episode number unless the name already starts with that number
                ' followed by " - ".
                If iTunesSharing = True AndAlso threadMPD.Kind = "TV Show" Then
                    If threadMPD.TVEpisodeID = "" Then
                        ' An empty TVEpisodeID forces the prefixed form below, even though the
                        ' text itself comes from NameFromFormat rather than TVEpisodeID.
                        pos = -1
                    Else
                        pos = threadMPD.NameFromFormat("Episode").IndexOf(" - ")
                    End If
                    If pos <> -1 Then
                        episodeNumberText = threadMPD.NameFromFormat("Episode").Substring(0, pos)
                        ' Example: a formatted name "05 - Pilot" with TVEpisode 5 is written as
                        ' is; with TVEpisode 7 it becomes "07 - 05 - Pilot". IsNumeric guards the
                        ' conversion, so a non-numeric prefix falls to the prefixed form.
                        If IsNumeric(episodeNumberText) AndAlso CType(episodeNumberText, Integer) = threadMPD.TVEpisode Then
                            Call MP4V2Wrapper.MP4TagsSetTVEpisodeID(taghandle, SafeUTF8GetBytes(NormalizeString(threadMPD.NameFromFormat("Episode"), False)))
                        Else
                            Call MP4V2Wrapper.MP4TagsSetTVEpisodeID(taghandle, SafeUTF8GetBytes(threadMPD.TVEpisode.ToString("#00") + " - " + NormalizeString(threadMPD.NameFromFormat("Episode"), False)))
                        End If
                    Else
                        ' The "#00" format pads to at least two digits: 3 gives "03", 12 gives
                        ' "12", 123 gives "123".
                        Call MP4V2Wrapper.MP4TagsSetTVEpisodeID(taghandle, SafeUTF8GetBytes(threadMPD.TVEpisode.ToString("#00") + " - " + NormalizeString(threadMPD.NameFromFormat("Episode"), False)))
                    End If

                Else
                    ' Outside the sharing case the emptiness test is on TVEpisodeID, the subtitle
                    ' receives the raw TVEpisodeID, and the stored ID is the normalized formatted
                    ' episode name.
                    If threadMPD.TVEpisodeID = "" Then
                        Call MP4V2Wrapper.MP4TagsSetTVEpisodeID(taghandle, Nothing)
                    Else
                        If forceEpNameToSubtitle = True Then
                            Call MP4V2Wrapper.VBMP4XtraSetString("WM/SubTitle", threadMPD.TVEpisodeID, mp4handle)
                        End If
                        Call MP4V2Wrapper.MP4TagsSetTVEpisodeID(taghandle, SafeUTF8GetBytes(NormalizeString(threadMPD.NameFromFormat("Episode"), False)))
                    End If
                End If
            End If

            If autoCheckAll = True OrElse threadMPD.TVNetworkToggle = True Then
                If threadMPD.TVNetwork = "" Then
                    Call MP4V2Wrapper.MP4TagsSetTVNetwork(taghandle, Nothing)
                Else
                    Call MP4V2Wrapper.MP4TagsSetTVNetwork(taghandle, SafeUTF8GetBytes(NormalizeString(threadMPD.TVNetwork, False)))
                End If
            End If

            If autoCheckAll = True OrElse threadMPD.TVSeriesDescriptionToggle = True Then
                If threadMPD.TVSeriesDescription = "" Then
                    Call MP4V2Wrapper.MP4TagsSetSDES(taghandle, Nothing)
                Else
                    Call MP4V2Wrapper.MP4TagsSetSDES(taghandle, SafeUTF8GetBytes(NormalizeString(threadMPD.TVSeriesDescription, False)))
                End If


            End If

            If threadMPD.SortNameToggle = True Then
                If threadMPD.SortName = "" Then
                    Call MP4V2Wrapper.MP4TagsSetSortName(taghandle, Nothing)
                Else
                    Call MP4V2Wrapper.MP4TagsSetSortName(taghandle, SafeUTF8GetBytes(NormalizeString(threadMPD.SortName, False)))
                End If
            End If

            If threadMPD.SortArtistToggle = True Then
                If threadMPD.SortArtist = "" Then
                    Call MP4V2Wrapper.MP4TagsSetSortArtist(taghandle, Nothing)
                Else
                    Call MP4V2Wrapper.MP4TagsSetSortArtist(taghandle, SafeUTF8GetBytes(NormalizeString(threadMPD.SortArtist, False)))
                End If
            End If


            If threadMPD.SortShowToggle = True Then
                If threadMPD.SortShow = "" Then
                    Call MP4V2Wrapper.MP4TagsSetSortTVShow(taghandle, Nothing)
                Else
                    Call MP4V2Wrapper.MP4TagsSetSortTVShow(taghandle, SafeUTF8GetBytes(NormalizeString(threadMPD.SortShow, False)))
                End If
            End If

            If threadMPD.SortAlbumToggle = True Then
                If threadMPD.SortAlbum = "" Then
                    Call MP4V2Wrapper.MP4TagsSetSortAlbum(taghandle, Nothing)
                Else
                    Call MP4V2Wrapper.MP4TagsSetSortAlbum(taghandle, SafeUTF8GetBytes(NormalizeString(threadMPD.SortAlbum, False)))
                End If
            End If

            If threadMPD.SortAlbumArtistToggle = True Then
                If threadMPD.SortAlbumArtist = "" Then
                    Call MP4V2Wrapper.MP4TagsSetSortAlbumArtist(taghandle, Nothing)
                Else
                    Call MP4V2Wrapper.MP4TagsSetSortAlbumArtist(taghandle, SafeUTF8GetBytes(NormalizeString(threadMPD.SortAlbumArtist, False)))
                End If
            End If


            If autoCheckAll = True OrElse threadMPD.CategoryToggle = True Then
                If threadMPD.Category = "" Then
                    Call MP4V2Wrapper.MP4TagsSetCategory(taghandle, Nothing)
                Else

                    Call MP4V2Wrapper.MP4TagsSetCategory(taghandle, SafeUTF8GetBytes(NormalizeString(threadMPD.Category, False)))

                End If
            End If

            If threadMPD.KeywordToggle = True Then
                If threadMPD.Keyword = "" Then
                    Call MP4V2Wrapper.MP4TagsSetKeywords(taghandle, Nothing)
                    Call MP4V2Wrapper.MP4XtraTagsRemove(mp4handle, "WM/Category")
                Else

                    Call MP4V2Wrapper.MP4TagsSetKeywords(taghandle, SafeUTF8GetBytes(NormalizeString(threadMPD.Keyword, False)))
                    Call MP4V2Wrapper.VBMP4XtraSetString("WM/Category", threadMPD.Keyword, mp4handle)
                End If
            End If

            If threadMPD.CopyrightToggle = True Then
                If threadMPD.Copyright = "" Then
                    Call MP4V2Wrapper.MP4TagsSetCopyright(taghandle, Nothing)
                    Call MP4V2Wrapper.MP4XtraTagsRemove(mp4handle, "Copyright")
                Else
                    Call MP4V2Wrapper.MP4TagsSetCopyright(taghandle, SafeUTF8GetBytes(NormalizeString(threadMPD.Copyright, False)))
                    Call MP4V2Wrapper.VBMP4XtraSetString("Copyright", threadMPD.Copyright, mp4handle)
                End If
            End If

            If threadMPD.GroupingToggle = True Then
                If threadMPD.Grouping = "" Then
                    Call MP4V2Wrapper.MP4TagsSetGrouping(taghandle, Nothing)
                Else
                    Call MP4V2Wrapper.MP4TagsSetGrouping(taghandle, SafeUTF8GetBytes(threadMPD.Grouping))
                End If
            End If

            If threadMPD.EncodingToolToggle = True Then
                If threadMPD.EncodingTool = "" Then
                    Call MP4V2Wrapper.MP4TagsSetEncodingTool(taghandle, Nothing)
                Else
                    Call MP4V2Wrapper.MP4TagsSetEncodingTool(taghandle, SafeUTF8GetBytes(threadMPD.EncodingTool))
                End If
            End If

            If threadMPD.EncodedByToggle = True Then

                If threadMPD.EncodedBy = "" Then
                    Call MP4V2Wrapper.MP4TagsSetEncodedBy(taghandle, Nothing)
                    Call MP4V2Wrapper.MP4XtraTagsRemove(mp4handle, "WM/EncodedBy")
                Else
                    Call MP4V2Wrapper.MP4TagsSetEncodedBy(taghandle, SafeUTF8GetBytes(threadMPD.EncodedBy))
                    Call MP4V2Wrapper.VBMP4XtraSetString("WM/EncodedBy", threadMPD.EncodedBy, mp4handle)
                End If
            End If

            ' autoCheckAll covers the comment only when includeCommentInCheckAll is also on.
            If (includeCommentInCheckAll = True AndAlso autoCheckAll = True) OrElse threadMPD.CommentToggle = True Then
                If threadMPD.Comment = "" Then
                    Call MP4V2Wrapper.MP4TagsSetComments(taghandle, Nothing)
                    Call MP4V2Wrapper.MP4XtraTagsRemove(mp4handle, "Description")

                Else
                    ' Comments longer than 255 characters keep the first 251 plus "...", 254 in
                    ' all: a 300-character comment becomes 254, and exactly 255 is kept whole. The
                    ' shortened text replaces threadMPD.Comment and feeds both writes below.
                    If threadMPD.Comment.Length > 255 Then
                        threadMPD.Comment = threadMPD.Comment.Substring(0, 251) + "..."
                    End If
                    Call MP4V2Wrapper.MP4TagsSetComments(taghandle, SafeUTF8GetBytes(NormalizeString(threadMPD.Comment, False)))
                    Call MP4V2Wrapper.VBMP4XtraSetString("Description", threadMPD.Comment, mp4handle)
                End If
            End If

            ' Track index -1 or 255 marks an unset track. In that case, or with noTracks on,
            ' ispDisk is written regardless of any toggle; a valid index is written only under its
            ' toggle.
            If noTracks = False AndAlso (Not threadMPD.Tracks.index = -1 AndAlso Not threadMPD.Tracks.index = 255) Then
                If autoCheckAll = True OrElse threadMPD.TracksToggle = True Then
                    Call MP4V2Wrapper.MP4TagsSetTrack(taghandle, threadMPD.Tracks)
                End If
            Else
                Call MP4V2Wrapper.MP4TagsSetTrack(taghandle, ispDisk)
            End If

            ' Disks follow the same rule as tracks, with their own toggle.
            If noTracks = False AndAlso (Not threadMPD.Disks.index = -1 AndAlso Not threadMPD.Disks.index = 255) Then
                If autoCheckAll = True OrElse threadMPD.DisksToggle = True Then
                    Call MP4V2Wrapper.MP4TagsSetDisk(taghandle, threadMPD.Disks)
                End If
            Else
                Call MP4V2Wrapper.MP4TagsSetDisk(taghandle, ispDisk)
            End If

            'Advisory
            If threadMPD.AdvisoryToggle Then
                ' 255 means clear; any other value is doubled before it is stored as a byte, so
                ' Advisory 1 is written as 2.
                If threadMPD.Advisory <> 255 Then
                    Call MP4V2Wrapper.MP4TagsSetContentRating(taghandle, CType(threadMPD.Advisory * 2, Byte))
                Else
                    Call MP4V2Wrapper.VBMP4ClearContentRating()
                End If
            End If


            'Podcast
            If threadMPD.PodcastToggle = True Then
                Call MP4V2Wrapper.MP4TagsSetPodcast(taghandle, threadMPD.Podcast)
            End If

            'Gapless
            If threadMPD.GaplessToggle = True Then
                Call MP4V2Wrapper.MP4TagsSetGapless(taghandle, threadMPD.Gapless)
            End If


            'Compilation
            If threadMPD.CompilationToggle = True Then
                ' Compilation uses the same 255 clear marker as the advisory.
                If threadMPD.Compilation = 255 Then
                    Call MP4V2Wrapper.VBMP4ClearCompilation()
                Else
                    Call MP4V2Wrapper.MP4TagsSetCompilation(taghandle, threadMPD.Compilation)
                End If
            End If


            'HD Video
            If autoCheckAll = True OrElse threadMPD.HDToggle = True Then
                Call MP4V2Wrapper.MP4TagsSetHDVideo(taghandle, threadMPD.HD)
            End If


            'iTunes Account
            If autoCheckAll = True OrElse threadMPD.CNIDToggle = True Then


                ' The label text on the main form picks the field: "Catalog ID" (matched without
                ' regard to case) writes CNID as the numeric content ID, -1 included; otherwise
                ' CNID goes to XID as text, with -1 clearing it.
                If theForm.lblCategory.Text = "Catalog ID" Then
                    Call MP4V2Wrapper.MP4TagsSetContentID(taghandle, threadMPD.CNID)
                Else
                    If threadMPD.CNID = -1 Then
                        Call MP4V2Wrapper.MP4TagsSetXID(taghandle, Nothing)
                    Else
                        Call MP4V2Wrapper.MP4TagsSetXID(taghandle, SafeUTF8GetBytes(threadMPD.CNID.ToString))
                    End If
                End If
            End If


            If autoCheckAll = True OrElse threadMPD.CoverToggle = True Then
                ' Artwork at index 0 is removed before a new cover is chosen, so when no usable
                ' cover is found the removal is all that is applied to the buffer.
                coverBytes = Nothing
                'Remove Cover Art

                Call MP4V2Wrapper.MP4TagsRemoveArtwork(taghandle, 0)

                ' Source order: with useiTunesCoverArt, queued cover bytes come first (fetched
                ' through GetCoverArt when a URL is queued but no bytes yet), then the file named
                ' by coverArtFilename, then threadMPD.Cover; without the option the queue is
                ' skipped.
                If useiTunesCoverArt = True Then
                    If GetiTunesCoverArtURLFromQueue() <> "" Then
                        If GetiTunesCoverArtFromQueue Is Nothing Then
                            SetiTunesCoverArtToQueue(GetCoverArt(GetiTunesCoverArtURLFromQueue))
                        End If
                    End If


                    If GetiTunesCoverArtFromQueue Is Nothing = False Then
                        coverBytes = GetiTunesCoverArtFromQueue()
                    Else
                        If coverArtFilename Is Nothing = False Then
                            coverBytes = BitmapByteArrayFromFile(coverArtFilename)
                        Else
                            coverBytes = threadMPD.Cover
                        End If
                    End If
                Else

                    If coverArtFilename Is Nothing = False Then

                        coverBytes = BitmapByteArrayFromFile(coverArtFilename)
                    Else

                        coverBytes = threadMPD.Cover
                    End If
                End If


                ' A cover that CompareCovers finds equal to defaultCoverBytes is not written, so
                ' the default image is never set as artwork.
                If Not coverBytes Is Nothing AndAlso CompareCovers(coverBytes, defaultCoverBytes) = False Then

                    Call MP4V2Wrapper.VBMP4SetCoverArt(coverBytes, coverBytes.Length)
                End If
            End If


            If autoCheckAll = True OrElse threadMPD.ChaptersToggle = True Then
                'Chapters
                If threadMPD.Chapters Is Nothing OrElse threadMPD.Chapters.Length = 0 Then
                    Call MP4V2Wrapper.MP4DeleteChapters(mp4handle, MP4V2Wrapper.MP4ChapterTypeAsUInt8.MP4ChapterTypeAny, 0)
                Else
                    PutChapterData(mp4handle, threadMPD)
                End If
            End If

            'movie type
            If autoCheckAll = True OrElse threadMPD.KindToggle = True Then
                If threadMPD.Kind = "" Then
                    Call MP4V2Wrapper.VBMP4SetKind(Nothing, mp4handle)
                Else
                    Call MP4V2Wrapper.VBMP4SetKind(SafeUTF8GetBytes(threadMPD.Kind), mp4handle)
                End If
            End If

            ' The track language follows TVDBDefaultLanguage unless its name is "None", converted
            ' to a code by NameTo6292Code.
            If TVDBDefaultLanguage.name <> "None" Then
                Call MP4V2Wrapper.VBMP4SetTrackLanguage(mp4handle, NameTo6292Code(TVDBDefaultLanguage.name))
            End If

            ' gauntlet is always True here because of the exit before the extended tags, so
            ' extraCheck() alone decides whether the buffered tags are stored.
            If gauntlet = True AndAlso extraCheck() = True Then
                Call MP4V2Wrapper.VBMP4TagsStore(taghandle, mp4handle)
            End If

            ' Only unregistered users are counted; the count is raised and persisted after the
            ' store step, including when extraCheck() declined it.
            If registeredUser = False Then
                useCount += 1
                Call StoreCount(useCount)
            End If

            Call MP4V2Wrapper.VBMP4TagsFree(vbtags)
            moveOn = True

            ' moveOn is set before this close so that an exception thrown by the close does not
            ' lead to a second close in Finally.
            Call MP4V2Wrapper.MP4Close(mp4handle)
            threadStatus = True

        Catch ex As Exception
            ' When CheckAvailVirtualMemory reports False, killSwitch is set instead of logging the
            ' error; in both cases threadStatus becomes False.
            If CheckAvailVirtualMemory() = False Then
                killSwitch = True
            Else
                LogError(My.Resources.LA_Strings.LA_String136 + ex.Message + ex.StackTrace)


            End If
            threadStatus = False
        Finally
            ' Closes the file on every path that did not reach moveOn = True: an exception, or the
            ' unregistered-use Exit Sub before the extended tags.
            If moveOn = False Then
                Call MP4V2Wrapper.MP4Close(mp4handle)
            End If
        End Try
    End Sub

End Module
