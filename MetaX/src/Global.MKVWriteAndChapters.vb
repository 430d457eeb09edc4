Option Compare Text

Imports System.IO
Imports System.Xml

Partial Module [Global]

#Region "Writers"

    ''' <summary>
    ''' Writes tags from the shared threadMPD to its MKV file, in the pattern of AVIWrite and
    ''' WMVWrite. The outcome is reported through threadStatus, and killSwitch is set on failure.
    ''' </summary>
    Friend Sub MKVWrite(Optional ByVal copy As Boolean = False)
        Dim mkvTags As New MKVLibrary.MKVLib.MKVTags
        threadStatus = False
        Try
            If Not DontWriteTitle AndAlso (autoCheckAll OrElse threadMPD.TitleToggle) Then
                mkvTags.name = NormalizeString(threadMPD.NameFromFormat("Title"), False)
                mkvTags.nameToggle = True
            End If

            If autoCheckAll OrElse threadMPD.ActorsToggle Then
                If threadMPD.Actors = "" Then
                    mkvTags.artist = ""
                Else
                    Dim strippedArtist = RemoveThumb(threadMPD.Actors)
                    If strippedArtist.Length > 254 AndAlso Not dontEllipActors Then
                        strippedArtist = strippedArtist.Substring(0, 250) & "..."
                    End If
                    If forceArtistsActors Then threadMPD.Cast = strippedArtist
                    If Not dontWriteArtists Then mkvTags.artist = NormalizeString(strippedArtist, False)
                End If
                mkvTags.artistToggle = True
            End If

            If autoCheckAll OrElse threadMPD.MovieDateToggle Then
                mkvTags.releaseDate = threadMPD.MovieDate
                mkvTags.releaseDateToggle = True
            End If

            If autoCheckAll OrElse threadMPD.GenreToggle Then
                If threadMPD.Genre <> "" AndAlso peopleSepChar <> "," Then threadMPD.Genre = threadMPD.Genre.Replace(",", peopleSepChar)
                mkvTags.genre = threadMPD.Genre
                mkvTags.genreToggle = True
            End If

            If autoCheckAll OrElse threadMPD.ShortDescriptionToggle Then
                mkvTags.description = threadMPD.ShortDescription
                mkvTags.descriptionToggle = True
            End If

            If autoCheckAll OrElse threadMPD.LongDescriptionToggle Then
                threadMPD.LongDescription = CreateLongDescription(threadMPD)
                mkvTags.longDescription = threadMPD.LongDescription
                mkvTags.longDescriptionToggle = True
            End If

            If autoCheckAll OrElse threadMPD.RatingToggle Then
                mkvTags.contentRating = threadMPD.Rating
                mkvTags.contentRatingToggle = True
            End If

            If autoCheckAll OrElse threadMPD.KindToggle Then
                mkvTags.kind = threadMPD.Kind
                mkvTags.kindToggle = True
            End If

            If autoCheckAll OrElse threadMPD.DirectorToggle Then
                mkvTags.director = threadMPD.Director
                mkvTags.directorToggle = True
            End If

            If autoCheckAll OrElse threadMPD.ProducerToggle Then
                mkvTags.producer = threadMPD.Producer
                mkvTags.producerToggle = True
            End If

            If autoCheckAll OrElse threadMPD.ScreenWriterToggle Then
                mkvTags.screenWriter = threadMPD.Screenwriter
                mkvTags.screenwriterToggle = True
            End If

            If autoCheckAll OrElse threadMPD.StudioToggle Then
                mkvTags.studio = threadMPD.Studio
                mkvTags.studioToggle = True
            End If

            ' Past the use limit this returns before any write or count, as in AVIWrite.
            If registeredUser = False AndAlso useCount > maxUseCount Then
                Exit Sub
            Else
                With threadMPD
                    If .TVShowToggle Then mkvTags.TVShowName = .TVShow : mkvTags.TVShowNameToggle = True
                    If .TVSeasonToggle Then mkvTags.TVSeason = .TVSeason : mkvTags.TVSeasonToggle = True
                    If .TVEpisodeToggle Then mkvTags.TVEpisode = .TVEpisode : mkvTags.TVEpisodeToggle = True
                    If .TVEpisodeIDToggle Then mkvTags.TVEpisodeTitle = .NameFromFormat("Episode") : mkvTags.TVEpisodeTitleToggle = True
                    If .SortNameToggle Then mkvTags.sortName = NormalizeString(.SortName, False) : mkvTags.sortNameToggle = True
                    If .KeywordToggle Then mkvTags.keywords = NormalizeString(.Keyword, False) : mkvTags.keywordsToggle = True
                    If .CopyrightToggle Then mkvTags.copyright = NormalizeString(.Copyright, False) : mkvTags.copyrightToggle = True
                    If .EncodingToolToggle Then mkvTags.encodingTool = .EncodingTool : mkvTags.encodingToolToggle = True
                    If .EncodedByToggle Then mkvTags.encodedBy = .EncodedBy : mkvTags.encodedByToggle = True
                    If .CommentToggle Then mkvTags.comment = NormalizeString(.Comment, False) : mkvTags.commentToggle = True
                    If .AlbumToggle Then mkvTags.album = .album : mkvTags.albumToggle = True
                    If .AlbumArtistToggle Then mkvTags.albumArtist = .albumArtist : mkvTags.albumArtistToggle = True
                    If .GroupingToggle Then mkvTags.grouping = .Grouping : mkvTags.groupingToggle = True
                    If .IMDBIDToggle Then mkvTags.IMDB = .IMDBID : mkvTags.IMDBToggle = True
                    If .KodiNFOToggle Then mkvTags.KodiNFO = .KodiNFO : mkvTags.KodiNFOToggle = True
                End With

                ' Chapter lengths become start and end times in ms, one after the other from 0.
                If (autoCheckAll OrElse threadMPD.ChaptersToggle) AndAlso threadMPD.Chapters IsNot Nothing Then
                    Dim t As UInteger = 0
                    Array.Resize(mkvTags.chapters, threadMPD.Chapters.Length)
                    For i As Integer = 0 To threadMPD.Chapters.Length - 1
                        mkvTags.chapters(i).title = threadMPD.Chapters(i).title
                        mkvTags.chapters(i).UID = threadMPD.Chapters(i).UID
                        mkvTags.chapters(i).startTime = t
                        t += CUInt(threadMPD.Chapters(i).duration.TotalMilliseconds)
                        mkvTags.chapters(i).endTime = t
                    Next
                    mkvTags.chaptersToggle = True
                End If

                ' Same cover sources as WMVWrite; a default cover or none removes the cover.
                If autoCheckAll OrElse threadMPD.CoverToggle Then
                    mkvTags.coverArtToggle = True
                    If threadMPD.Cover IsNot Nothing AndAlso Not CompareCovers(threadMPD.Cover, defaultCoverBytes) Then
                        Dim data() As Byte = threadMPD.Cover
                        If useiTunesCoverArt AndAlso GetiTunesCoverArtURLFromQueue() <> "" AndAlso GetiTunesCoverArtFromQueue() Is Nothing Then
                            SetiTunesCoverArtToQueue(GetCoverArt(GetiTunesCoverArtURLFromQueue()))
                        End If
                        If useiTunesCoverArt AndAlso GetiTunesCoverArtFromQueue() IsNot Nothing Then
                            data = GetiTunesCoverArtFromQueue()
                        ElseIf coverArtFilename IsNot Nothing Then
                            data = BitmapByteArrayFromFile(coverArtFilename)
                        End If
                        mkvTags.coverArt.data = data
                        mkvTags.coverArt.mimeType = "image/jpeg"
                        mkvTags.coverArt.filename = "cover.jpg"
                    End If
                End If
            End If
            ' The use is charged before WriteMKV runs, so a write that then fails still uses one.
            If registeredUser = False Then
                useCount += 1
                StoreCount(useCount)
            End If

            threadStatus = MKVLibrary.MKVLib.WriteMKV(threadMPD.Filename, mkvTags, If(enableDebug, DBPath & "MKVWrite.log", ""))
        Catch ex As MKVLibrary.MKVLibException
            If CheckAvailVirtualMemory() Then MsgBox(LA_String142 & threadMPD.Filename & LA_String8 & ex.Message & crlf & LA_String143 & threadMPD.Filename & LA_String144 & LA_String147)
            killSwitch = True
            threadStatus = False
        Catch ex As Exception
            If CheckAvailVirtualMemory() Then MsgBox(LA_String142 & threadMPD.Filename & LA_String8 & ex.Message & LA_String148 & ex.StackTrace & crlf & LA_String143 & threadMPD.Filename & LA_String144 & LA_String147)
            killSwitch = True
            threadStatus = False
        End Try
    End Sub

    ''' <summary>
    ''' Called by ReadMKV after the kind, season and episode are set and the file name parsed, so
    ''' only tags that hold a value replace what is on mpd. Flags are stored as 255 (unset).
    ''' </summary>
    Friend Sub CopyMKVToMP4(ByVal mpd As MP4Data, ByVal mkv As MKVLibrary.MKVLib.MKVTags)
        If mkv.name = "" Then mkv.name = mkv.title
        If mkv.name = "" Then
            If mpd.Title Is Nothing Then mpd.Title = titleFromFileName(mpd.Filename)
        Else
            mpd.Title = mkv.name
        End If
        If stripInfo Then mpd.Title = getStrippedTitle(mpd.Title)
        If mkv.artist IsNot Nothing Then
            mpd.Actors = mkv.artist
            If forceArtistsActors Then mpd.Cast = mpd.Actors
        End If

        mpd.HD = 255
        mpd.Advisory = 255
        mpd.Podcast = 255
        mpd.Gapless = 255
        mpd.Compilation = 255
        mpd.CNID = -1
        If mkv.trackNumber > 0 Then mpd.Tracks = New MP4V2Wrapper.trackDisk With {.index = mkv.trackNumber, .total = -1}
        If mkv.TVShowName <> "" Then mpd.TVShow = mkv.TVShowName
        If mkv.TVEpisodeTitle <> "" Then mpd.TVEpisodeID = mkv.TVEpisodeTitle
        If mkv.releaseDate <> "" Then mpd.MovieDate = mkv.releaseDate
        mpd.Director = mkv.director
        mpd.Producer = mkv.producer
        mpd.Screenwriter = mkv.screenWriter
        mpd.Studio = mkv.studio
        mpd.Comment = mkv.comment
        mpd.Genre = mkv.genre
        mpd.ShortDescription = mkv.description
        If mkv.longDescription <> "" Then mpd.LongDescription = mkv.longDescription
        mpd.Rating = mkv.contentRating
        mpd.SortName = mkv.sortName
        mpd.Copyright = mkv.copyright
        mpd.EncodingTool = mkv.encodingTool
        mpd.EncodedBy = mkv.encodedBy
        mpd.Keyword = mkv.keywords
        mpd.album = mkv.album
        mpd.albumArtist = mkv.albumArtist
        mpd.Grouping = mkv.grouping
        mpd.IMDBID = mkv.IMDB
        mpd.duration = TimeSpan.FromMilliseconds(mkv.duration)

        ' Chapters carry start and end times in ms. A chapter without an end runs to the next
        ' start, the last one to the end of the file.
        If mkv.chapters IsNot Nothing AndAlso mkv.chapters.Length > 0 Then
            Dim n As Integer = mkv.chapters.Length
            ReDim mpd.Chapters(n - 1)
            For i As Integer = 0 To n - 1
                Dim e As Long = mkv.chapters(i).endTime
                If e <= mkv.chapters(i).startTime Then e = If(i < n - 1, CLng(mkv.chapters(i + 1).startTime), mkv.duration)
                mpd.Chapters(i).number = i + 1
                mpd.Chapters(i).title = mkv.chapters(i).title
                mpd.Chapters(i).UID = mkv.chapters(i).UID
                mpd.Chapters(i).duration = TimeSpan.FromMilliseconds(Math.Max(0, e - mkv.chapters(i).startTime))
            Next
            mpd.origChapters = CType(mpd.Chapters.Clone, chapterData())
        End If

        If mkv.coverArt.data IsNot Nothing Then mpd.Cover = mkv.coverArt.data
        If mkv.KodiNFO.data IsNot Nothing Then mpd.KodiNFO = mkv.KodiNFO
        If mpd.Title = "" Then mpd.Title = titleFromFileName(mpd.Filename)
    End Sub

