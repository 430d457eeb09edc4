''' <summary>Writing queue entries and reading back what the program wrote.</summary>
Public Class WriteReadTests
    Private Shared Function ReadBack(file As String) As MP4Data
        Dim canceled As Boolean
        Select Case Path.GetExtension(file)
            Case ".mkv" : Return ReadMKV(file, canceled)
            Case ".avi" : Return ReadAVI(file, canceled)
            Case ".wmv" : Return ReadWMV(file, canceled)
            Case Else : Return ReadMP4(file, canceled)
        End Select
    End Function

    Private Shared Function Heat(mpd As MP4Data) As MP4Data
        With mpd
            .Title = "Heat" : .TitleToggle = True
            .Actors = "Al Pacino, Robert De Niro" : .ActorsToggle = True
            .MovieDate = "1995-12-15" : .MovieDateToggle = True
            .Genre = "Crime, Drama" : .GenreToggle = True
            .Rating = "R" : .RatingToggle = True
            .Director = "Michael Mann" : .DirectorToggle = True
        End With
        Return mpd
    End Function

    ' A trial user writes the entry as the Write button does; the file's own reader gives back the
    ' fields, and the chapters and cover where the format holds them (not AVI).
    <Theory>
    <InlineData("mp4")>
    <InlineData("mkv")>
    <InlineData("avi")>
    <InlineData("wmv")>
    Public Sub QueueEntryOfEachFormatIsWrittenAndReadBack(ext As String)
        Dim f = MainWindow()
        Dim lvi = OpenInQueue(MakeMedia(ext))
        Dim mpd = Heat(DirectCast(lvi.Tag, MP4Data))
        mpd.Chapters = {New chapterData With {.number = 1, .title = "Start", .duration = TimeSpan.FromMilliseconds(400)},
                        New chapterData With {.number = 2, .title = "End", .duration = TimeSpan.FromMilliseconds(600)}}
        mpd.Cover = BitmapToByteArray(New Drawing.Bitmap(8, 8))
        mpd.ChaptersToggle = True : mpd.CoverToggle = True
        useCount = 0
        Assert.True(OnUI(Function() f.WriteSelectedEntry(lvi)))
        Assert.Equal(1, useCount)

        Dim back = ReadBack(mpd.Filename)
        Assert.Equal({"Heat", "Al Pacino, Robert De Niro", "1995-12-15", "Crime, Drama", "R"},
                     {back.Title, back.Actors, back.MovieDate, back.Genre, back.Rating})
        If ext = "avi" Then Return
        Assert.Equal("Michael Mann", back.Director)
        Assert.Equal({"Start", "End"}, back.Chapters.Select(Function(c) c.title))
        Assert.Equal({400.0, 600.0}, back.Chapters.Select(Function(c) c.duration.TotalMilliseconds))
        Assert.Equal(mpd.Cover, back.Cover)
        ' The file's own kind is kept when the default type is left to detection.
        Dim savedType = thisDefaultFileType
        Try
            thisDefaultFileType = MetaX.My.Resources.LA_Strings.LA_String210
            Assert.Equal("Movie", ReadBack(mpd.Filename).Kind)
        Finally
            thisDefaultFileType = savedType
        End Try
    End Sub

    ' A data file that an older version left in My Documents\MetaX is moved into the database
    ' folder, and the one left behind is renamed .old.
    <Fact>
    Public Sub OlderDataFileMovesIntoTheDatabaseFolder()
        MainWindow()
        Dim saved = DBPath, old = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\MetaX\Moved.dat"
        Try
            DBPath = TempFolder() & "/"
            Directory.CreateDirectory(Path.GetDirectoryName(old))
            File.WriteAllText(old, "kept")
            UpdateFromOldFiles("Moved.dat")
            Assert.Equal("kept", File.ReadAllText(DBPath & "Moved.dat"))
            Assert.True(File.Exists(old & ".old"))
        Finally
            DBPath = saved
            File.Delete(old) : File.Delete(old & ".old")
        End Try
    End Sub

    ' A file with no title tag is queued under the name of the file.
    <Fact>
    Public Sub UntaggedFileIsQueuedUnderItsName()
        Dim lvi = OpenInQueue(MakeMedia("mkv", "Blade Runner"))
        Assert.Equal("Blade Runner", DirectCast(lvi.Tag, MP4Data).Title)
    End Sub

    ' With streaming optimisation on, moving an MP4 onto its own path optimises it in place and
    ' keeps it.
    <Fact>
    Public Sub StreamingMoveOntoItsOwnPathKeepsTheFile()
        MainWindow()
        Dim file = MakeMedia("mp4")
        Dim saved = enableNetworkStreaming
        Try
            enableNetworkStreaming = True
            Assert.True(OnUI(Function() FileMove(file, file)))
        Finally
            enableNetworkStreaming = saved
        End Try
        Assert.True(IO.File.Exists(file))
    End Sub

    ' With "Use show name as artist (TV)" on, an episode's artist is written as the show name.
    <Fact>
    Public Sub ShowNameIsWrittenAsTheEpisodeArtist()
        Dim f = MainWindow()
        Dim lvi = OpenInQueue(MakeMedia("mp4"))
        Dim mpd = Heat(DirectCast(lvi.Tag, MP4Data))
        mpd.Kind = "TV Show" : mpd.TVShow = "Lost"
        Dim saved = forceShownameToArtist
        Try
            forceShownameToArtist = True
            useCount = 0
            Assert.True(OnUI(Function() f.WriteSelectedEntry(lvi)))
        Finally
            forceShownameToArtist = saved
        End Try
        Assert.Equal("Lost", ReadBack(mpd.Filename).Actors)
    End Sub

    ' With renaming on, the entry is written under its format's name, and the NFO and WDTV XML
    ' written beside it are read back by the queue's Import NFO and Import XML; the vsmeta of this
    ' unrated movie is written whole and read back by Import vsMeta.
    <Fact>
    Public Sub SidecarsWrittenWithTheEntryAreReadBack()
        Dim f = MainWindow()
        Dim lvi = OpenInQueue(MakeMedia("mp4"))
        Dim mpd = Heat(DirectCast(lvi.Tag, MP4Data))
        mpd.LongDescription = "Un braquage à Los Angeles" : mpd.LongDescriptionToggle = True
        Dim saved = {fileTagMovie, writeNFOFile, writeWDTVXMLFile, writeVsMetaFile}, format = fileTagMovieFormat
        Try
            fileTagMovie = True : fileTagMovieFormat = "%1 (%2)"
            writeNFOFile = True : writeWDTVXMLFile = True : writeVsMetaFile = True
            useCount = 0
            errorFlag = False
            Assert.True(OnUI(Function() f.WriteSelectedEntry(lvi)))
            Assert.False(errorFlag)
        Finally
            fileTagMovie = saved(0) : writeNFOFile = saved(1) : writeWDTVXMLFile = saved(2) : writeVsMetaFile = saved(3) : fileTagMovieFormat = format
        End Try
        Assert.Equal("Heat (1995).mp4", Path.GetFileName(mpd.Filename))
        Assert.True(File.Exists(mpd.Filename))

        Dim nfo As New MP4Data With {.Filename = mpd.Filename}, xml As New MP4Data With {.Filename = mpd.Filename}
        OnUI(Sub()
                 ReadNFOFile(nfo)
                 ReadXMLFile(xml)
             End Sub)
        ' The vsmeta is read while another program holds it open for reading only.
        Dim vs As MP4Data
        Using held As New FileStream(mpd.Filename & ".vsmeta", FileMode.Open, FileAccess.Read, FileShare.Read)
            vs = OnUI(Function() VideoStation.ReadVideostationFile(mpd.Filename, "Movie", False))
        End Using
        Assert.Equal({"Heat", "R", "Michael Mann", "1995-12-15", "Un braquage à Los Angeles"}, {vs.Title, vs.Rating, vs.Director, vs.MovieDate, vs.LongDescription})
        For Each back In {nfo, xml}
            Assert.Equal({"Heat", "1995-12-15", "Crime, Drama", "R", "Michael Mann", "Al Pacino, Robert De Niro"},
                         {back.Title, back.MovieDate, back.Genre, back.Rating, back.Director, back.Actors})
            Assert.True(back.TitleToggle AndAlso back.GenreToggle AndAlso back.ActorsToggle)
        Next
        Assert.Equal("Movie", nfo.Kind)
    End Sub

    ' A TV episode is renamed by the episode format into the folder for tagged TV shows (a movie,
    ' renamed in its own folder, is in SidecarsWrittenWithTheEntryAreReadBack).
    <Fact>
    Public Sub GetDestFNMovesEpisodesIntoTheTVFolder()
        MainWindow()
        Dim saved = {fileTagTVShow, saveTaggedInDirTV, twoDigits}
        Dim formats = {fileTagTVShowFormat, taggedDirTV}
        Try
            fileTagTVShow = True : fileTagTVShowFormat = "%3 S%4E%5 %6" : twoDigits = True
            saveTaggedInDirTV = True : taggedDirTV = "/srv/TV/"
            Dim ep As New MP4Data With {.Filename = "/in/lost.mp4", .Kind = "TV Show", .TVShow = "Lost", .TVSeason = 1, .TVEpisode = 5, .TVEpisodeID = "White Rabbit"}
            Assert.Equal("/srv/TV/Lost S01E05 White Rabbit.mp4", GetDestFN(ep))
        Finally
            fileTagTVShow = saved(0) : saveTaggedInDirTV = saved(1) : twoDigits = saved(2)
            fileTagTVShowFormat = formats(0) : taggedDirTV = formats(1)
        End Try
    End Sub

    ' Copy Tags pairs the source folder's video with the destination's video of the same name and
    ' writes the source's tags into it (the temp folders' names hold capitals).
    <Fact>
    Public Sub CopyTagsWritesTheSourceTagsIntoTheSameNamedFile()
        Dim f = MainWindow()
        Dim lvi = OpenInQueue(MakeMedia("mp4", "copied"))
        Dim src = Heat(DirectCast(lvi.Tag, MP4Data))
        useCount = 0
        Assert.True(OnUI(Function() f.WriteSelectedEntry(lvi)))
        Dim dest = MakeMedia("mp4", "copied")
        OnUI(Sub()
                 Using c As New Copy
                     c.Show()
                     c.tbSource.Text = Path.GetDirectoryName(src.Filename)
                     c.tbDestination.Text = Path.GetDirectoryName(dest)
                     c.btnScan.PerformClick()
                     c.btnCopy.PerformClick()
                 End Using
             End Sub)
        Dim ok As Boolean
        Assert.Equal({"Heat", "Crime, Drama"}, {ReadMP4(dest, ok).Title, ReadMP4(dest, ok).Genre})
    End Sub

    ' What /FO exports of a folder, /FI takes back as it is: every column is a known field, and
    ' the fields are written again.
    <Fact>
    Public Sub TagDumpIsTakenBackWithoutErrors()
        Dim f = MainWindow()
        Dim lvi = OpenInQueue(MakeMedia("mp4"))
        Dim mpd = Heat(DirectCast(lvi.Tag, MP4Data))
        useCount = 0
        Assert.True(OnUI(Function() f.WriteSelectedEntry(lvi)))
        Dim dir = Path.GetDirectoryName(mpd.Filename)
        errorFlag = False
        OnUI(Sub()
                 WriteCSVsFromDirectory(dir)
                 ReadCSVFile(Path.Combine(dir, "MetaXDump.tab"))
             End Sub)
        Assert.False(errorFlag)
        Dim ok As Boolean
        Assert.Equal("Heat", ReadMP4(mpd.Filename, ok).Title)
    End Sub

    ' A long description of two lines, exported with a header file that names it, is taken back
    ' whole.
    <Fact>
    Public Sub TagDumpKeepsALongDescriptionOfTwoLines()
        Dim f = MainWindow()
        Dim lvi = OpenInQueue(MakeMedia("mp4"))
        Dim mpd = Heat(DirectCast(lvi.Tag, MP4Data))
        mpd.LongDescription = "A thief plans one last job." & vbCrLf & "A detective hunts him." : mpd.LongDescriptionToggle = True
        useCount = 0
        Assert.True(OnUI(Function() f.WriteSelectedEntry(lvi)))
        Dim dir = Path.GetDirectoryName(mpd.Filename)
        File.WriteAllText(Path.Combine(dir, "fields.txt"), "filename" & vbTab & "title" & vbTab & "longdescription" & vbCrLf)
        OnUI(Sub()
                 WriteCSVsFromDirectory(Path.Combine(dir, "fields.txt"))
                 ReadCSVFile(Path.Combine(dir, "MetaXDump.tab"))
             End Sub)
        Dim ok As Boolean
        Assert.Equal(mpd.LongDescription, ReadMP4(mpd.Filename, ok).LongDescription)
    End Sub

    ' A title with an inch mark leaves one quote in the dump's last row: the import takes it back.
    <Fact>
    Public Sub TagDumpWithAnInchMarkInItsLastRowIsTakenBack()
        Dim f = MainWindow()
        Dim lvi = OpenInQueue(MakeMedia("mp4"))
        Dim mpd = DirectCast(lvi.Tag, MP4Data)
        mpd.Title = "The 12"" Single" : mpd.TitleToggle = True
        useCount = 0
        Assert.True(OnUI(Function() f.WriteSelectedEntry(lvi)))
        Dim dir = Path.GetDirectoryName(mpd.Filename)
        OnUI(Sub()
                 WriteCSVsFromDirectory(dir)
                 ReadCSVFile(Path.Combine(dir, "MetaXDump.tab"))
             End Sub)
        Dim ok As Boolean
        Assert.Equal("The 12"" Single", ReadMP4(mpd.Filename, ok).Title)
    End Sub

    ' A preset saved as the Presets dialog saves it reads back with its values and check marks.
    <Fact>
    Public Sub PresetReadsBackWhatPresetsSaved()
        MainWindow()
        Dim pst As New MP4Data With {.Title = "Nature", .Genre = "Documentary", .GenreToggle = True, .Director = "David Attenborough", .Rating = "PG"}
        Dim name = "WriteReadTests" & Guid.NewGuid().ToString("N")
        Using bw As New BinaryWriter(New FileStream(DBPath & name & ".pst", FileMode.Create))
            pst.Write(bw, True)
        End Using
        Dim back = ReadPST(name)
        File.Delete(DBPath & name & ".pst")
        Assert.Equal({"Nature", "Documentary", "David Attenborough", "PG"}, {back.Title, back.Genre, back.Director, back.Rating})
        Assert.True(back.GenreToggle)
        Assert.False(back.DirectorToggle)
        Assert.Null(ReadPST(name))
    End Sub

    ' Each chapter importer reads its format: chapters last until the next one starts, the last
    ' one until the end (the file's length, or the length the file gives).
    <Fact>
    Public Sub ChapterFilesAreRead()
        Dim mpd = DirectCast(OpenInQueue(MakeMedia("mkv")).Tag, MP4Data)
        Dim dir = Path.GetDirectoryName(mpd.Filename) & "/"
        File.WriteAllLines(Path.ChangeExtension(mpd.Filename, ".ogg.txt"), {"CHAPTER01=00:00:00.000", "CHAPTER01NAME=Start", "CHAPTER02=00:00:00.400", "CHAPTER02NAME=End"})
        File.WriteAllText(dir & "mkv.xml", "<Chapters><EditionEntry><ChapterAtom><ChapterTimeStart>00:00:00.000000000</ChapterTimeStart>" &
            "<ChapterDisplay><ChapterString>Start</ChapterString></ChapterDisplay></ChapterAtom><ChapterAtom><ChapterTimeStart>00:00:00.400000000</ChapterTimeStart>" &
            "<ChapterTimeEnd>00:00:02.000000000</ChapterTimeEnd><ChapterDisplay><ChapterString>End</ChapterString></ChapterDisplay></ChapterAtom></EditionEntry></Chapters>")
        File.WriteAllText(dir & "grabber.xml", "<chapterInfo><source><duration>00:00:03.000</duration></source><chapters>" &
            "<chapter time=""00:00:00.000"" name=""Start"" /><chapter time=""00:00:00.400"" name=""End"" /></chapters></chapterInfo>")
        File.WriteAllLines(dir & "metax.txt", {"1. Start [00:00:00.4000000]", "2. End [00:00:00.6000000]"})

        Assert.True(mpd.duration > TimeSpan.FromSeconds(0.9))
        ' A chapterless MP4 has its length too.
        Assert.True(DirectCast(OpenInQueue(MakeMedia("mp4")).Tag, MP4Data).duration > TimeSpan.FromSeconds(0.9))
        For Each t In {Tuple.Create(OnUI(Function() GetOGGChapterInfo(mpd)), mpd.duration), Tuple.Create(GetXMLChapterInfo(mpd, dir & "mkv.xml"), TimeSpan.FromSeconds(2)),
                       Tuple.Create(GetXMLChapterGrabber(mpd, dir & "grabber.xml"), TimeSpan.FromSeconds(3)), Tuple.Create(GetMetaXChapterInfo(mpd, dir & "metax.txt"), TimeSpan.FromSeconds(1))}
            Assert.Equal({"1 Start", "2 End"}, t.Item1.Select(Function(c) c.number & " " & c.title))
            Assert.Equal({TimeSpan.FromSeconds(0.4), t.Item2 - TimeSpan.FromSeconds(0.4)}, t.Item1.Select(Function(c) c.duration))
        Next
    End Sub
End Class
