''' <summary>The trial rule, and the rules the program's helpers rest on.</summary>
Public Class RuleTests
    ' A trial ("Try Again") has ten writes: the tenth is written and counted, then writes stop
    ' and leave the file as it is.
    <Fact>
    Public Sub TrialWriteCountsAndStopsAtTheLimit()
        Dim f = MainWindow()
        Dim file = MakeMedia("mp4")
        Dim canceled As Boolean
        Dim lvi = OpenInQueue(file)
        Dim mpd = DirectCast(lvi.Tag, MP4Data)
        Assert.Equal("Try Again", userName)
        useCount = maxUseCount - 1 ' nine of the ten writes used
        mpd.Title = "Tenth of ten" : mpd.TitleToggle = True
        ' With useCount one below the limit the write must still succeed, and it raises both
        ' useCount and what GetCount returns from 9 to 10.
        Assert.True(OnUI(Function() f.WriteSelectedEntry(lvi)))
        Assert.Equal(maxUseCount, useCount)
        Assert.Equal(maxUseCount, GetCount())
        ' The file is read back under the name the entry holds after the write, not the name it
        ' was opened with.
        file = mpd.Filename
        Assert.Equal("Tenth of ten", ReadMP4(file, canceled).Title)

        ' A byte-for-byte copy taken before the refused write lets the check below prove the file
        ' was left untouched while the count stays at 10.
        Dim before = IO.File.ReadAllBytes(file)
        mpd.Title = "Past the limit"
        Assert.False(OnUI(Function() f.WriteSelectedEntry(lvi)))
        Assert.Equal(before, IO.File.ReadAllBytes(file))
        Assert.Equal(maxUseCount, useCount)
    End Sub

    ' What MP4Data.Write stores, FieldRead reads back: strings, numbers of each width, track and
    ' disk pairs, chapters, the cover and the toggles; a library record adds file name, length
    ' and offset.
    <Fact>
    Public Sub MP4DataReadsBackWhatWriteStored()
        MainWindow()
        Dim a As New MP4Data With {.Title = "Up", .Kind = "Movie", .Director = "Pete Docter", .Actors = "Ed Asner", .MovieDate = "2009-05-29",
            .Genre = "Animation", .TVShow = "Show", .TVSeason = 2, .TVEpisode = 7, .ShortDescription = "Balloons", .LongDescription = "Many balloons",
            .HD = 1, .CNID = 123456, .Advisory = 2, .Comment = "c", .SortName = "Up, The", .album = "Al", .CoverArtURL = "http://x/y.jpg",
            .Cover = {1, 2, 3, 250}, .TitleToggle = True, .GenreToggle = True, .HDToggle = True, .CommentToggle = True, .TVSeriesDescriptionToggle = True}
        a.Tracks.index = 3 : a.Tracks.total = 12
        a.Disks.index = 1 : a.Disks.total = 2
        a.Chapters = {New chapterData With {.number = 1, .title = "Start", .duration = New TimeSpan(1, 2, 3)}}
        ' The trailing space in the file name does not survive the round trip: the read-back is
        ' compared without it.
        Dim lib1 As New MP4Data With {.Title = "Lib", .Filename = "C:\Movies\Lib.m4v ", .duration = TimeSpan.FromSeconds(90.5)}
        ' 4000000000 is above Int32's maximum of 2147483647, so this checks the offset keeps its
        ' full unsigned width.
        lib1.offset = 4000000000UI
        Dim ms As New MemoryStream
        Dim bw As New BinaryWriter(ms)
        a.Write(bw, True)
        ' Both records share one stream, so each Read must consume exactly what its Write
        ' produced; the length check after reading shows no bytes are left over.
        lib1.Write(bw, True, True)
        ms.Position = 0
        Dim br As New BinaryReader(ms)
        Dim b As New MP4Data, lib2 As New MP4Data
        Assert.True(b.Read(br))
        Assert.True(lib2.Read(br))
        Assert.Equal(ms.Length, ms.Position)

        ' KindToggle is compared though never set, so its default value must also come back
        ' unchanged.
        For Each fld In {"Title", "Kind", "Director", "Actors", "MovieDate", "Genre", "TVShow", "TVSeason", "TVEpisode", "ShortDescription",
                         "LongDescription", "HD", "CNID", "Advisory", "Comment", "SortName", "album", "CoverArtURL",
                         "TitleToggle", "GenreToggle", "HDToggle", "CommentToggle", "TVSeriesDescriptionToggle", "KindToggle"}
            ' The flags find each name whether the field is public or not.
            Dim fi = GetType(MP4Data).GetField(fld, Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Assert.Equal(fi.GetValue(a), fi.GetValue(b))
        Next
        Assert.Equal(a.Cover, b.Cover)
        Assert.Equal({3, 12, 1, 2}, {b.Tracks.index, b.Tracks.total, b.Disks.index, b.Disks.total})
        Assert.Equal("Start", b.Chapters(0).title)
        Assert.Equal(New TimeSpan(1, 2, 3), b.Chapters(0).duration)
        Assert.Equal({"Lib", "C:\Movies\Lib.m4v"}, {lib2.Title, lib2.Filename})
        Assert.Equal(90.5, lib2.duration.TotalSeconds)
        Assert.Equal(4000000000UI, CUInt(lib2.offset))
    End Sub

    ' A description keeps a "<" that starts no known tag, beside a decoded entity and tag.
    <Fact>
    Public Sub DescriptionKeepsALessThanSignThatStartsNoTag()
        MainWindow()
        Dim text = OnUI(Function()
                            ' Expected: "&amp;" becomes "&", "<b>" and "</b>" are removed, and "<
                            ' 2" stays as plain text.
                            Using rtb As New RichTextBox With {.Text = "1 < 2 &amp; <b>3</b>"}
                                DecodeTags(rtb)
                                Return rtb.Text
                            End Using
                        End Function)
        Assert.Equal("1 < 2 & 3", text)
    End Sub

    ''' <summary>
    ''' Without layout kept, "e" plus the combining accent becomes "é", character 7 is dropped, runs
    ''' of spaces and tabs become one space, each LF or CR becomes CRLF with the spaces around it
    ''' removed, and both ends are trimmed; with layout kept only composition applies; Nothing gives
    ''' "".
    ''' </summary>
    <Fact>
    Public Sub NormalizeStringComposesAndTidiesUnlessLayoutIsKept()
        Dim s = "  e" & ChrW(&H301) & "te" & ChrW(7) & " a  " & vbTab & " b " & vbLf & " c" & vbCr & "d  "
        Assert.Equal(ChrW(&HE9) & "te a b" & vbCrLf & "c" & vbCrLf & "d", NormalizeString(s, False))
        Assert.Equal(s.Normalize(), NormalizeString(s, True))
        Assert.Equal("", NormalizeString(Nothing, False))
    End Sub

    ''' <summary>
    ''' MyDateTryParse accepts padded ISO dates, ISO date-times keeping the clock time 07:00, and
    ''' culture text; DecodeDate also accepts a year alone or a year and month, with 0 for the
    ''' missing parts, and rejects 30 February and month 13.
    ''' </summary>
    <Fact>
    Public Sub DatesParseFromIsoAndCultureTextOnly()
        Dim d As New Date(2000, 1, 1)
        Assert.True(MyDateTryParse(" 2010-03-07 ", d))
        Assert.Equal(New Date(2010, 3, 7), d)
        Assert.True(MyDateTryParse("2016-05-18T07:00:00Z", d))
        Assert.Equal(New Date(2016, 5, 18, 7, 0, 0), d)
        Assert.True(MyDateTryParse("March 7, 2011", d))
        Assert.Equal(New Date(2011, 3, 7), d)
        ' A lone year is refused here, although DecodeDate accepts it below.
        Assert.False(MyDateTryParse("1995", d))
        Assert.False(MyDateTryParse("soon", d))
        ' The failed parses leave d at the last date that parsed.
        Assert.Equal(New Date(2011, 3, 7), d)

        Dim y, m, dd As Integer
        Assert.True(DecodeDate("2010", y, m, dd))
        Assert.Equal({2010, 0, 0}, {y, m, dd})
        Assert.True(DecodeDate("2010-3", y, m, dd))
        Assert.Equal({2010, 3, 0}, {y, m, dd})
        Assert.True(DecodeDate("2010-03-07T10:00:00Z", y, m, dd))
        Assert.Equal({2010, 3, 7}, {y, m, dd})
        Assert.True(DecodeDate("7 March 2012", y, m, dd))
        Assert.Equal({2012, 3, 7}, {y, m, dd})
        Assert.False(DecodeDate("2010-02-30", y, m, dd))
        Assert.False(DecodeDate("2010-13", y, m, dd))
        Assert.False(DecodeDate("later", y, m, dd))
    End Sub

    ''' <summary>
    ''' GetPathname returns the part before the last "\" or "/", keeping a "\\" share prefix; a bare
    ''' name gives "" as its path and itself as its base name.
    ''' </summary>
    <Fact>
    Public Sub PathsSplitAtWindowsSeparators()
        Assert.Equal("Show.S01E02.mkv", GetBaseName("C:\TV\Show\Show.S01E02.mkv"))
        Assert.Equal("C:\TV\Show", GetPathname("C:\TV\Show\Show.S01E02.mkv"))
        Assert.Equal("\\nas\video", GetPathname("\\nas\video/Up.m4v"))
        Assert.Equal("Up.m4v", GetBaseName("Up.m4v"))
        Assert.Equal("", GetPathname("Up.m4v"))
    End Sub
End Class