#End Region

#Region "Names and sidecars"

    ''' <summary>
    ''' The full path the written file goes to: the name from the renaming formats
    ''' (NameFromFormat("File")), in the tagged folder of its kind when that is set, otherwise in
    ''' the file's own folder.
    ''' </summary>
    Friend Function GetDestFN(ByVal mpd As MP4Data) As String
        Dim tv As Boolean = mpd.Kind = "TV Show"
        Dim dir As String = If(tv, taggedDirTV, taggedDirMovie)
        If Not If(tv, saveTaggedInDirTV, saveTaggedInDirMovie) OrElse dir = "" Then dir = MyGetDirectoryName(mpd.Filename)
        Return dir & Path.GetFileName(mpd.NameFromFormat("File"))
    End Function

    ''' <summary>
    ''' The index line of a library record: the lower-cased title, with season and episode for a
    ''' TV show or the date for a movie, then the record's offset in the library file, all
    ''' separated by vbFormFeed.
    ''' </summary>
    Friend Function CreateIDXKey(ByVal mpd As MP4Data) As String
        Dim key As String = mpd.Title.Trim
        If mpd.Kind = "TV Show" Then
            key &= vbFormFeed & mpd.TVSeason & vbFormFeed & mpd.TVEpisode
        ElseIf mpd.Kind = "Movie" Then
            key &= vbFormFeed & mpd.MovieDate
        End If
        Return key.ToLower & vbFormFeed & mpd.offset
    End Function

    ''' <summary>
    ''' Builds the iTunMOVI property list that ReadITUNAtom reads: one array of name dicts each for
    ''' cast, directors, screenwriters and producers (lists split on peopleSepChar), and the
    ''' studio string. Empty lists are left out.
    ''' </summary>
    Friend Function CreateITUNAtom(ByVal mpd As MP4Data) As String
        Dim sb As New Text.StringBuilder("<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf &
            "<!DOCTYPE plist PUBLIC ""-//Apple//DTD PLIST 1.0//EN"" ""http://www.apple.com/DTDs/PropertyList-1.0.dtd"">" & vbLf &
            "<plist version=""1.0"">" & vbLf & "<dict>" & vbLf)
        Dim lists As String(,) = {{"cast", mpd.Cast}, {"directors", mpd.Director}, {"screenwriters", mpd.Screenwriter}, {"producers", mpd.Producer}}
        For i As Integer = 0 To lists.GetUpperBound(0)
            If lists(i, 1) = "" Then Continue For
            sb.Append(vbTab & "<key>" & lists(i, 0) & "</key>" & vbLf & vbTab & "<array>" & vbLf)
            For Each p As String In lists(i, 1).Split(peopleSepChar.ToCharArray)
                If p.Trim <> "" Then sb.Append(vbTab & vbTab & "<dict>" & vbLf & vbTab & vbTab & vbTab & "<key>name</key>" & vbLf &
                    vbTab & vbTab & vbTab & "<string>" & Security.SecurityElement.Escape(p.Trim) & "</string>" & vbLf & vbTab & vbTab & "</dict>" & vbLf)
            Next
            sb.Append(vbTab & "</array>" & vbLf)
        Next
        If mpd.Studio <> "" Then sb.Append(vbTab & "<key>studio</key>" & vbLf & vbTab & "<string>" & Security.SecurityElement.Escape(mpd.Studio) & "</string>" & vbLf)
        Return sb.Append("</dict>" & vbLf & "</plist>" & vbLf).ToString
    End Function

    ''' <summary>
    ''' Writes the Plex match hint file (.plexmatch) in the video's folder: the title (the show
    ''' for a TV episode), the year, and the TMDB and IMDB ids that are known.
    ''' </summary>
    Friend Sub CreatePlexHintFile(ByVal mpd As MP4Data)
        Dim sb As New Text.StringBuilder
        Dim d As Date
        Try
            If mpd.Kind = "TV Show" Then
                sb.AppendLine("title: " & mpd.TVShow)
                If mpd.TVSeriesDebut <> Nothing Then sb.AppendLine("year: " & mpd.TVSeriesDebut.Year)
            Else
                sb.AppendLine("title: " & mpd.NameFromFormat("Title"))
                If MyDateTryParse(mpd.MovieDate, d) Then sb.AppendLine("year: " & d.Year)
            End If
            If mpd.CNID > 0 AndAlso mpd.IDisTMDB Then sb.AppendLine("tmdbid: " & mpd.CNID)
            If mpd.IMDBID <> "" Then sb.AppendLine("imdbid: " & mpd.IMDBID)
            File.WriteAllText(MyGetDirectoryName(mpd.Filename) & ".plexmatch", sb.ToString)
        Catch ex As Exception
            LogError("Could not create the Plex hint file, " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the movie library (MovieLibrary.dat, with its index MovieLibrary.idx) in MMDirectory,
    ''' or in DBPath when that is empty, creating an empty library (type 10, no records, the
    ''' trailing zero byte) when there is none. The flag labels are the four tag texts. Returns
    ''' False when the files cannot be opened.
    ''' </summary>
    Friend Function GetMovieLibraryDB() As Boolean
        flagLabels = New String(3) {}
        For i As Integer = 0 To 3
            If tagText(i) <> "" Then flagLabels(i) = tagText(i)
        Next
        If MLbw IsNot Nothing Then Return True
        Dim fn As String = If(MMDirectory <> "", MMDirectory, DBPath) & "MovieLibrary"
        Try
            MLfs = New FileStream(fn & ".dat", FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.Read)
            MLbr = New BinaryReader(MLfs)
            MLbw = New BinaryWriter(MLfs)
            If MLfs.Length = 0 Then
                MLbw.Write(10)
                MLbw.Write(0)
                MLbw.Write(CByte(0))
                MLbw.Flush()
            End If
            MLIfs = New FileStream(fn & ".idx", FileMode.OpenOrCreate, FileAccess.Write, FileShare.Read)
            MLIsw = New StreamWriter(MLIfs)
            MLIsw.AutoFlush = True
        Catch ex As Exception
            LogError("Could not open the movie library " & fn & ", " & ex.Message)
            If MLfs IsNot Nothing Then MLfs.Close()
            MLfs = Nothing : MLbr = Nothing : MLbw = Nothing : MLIsw = Nothing
            Return False
        End Try
        Return True
    End Function

#End Region

#Region "Readers"

    ''' <summary>
    ''' Reads the preset that the Presets dialog saved as DBPath &amp; name &amp; ".pst" (one record
    ''' written by MP4Data.Write). Returns Nothing when the file cannot be read.
    ''' </summary>
    Friend Function ReadPST(ByVal name As String) As MP4Data
        Dim d As New MP4Data
        Try
            Using br As New BinaryReader(New FileStream(DBPath & name & ".pst", FileMode.Open, FileAccess.Read))
                ' Read reports False for a record without a title, which a preset may be.
                d.Read(br)
            End Using
        Catch ex As Exception
            LogError("Could not read preset " & name & ", " & ex.Message)
            Return Nothing
        End Try
        Return d
    End Function

    ' Element names of WriteNFO and their fields: the default NFO and profile mapping.
    Private Const NFONames As String = "movie=movie tvshow=tvshow musicvideo=musicvideo title=title sorttitle=sorttitle year=year fulldate=premiered outline=shortDesc plot=longDesc mpaa=rating id=id genre=genre director=director studio=studio actor=actor album=album"

    ''' <summary>
    ''' Reads the NFO that WriteNFOToFile writes next to the video (or one the user picks).
    ''' </summary>
    Friend Sub ReadNFOFile(ByVal mpd As MP4Data)
        If NFOMappingData Is Nothing Then NFOMappingData = Mapping(NFONames)
        ReadMappedXML(mpd, PickFile(Path.ChangeExtension(mpd.Filename, ".nfo"), mpd.Filename, "NFO (*.nfo)|*.nfo|All files (*.*)|*.*"), AddressOf NFONameToIndex)
    End Sub

    ''' <summary>
    ''' Reads the WDTV XML that WriteWDTVXML writes next to the video (or one the user picks).
    ''' </summary>
    Friend Sub ReadXMLFile(ByVal mpd As MP4Data)
        If XMLMappingData Is Nothing Then XMLMappingData = Mapping("title=title year=premiered plot=shortDesc overview=longDesc mpaa=rating id=id genre=genre director=director cast=actor")
        ReadMappedXML(mpd, PickFile(Path.ChangeExtension(mpd.Filename, ".xml"), mpd.Filename, "XML (*.xml)|*.xml|All files (*.*)|*.*"), AddressOf XMLNameToIndex)
    End Sub

    ''' <summary>
    ''' Reads an XML file of another media program that the user picks, its elements named by the
    ''' profile mapping (by default the NFO names).
    ''' </summary>
    Friend Sub ReadProfileFile(ByVal mpd As MP4Data)
        If ProfileMappingData Is Nothing Then ProfileMappingData = Mapping(NFONames)
        ReadMappedXML(mpd, PickFile("", mpd.Filename, "XML (*.xml;*.nfo)|*.xml;*.nfo|All files (*.*)|*.*"), AddressOf ProfileNameToIndex)
    End Sub

    ''' <summary>
    ''' "name=field name=field ..." to a mapping table.
    ''' </summary>
    Private Function Mapping(ByVal spec As String) As XMLMapping()
        Dim m As New List(Of XMLMapping)
        For Each p As String In spec.Split(" "c)
            m.Add(New XMLMapping(p.Split("="c)(0), CType([Enum].Parse(GetType(MP4FieldNumber), p.Split("="c)(1)), MP4FieldNumber)))
        Next
        Return m.ToArray
    End Function

    ''' <summary>
    ''' fn when it exists, otherwise the file the user picks in the folder of video ("" when none).
    ''' </summary>
    Private Function PickFile(ByVal fn As String, ByVal video As String, ByVal filter As String) As String
        If fn <> "" AndAlso File.Exists(fn) Then Return fn
        Dim ofd As New OpenFileDialog
        ofd.CheckFileExists = True
        ofd.Filter = filter
        If video <> "" Then ofd.InitialDirectory = Path.GetDirectoryName(video)
        If ofd.ShowDialog() = DialogResult.OK Then Return ofd.FileName
        Return ""
    End Function

    ''' <summary>
    ''' Sets the fields of mpd from the root's children of the XML file fn, each element name
    ''' mapped to a field by map; the root's name sets the kind. Each field set gets its toggle.
    ''' Lists written as "a / b" come back as "a, b"; actors as "Name (Role) [thumb]".
    ''' </summary>
    Private Sub ReadMappedXML(ByVal mpd As MP4Data, ByVal fn As String, ByVal map As Func(Of String, MP4FieldNumber))
        Dim doc As New XmlDocument
        Dim actors As New List(Of String)
        Dim d As Date
        If fn = "" Then Exit Sub
        Try
            doc.XmlResolver = Nothing
            doc.LoadXml(File.ReadAllText(fn))
            Select Case map(doc.DocumentElement.Name)
                Case MP4FieldNumber.movie : mpd.Kind = "Movie" : mpd.KindToggle = True
                Case MP4FieldNumber.tvshow : mpd.Kind = "TV Show" : mpd.KindToggle = True
                Case MP4FieldNumber.musicvideo : mpd.Kind = "Music Video" : mpd.KindToggle = True
            End Select
            For Each n As XmlNode In doc.DocumentElement.ChildNodes
                If n.NodeType <> XmlNodeType.Element Then Continue For
                Dim v As String = n.InnerText.Trim
                If n.Name = "uniqueid" AndAlso CType(n, XmlElement).GetAttribute("type") = "imdb" Then mpd.IMDBID = v : mpd.IMDBIDToggle = True
                Select Case map(n.Name)
                    Case MP4FieldNumber.title : mpd.Title = v : mpd.TitleToggle = True
                    Case MP4FieldNumber.sorttitle : mpd.SortName = v : mpd.SortNameToggle = True
                    Case MP4FieldNumber.year
                        If mpd.MovieDate Is Nothing OrElse Not mpd.MovieDate.StartsWith(v) Then mpd.MovieDate = v
                        mpd.MovieDateToggle = True
                    Case MP4FieldNumber.premiered, MP4FieldNumber.dateadded
                        mpd.MovieDate = If(MyDateTryParse(v, d), d.ToString(dateString), v)
                        mpd.MovieDateToggle = True
                    Case MP4FieldNumber.shortDesc : mpd.ShortDescription = v : mpd.ShortDescriptionToggle = True
                    Case MP4FieldNumber.longDesc : mpd.LongDescription = v : mpd.LongDescriptionToggle = True
                    Case MP4FieldNumber.rating : mpd.Rating = v : mpd.RatingToggle = True
                    Case MP4FieldNumber.genre : mpd.Genre = SplitList(v, ", ") : mpd.GenreToggle = True
                    Case MP4FieldNumber.director : mpd.Director = v : mpd.DirectorToggle = True
                    Case MP4FieldNumber.studio : mpd.Studio = v : mpd.StudioToggle = True
                    Case MP4FieldNumber.album : mpd.album = v : mpd.AlbumToggle = True
                    Case MP4FieldNumber.albumartist : mpd.albumArtist = v : mpd.AlbumArtistToggle = True
                    Case MP4FieldNumber.seriesName : mpd.TVShow = v : mpd.TVShowToggle = True
                    Case MP4FieldNumber.episodetitle : mpd.TVEpisodeID = v : mpd.TVEpisodeIDToggle = True
                    Case MP4FieldNumber.art : mpd.CoverArtURL = v
                    Case MP4FieldNumber.season : If IsNumeric(v) Then mpd.TVSeason = CInt(v) : mpd.TVSeasonToggle = True
                    Case MP4FieldNumber.episode : If IsNumeric(v) Then mpd.TVEpisode = CInt(v) : mpd.TVEpisodeToggle = True
                    Case MP4FieldNumber.id : If IsNumeric(v) AndAlso v <> "-1" Then mpd.CNID = CInt(v) : mpd.CNIDToggle = True
                    Case MP4FieldNumber.actor
                        If n("name") Is Nothing Then
                            actors.Add(SplitList(v, peopleSepChar & " "))
                        Else
                            Dim a As String = n("name").InnerText.Trim
                            If n("role") IsNot Nothing AndAlso n("role").InnerText.Trim <> "" Then a &= " (" & n("role").InnerText.Trim & ")"
                            If n("thumb") IsNot Nothing AndAlso n("thumb").InnerText.Trim <> "" Then a &= " [" & n("thumb").InnerText.Trim & "]"
                            actors.Add(a)
                        End If
                End Select
            Next
            If actors.Count > 0 Then
                mpd.Actors = String.Join(peopleSepChar & " ", actors)
                mpd.ActorsToggle = True
                If forceArtistsActors Then mpd.Cast = mpd.Actors : mpd.CastToggle = True
            End If
        Catch ex As Exception
            LogError("Could not read " & fn & ", " & ex.Message)
        End Try
    End Sub

    Private Function SplitList(ByVal v As String, ByVal sep As String) As String
        Dim parts As New List(Of String)
        For Each p As String In v.Split("/"c)
            If p.Trim <> "" Then parts.Add(p.Trim)
        Next
        Return String.Join(sep, parts)
    End Function

    ''' <summary>
    ''' Chapters of an open MP4 file as MP4V2Wrapper.VBChapterData (number, title, length), or
    ''' Nothing when it has none; then the file's length goes to mpd.duration (the caller sums
    ''' the chapters otherwise).
    ''' </summary>
    Friend Function GetChapterData(ByVal h As IntPtr, ByVal mpd As MP4Data) As MP4V2Wrapper.VBChapterData()
        Dim ci As New MP4V2Wrapper.VBChapterInfo
        MP4V2Wrapper.VBMP4GetChapterInfo(h, ci)
        If ci.chapters Is Nothing OrElse ci.chapters.Length = 0 Then
            mpd.duration = TimeSpan.FromSeconds(ci.duration)
            Return Nothing
        End If
        Return ci.chapters
    End Function

    ''' <summary>
    ''' Reads &lt;video&gt;.ogg.txt, or an OGG chapter file the user picks.
    ''' </summary>
    Friend Function GetOGGChapterInfo(ByVal mpd As MP4Data) As chapterData()
        Dim fn As String = PickFile(Path.ChangeExtension(mpd.Filename, ".ogg.txt"), mpd.Filename, "OGG chapters (*.txt)|*.txt|All files (*.*)|*.*")
        If fn = "" Then Return Nothing
        Return GetOGGChapterInfoWithFilename(mpd, fn)
    End Function

    ''' <summary>
    ''' OGG chapter text: CHAPTERnn=hh:mm:ss.mmm and CHAPTERnnNAME=title lines.
    ''' </summary>
    Friend Function GetOGGChapterInfoWithFilename(ByVal mpd As MP4Data, ByVal fn As String) As chapterData()
        Dim titles As New List(Of String), starts As New List(Of TimeSpan)
        Try
            For Each l As String In File.ReadAllLines(fn)
                Dim p As Integer = l.IndexOf("=")
                If p < 8 OrElse Not l Like "CHAPTER*" Then Continue For
                If l.Substring(0, p) Like "*NAME" Then titles.Add(l.Substring(p + 1).Trim) Else starts.Add(ChapTime(l.Substring(p + 1)))
            Next
        Catch ex As Exception
            LogError("Could not read " & fn & ", " & ex.Message)
            Return Nothing
        End Try
        Return StartsToChapters(titles, starts, mpd.duration)
    End Function

    ''' <summary>
    ''' Matroska chapter XML (first edition's ChapterAtoms), from fn or a file the user picks.
    ''' </summary>
    Friend Function GetXMLChapterInfo(ByVal mpd As MP4Data, Optional ByVal fn As String = "") As chapterData()
        Dim titles As New List(Of String), starts As New List(Of TimeSpan)
        Dim last As TimeSpan = mpd.duration
        Dim doc As XmlDocument = LoadChapterXML(mpd, fn)
        If doc Is Nothing Then Return Nothing
        Dim ed As XmlNode = doc.SelectSingleNode("//EditionEntry")
        If ed Is Nothing Then Return Nothing
        For Each a As XmlNode In ed.SelectNodes("ChapterAtom")
            starts.Add(ChapTime(a("ChapterTimeStart")?.InnerText))
            titles.Add(If(a.SelectSingleNode("ChapterDisplay/ChapterString")?.InnerText, ""))
            If a("ChapterTimeEnd") IsNot Nothing Then last = ChapTime(a("ChapterTimeEnd").InnerText)
        Next
        Return StartsToChapters(titles, starts, last)
    End Function

    ''' <summary>
    ''' ChapterGrabber XML (chapter elements with time and name attributes, the length in
    ''' source/duration), from fn or a file the user picks.
    ''' </summary>
    Friend Function GetXMLChapterGrabber(ByVal mpd As MP4Data, Optional ByVal fn As String = "") As chapterData()
        Dim titles As New List(Of String), starts As New List(Of TimeSpan)
        Dim last As TimeSpan = mpd.duration
        Dim doc As XmlDocument = LoadChapterXML(mpd, fn)
        If doc Is Nothing Then Return Nothing
        For Each c As XmlElement In doc.GetElementsByTagName("chapter")
            starts.Add(ChapTime(c.GetAttribute("time")))
            titles.Add(c.GetAttribute("name"))
        Next
        For Each d As XmlNode In doc.GetElementsByTagName("duration")
            If ChapTime(d.InnerText) > TimeSpan.Zero Then last = ChapTime(d.InnerText)
        Next
        Return StartsToChapters(titles, starts, last)
    End Function

    ''' <summary>
    ''' Reads the chapter list text that the chapters export writes ("1. Title [00:05:00]").
    ''' </summary>
    Friend Function GetMetaXChapterInfo(ByVal mpd As MP4Data, Optional ByVal fn As String = "") As chapterData()
        If fn = "" Then fn = PickFile("", mpd.Filename, "Text (*.txt)|*.txt|All files (*.*)|*.*")
        If fn = "" Then Return Nothing
        Try
            Return MainForm.DecodeChapterText(File.ReadAllText(fn))
        Catch ex As Exception
            LogError("Could not read " & fn & ", " & ex.Message)
            Return Nothing
        End Try
    End Function

    Private Function LoadChapterXML(ByVal mpd As MP4Data, ByVal fn As String) As XmlDocument
        If fn = "" Then fn = PickFile("", mpd.Filename, "XML (*.xml)|*.xml|All files (*.*)|*.*")
        If fn = "" Then Return Nothing
        Try
            Dim doc As New XmlDocument
            doc.XmlResolver = Nothing
            doc.LoadXml(File.ReadAllText(fn))
            Return doc
        Catch ex As Exception
            LogError("Could not read " & fn & ", " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A chapter time such as "00:05:21.321" or "00:05:21.321000000"; unreadable gives zero.
    ''' </summary>
    Private Function ChapTime(ByVal s As String) As TimeSpan
        If s Is Nothing Then Return TimeSpan.Zero
        s = s.Trim
        Dim p As Integer = s.IndexOf(".")
        If p <> -1 AndAlso s.Length > p + 8 Then s = s.Substring(0, p + 8)
        Dim t As TimeSpan = ToDuration(s)
        Return If(t < TimeSpan.Zero, TimeSpan.Zero, t)
    End Function

    ''' <summary>
    ''' Chapters numbered from 1, each lasting until the next start, the last until total.
    ''' </summary>
    Private Function StartsToChapters(ByVal titles As List(Of String), ByVal starts As List(Of TimeSpan), ByVal total As TimeSpan) As chapterData()
        If starts.Count = 0 Then Return Nothing
        Dim ch(starts.Count - 1) As chapterData
        For i As Integer = 0 To starts.Count - 1
            Dim e As TimeSpan = If(i < starts.Count - 1, starts(i + 1), total)
            ch(i).number = i + 1
            ch(i).title = If(i < titles.Count, titles(i), "")
            If e > starts(i) Then ch(i).duration = e - starts(i)
        Next
        Return ch
    End Function

#End Region

End Module
