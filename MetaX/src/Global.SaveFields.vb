' Copies one edited field value into the MP4Data records attached to the selected rows of the
' queue list view, or into the shared virtualMpd record while virtual entries are active. The
' single method first resets the image of every selected row, then, unless decoding is in
' progress, refuses any field other than title, kind and the two descriptions in virtual mode. It
' then branches on the field number, converts the untyped value to the property's type (trimmed or
' plain string, integer, byte, short, bitmap bytes, cover data or chapter array) and assigns it to
' each selected record. When the caller passes toggle as True, the field's own toggle flag is also
' raised. Option Compare Text makes string comparisons in this code case-insensitive.
Option Compare Text

Imports System.Drawing.Imaging
Imports iTunesLib
Imports Newtonsoft.Json

Partial Module [Global]

    ''' <summary>
    ''' Applies data to the field named by type; data must already be of a kind the matching branch
    ''' can convert, for example a Bitmap for Cover or a chapterData array for Chapters. With
    ''' nothing selected, every loop runs zero times, so only the virtual-entry branches of Title
    ''' and the descriptions can still change anything. Field numbers without a Case below are
    ''' ignored without any message.
    ''' </summary>
    Friend Sub SaveMpdFieldToTags(ByVal type As FieldNumber, ByVal data As Object, ByVal toggle As Boolean)

        ' Runs before the virtual-entry check, so selected rows get image 0 even when that check
        ' rejects the edit and the method returns with no field changed.
        For Each item As ListViewItem In theForm.lvQueue.SelectedItems : item.ImageIndex = 0 : Next

        ' The check applies only when decoding is False; while decoding, any field may be written
        ' even with virtualEntries on. Rejected edits are logged and leave every record unchanged.
        If decoding = False AndAlso virtualEntries Then
            Select Case type
                ' An empty Case body lets these four field numbers pass through to the main Select
                ' below; every other number falls to Case Else and exits.
                Case FieldNumber.Title, FieldNumber.ShortDescription, FieldNumber.LongDescription, FieldNumber.Kind
                Case Else
                    LogError("Only title and descriptions can be changed when creating a virtual entry.")
                    Exit Sub
            End Select
        End If

        ' Every branch except ToggleState and ASIN follows the same pattern: read the MP4Data from
        ' each selected row's Tag, convert data, assign the property, and raise its toggle flag
        ' when toggle is True.
        Select Case type
            ' Sets each record's overall toggle from data through CBool and ignores the toggle
            ' argument. This is the only assignment here that can set a flag to False.
            Case FieldNumber.ToggleState
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.toggle = CBool(data)
                Next
            Case FieldNumber.Title
                ' In virtual mode only virtualMpd receives the title and the selected rows are
                ' left alone. Both paths trim the text, for example "  Heat " is stored as "Heat";
                ' the other string fields are stored untrimmed.
                If virtualEntries Then
                    virtualMpd.Title = CStr(data).Trim
                Else
                    For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                        Dim mpd As MP4Data = item.Tag
                        mpd.Title = CStr(data).Trim
                        ' Field toggle flags are only ever raised in this method; passing toggle
                        ' as False leaves an existing True flag as it was.
                        If toggle Then mpd.TitleToggle = True
                    Next
                End If
            ' Kind passes the virtual-entry check but, unlike Title and the descriptions, has no
            ' virtualMpd path, so even in virtual mode it is written to the selected records.
            Case FieldNumber.Kind
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Kind = CStr(data)
                    If toggle Then mpd.KindToggle = True
                Next
            Case FieldNumber.Director
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Director = CStr(data)
                    If toggle Then mpd.DirectorToggle = True
                Next
            Case FieldNumber.Producer
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Producer = CStr(data)
                    If toggle Then mpd.ProducerToggle = True
                Next
            Case FieldNumber.Screenwriter
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Screenwriter = CStr(data)
                    If toggle Then mpd.ScreenWriterToggle = True
                Next
            Case FieldNumber.Actors
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Actors = CStr(data)
                    If toggle Then mpd.ActorsToggle = True
                Next
            Case FieldNumber.Cast
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Cast = CStr(data)
                    If toggle Then mpd.CastToggle = True
                Next
            Case FieldNumber.MovieDate
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.MovieDate = CStr(data)
                    If toggle Then mpd.MovieDateToggle = True
                Next
            Case FieldNumber.Rating
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Rating = CStr(data)
                    If toggle Then mpd.RatingToggle = True
                Next
            Case FieldNumber.Genre
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Genre = CStr(data)
                    If toggle Then mpd.GenreToggle = True
                Next
            Case FieldNumber.TVShow
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.TVShow = CStr(data)
                    If toggle Then mpd.TVShowToggle = True
                Next
            ' Season, episode, star rating and CNID are numeric properties, so the text is run
            ' through SafeStringToInteger before assignment; the episode ID at TVEpisodeID stays a
            ' string.
            Case FieldNumber.TVSeason
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.TVSeason = SafeStringToInteger(CStr(data))
                    If toggle Then mpd.TVSeasonToggle = True
                Next
            Case FieldNumber.TVEpisodeID
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.TVEpisodeID = CStr(data)
                    If toggle Then mpd.TVEpisodeIDToggle = True
                Next
            Case FieldNumber.TVEpisode
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.TVEpisode = SafeStringToInteger(CStr(data))
                    If toggle Then mpd.TVEpisodeToggle = True
                Next
            Case FieldNumber.TVNetwork
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.TVNetwork = CStr(data)
                    If toggle Then mpd.TVNetworkToggle = True
                Next
            Case FieldNumber.TVSeriesDescription
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.TVSeriesDescription = CStr(data)
                    If toggle Then mpd.TVSeriesDescriptionToggle = True
                Next
            Case FieldNumber.StarRating
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.StarRating = SafeStringToInteger(CStr(data))
                    If toggle Then mpd.StarRatingToggle = True
                Next
            Case FieldNumber.ShortDescription
                ' As with Title, virtual mode writes only to virtualMpd; the text is stored as
                ' given, without trimming.
                If virtualEntries Then
                    virtualMpd.ShortDescription = CStr(data)
                Else
                    For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                        Dim mpd As MP4Data = item.Tag
                        mpd.ShortDescription = CStr(data)
                        If toggle Then mpd.ShortDescriptionToggle = True
                    Next
                End If
            ' Same split as ShortDescription: virtualMpd in virtual mode, otherwise every selected
            ' record.
            Case FieldNumber.LongDescription
                If virtualEntries Then
                    virtualMpd.LongDescription = CStr(data)
                Else
                    For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                        Dim mpd As MP4Data = item.Tag
                        mpd.LongDescription = CStr(data)
                        If toggle Then mpd.LongDescriptionToggle = True
                    Next
                End If
            ' HD is stored as a byte, but the value is first tested as an integer.
            Case FieldNumber.HD
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    ' When the integer conversion returns -1, data itself is replaced by 0, so
                    ' CStr gives "0" and HD becomes byte 0. Because data is reassigned inside the
                    ' loop, later rows in the same call see 0 from the start; "-1" thus ends up as
                    ' HD 0 on every selected record.
                    If SafeStringToInteger(CStr(data)) = -1 Then data = 0
                    mpd.HD = SafeStringToByte(CStr(data))
                    If toggle Then mpd.HDToggle = True
                Next
            Case FieldNumber.CNID
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.CNID = SafeStringToInteger(CStr(data))
                    If toggle Then mpd.CNIDToggle = True
                Next
            Case FieldNumber.IMDB
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.IMDBID = CStr(data)
                    If toggle Then mpd.IMDBIDToggle = True
                Next
            ' ASIN has no toggle flag here, so the toggle argument has no effect on this field.
            Case FieldNumber.ASIN
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.ASIN = CStr(data)
                Next
            ' CType requires data to be a Bitmap and throws InvalidCastException for any other
            ' type. BitmapToByteArray is called again for each selected record rather than once
            ' for all of them.
            Case FieldNumber.Cover
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Cover = BitmapToByteArray(CType(data, Bitmap))
                    If toggle Then mpd.CoverToggle = True
                Next
            ' The FeedURL field number is stored in the CoverArtURL property, while the flag
            ' raised is FeedURLToggle.
            Case FieldNumber.FeedURL
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.CoverArtURL = CStr(data)
                    If toggle Then mpd.FeedURLToggle = True
                Next
            Case FieldNumber.EpisodeURL
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.EpisodeURL = CStr(data)
                    If toggle Then mpd.EpisodeURLToggle = True
                Next
            Case FieldNumber.Category
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Category = CStr(data)
                    If toggle Then mpd.CategoryToggle = True
                Next
            Case FieldNumber.Keyword
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Keyword = CStr(data)
                    If toggle Then mpd.KeywordToggle = True
                Next
            ' Advisory, Podcast, Gapless and Compilation are byte-valued, so their text goes
            ' through SafeStringToByte rather than the integer conversion.
            Case FieldNumber.Advisory
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Advisory = SafeStringToByte(CStr(data))
                    If toggle Then mpd.AdvisoryToggle = True
                Next
            Case FieldNumber.Podcast
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Podcast = SafeStringToByte(CStr(data))
                    If toggle Then mpd.PodcastToggle = True
                Next
            Case FieldNumber.Copyright
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Copyright = CStr(data)
                    If toggle Then mpd.CopyrightToggle = True
                Next
            Case FieldNumber.Studio
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Studio = CStr(data)
                    If toggle Then mpd.StudioToggle = True
                Next
            ' Track start is converted with SafeStringToShort, while track end and both disk
            ' values use SafeStringToByte. Start and end share TracksToggle, so editing either
            ' half of the pair marks the whole pair for writing.
            Case FieldNumber.TrackStart
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Tracks.index = SafeStringToShort(CStr(data)) : If toggle Then mpd.TracksToggle = True
                Next
            Case FieldNumber.TrackEnd
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Tracks.total = SafeStringToByte(CStr(data)) : If toggle Then mpd.TracksToggle = True
                Next
            ' Disk index and total share DisksToggle in the same way as the track pair above.
            Case FieldNumber.DiskStart
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Disks.index = SafeStringToByte(CStr(data)) : If toggle Then mpd.DisksToggle = True
                Next
            Case FieldNumber.DiskEnd
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Disks.total = SafeStringToByte(CStr(data)) : If toggle Then mpd.DisksToggle = True
                Next
            Case FieldNumber.Grouping
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Grouping = CStr(data)
                    If toggle Then mpd.GroupingToggle = True
                Next
            Case FieldNumber.EncodingTool
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.EncodingTool = CStr(data)
                    If toggle Then mpd.EncodingToolToggle = True
                Next
            Case FieldNumber.EncodedBy
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.EncodedBy = CStr(data)
                    If toggle Then mpd.EncodedByToggle = True
                Next
            Case FieldNumber.Comment
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Comment = CStr(data)
                    If toggle Then mpd.CommentToggle = True
                Next
            Case FieldNumber.Gapless
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Gapless = SafeStringToByte(CStr(data))
                    If toggle Then mpd.GaplessToggle = True
                Next
            Case FieldNumber.Compilation
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Compilation = SafeStringToByte(CStr(data))
                    If toggle Then mpd.CompilationToggle = True
                Next
            ' The album properties are lower-case as album and albumArtist on MP4Data, while their
            ' toggle flags are AlbumToggle and AlbumArtistToggle.
            Case FieldNumber.Album
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.album = CStr(data)
                    If toggle Then mpd.AlbumToggle = True
                Next
            Case FieldNumber.AlbumArtist
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.albumArtist = CStr(data)
                    If toggle Then mpd.AlbumArtistToggle = True
                Next
            ' The sort fields (name, artist, album artist, album, show) are plain strings stored
            ' exactly as typed, each with its own toggle flag.
            Case FieldNumber.SortName
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.SortName = CStr(data)
                    If toggle Then mpd.SortNameToggle = True
                Next
            Case FieldNumber.SortArtist
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.SortArtist = CStr(data)
                    If toggle Then mpd.SortArtistToggle = True
                Next
            Case FieldNumber.SortAlbumArtist
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.SortAlbumArtist = CStr(data)
                    If toggle Then mpd.SortAlbumArtistToggle = True
                Next
            Case FieldNumber.SortAlbum
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.SortAlbum = CStr(data)
                    If toggle Then mpd.SortAlbumToggle = True
                Next
            Case FieldNumber.SortShow
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.SortShow = CStr(data)
                    If toggle Then mpd.SortShowToggle = True
                Next
            ' data must be a MKVLibrary.MKVLib.coverData value; the CType conversion fails for
            ' anything else.
            Case FieldNumber.KodiNFO
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.KodiNFO = CType(data, MKVLibrary.MKVLib.coverData)
                    If toggle Then mpd.KodiNFOToggle = True
                Next
            ' data must be a chapterData array. Arrays are reference types, so every selected
            ' record receives the same array instance, and a later change to its elements shows in
            ' all of them.
            Case FieldNumber.Chapters
                For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                    Dim mpd As MP4Data = item.Tag
                    mpd.Chapters = CType(data, chapterData())
                    If toggle Then mpd.ChaptersToggle = True
                Next
        End Select

    End Sub

End Module
