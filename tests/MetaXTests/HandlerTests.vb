Imports System.Linq
Imports System.Reflection

''' <summary>The main window's events that the designer's controls raise.</summary>
Public Class HandlerTests
    Implements IClassFixture(Of ServicesFixture)

    ' Raises a control's event as Windows Forms does, through its protected On... method.
    Private Shared Sub Raise(c As Control, name As String, e As EventArgs)
        c.GetType().GetMethod("On" & name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {e})
    End Sub

    ' Files dragged over the queue are accepted as a copy, other data not; dropped files join it.
    <Fact>
    Public Sub DroppedFilesJoinTheQueue()
        Dim f = MainWindow()
        Dim files = {MakeMedia("mp4", "dropped one"), MakeMedia("m4v", "dropped two")}
        Dim saved = defaultFileType
        Try
            defaultFileType = "Movie"
            OnUI(Sub()
                     Dim text As New DragEventArgs(New DataObject(DataFormats.Text, "x"), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
                     Raise(f.lvQueue, "DragEnter", text)
                     Assert.Equal(DragDropEffects.None, text.Effect)
                     Dim drop As New DragEventArgs(New DataObject(DataFormats.FileDrop, files), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
                     Raise(f.lvQueue, "DragEnter", drop)
                     Assert.Equal(DragDropEffects.Copy, drop.Effect)
                     Raise(f.lvQueue, "DragDrop", drop)
                 End Sub)
        Finally
            defaultFileType = saved
        End Try
        Dim queued = OnUI(Function() f.lvQueue.Items.Cast(Of ListViewItem).Select(Function(i) CType(i.Tag, MP4Data).Filename).ToList())
        Assert.Equal(2, queued.Intersect(files).Count)
    End Sub

    ' A box unticked keeps its field out of the written file; a box ticked again has it written.
    <Fact>
    Public Sub FieldBoxDecidesWhetherTheFieldIsWritten()
        Dim f = MainWindow()
        OnUI(Sub() f.lvQueue.Items.Clear())
        Dim lvi = OpenInQueue(MakeMedia("mp4", "boxes"))
        Dim count = useCount
        Try
            useCount = 0
            OnUI(Sub()
                     f.tbTitle.Text = "Kept Title"
                     Raise(f.cbTitle, "Click", EventArgs.Empty)
                     Raise(f.cbTitle, "Click", EventArgs.Empty)
                     f.tbComment.Text = "Left Out"
                     Raise(f.cbComment, "Click", EventArgs.Empty)
                     f.tsbWrite.PerformClick()
                 End Sub)
        Finally
            useCount = count
        End Try
        Dim ok As Boolean
        Dim written = ReadMP4(CType(lvi.Tag, MP4Data).Filename, ok)
        Assert.Equal("Kept Title", written.Title)
        Assert.NotEqual("Left Out", written.Comment)
    End Sub

    ' Double-clicking a search result fills the selected entry and the fields from that result and
    ' the details its source gives for it (TMDB's rating); the result's cover replaces the file's.
    <Fact>
    Public Sub ChosenResultFillsTheEntryAndFields()
        Dim f = MainWindow()
        Dim lvi = OpenInQueue(MakeMedia("mp4", "Harbor Lights"))
        Dim mpd = CType(lvi.Tag, MP4Data)
        mpd.Cover = BitmapToByteArray(New Drawing.Bitmap(8, 8))
        Search(SearchTypes.TMDB, 0, "Harbor Lights")
        Dim result = OnUI(Function()
                              Dim r = f.lvResults.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "Harbor Lights (2015)")
                              r.Selected = True
                              Raise(f.lvResults, "MouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0))
                              Return CType(r.Tag, MP4Data)
                          End Function)
        Assert.NotNull(result.Cover)
        Assert.Equal(result.Cover, mpd.Cover)
        Assert.Equal("2015-06-12", mpd.MovieDate)
        Assert.Equal("PG-13", mpd.Rating)
        Assert.Equal(0, lvi.ImageIndex)
        Assert.Equal("2015-06-12", OnUI(Function() f.tbDate.Text))
        Assert.True(OnUI(Function() f.cbDate.Checked))
    End Sub

    ' A name typed over the entry is the name the write gives the file, in its folder; the written
    ' entry goes to the archive unless the preference keeps it out.
    <Fact>
    Public Sub TypedNameIsWrittenAndTheEntryArchived()
        Dim f = MainWindow()
        Dim lvi = OpenInQueue(MakeMedia("mp4", "before"))
        Dim mpd = CType(lvi.Tag, MP4Data)
        mpd.Title = "Typed Over" : mpd.TitleToggle = True : mpd.Kind = "Movie"
        Dim dir = Path.GetDirectoryName(mpd.Filename)
        Dim saved = disableArchive
        Try
            disableArchive = False
            useCount = 0
            OnUI(Sub() Raise(f.lvQueue, "AfterLabelEdit", New LabelEditEventArgs(lvi.Index, "after.mp4")))
            Assert.True(OnUI(Function() f.WriteSelectedEntry(lvi)))
        Finally
            disableArchive = saved
        End Try
        Assert.Equal(Path.Combine(dir, "after.mp4"), mpd.Filename)
        Assert.True(File.Exists(mpd.Filename))
        Assert.Contains(archive.Cast(Of MP4Data)(), Function(a) a.Title = "Typed Over")
    End Sub

    ' A start typed in the chapter grid gives the chapter before it its new length.
    <Fact>
    Public Sub StartTypedInTheChapterGridSetsThePreviousLength()
        Dim f = MainWindow()
        Dim lvi = OpenInQueue(MakeMedia("mkv", "chapters"))
        Dim mpd = CType(lvi.Tag, MP4Data)
        mpd.Chapters = {New chapterData With {.number = 1, .title = "Start", .duration = TimeSpan.FromMilliseconds(400)},
                        New chapterData With {.number = 2, .title = "End", .duration = TimeSpan.FromMilliseconds(600)}}
        OnUI(Sub()
                 f.cbChapters.Checked = False
                 DecodeMPD(mpd, True)
                 f.dgvChapters.Rows(1).Selected = True
                 f.dgvChapters.Rows(1).Cells(3).Value = "00:00:00.7"
             End Sub)
        Assert.Equal(TimeSpan.FromMilliseconds(700), CType(lvi.Tag, MP4Data).Chapters(0).duration)
        Assert.Equal(TimeSpan.FromMilliseconds(700), OnUI(Function() f.dgvChapters.Rows(0).Cells(2).Value))
    End Sub

    ' With Shift held, the chapters of the OGG file beside the video are appended, also to an entry
    ' that has none yet. Mono's X11 driver answers Control.ModifierKeys from its key state table,
    ' where Shift is set as held.
    <Fact>
    Public Sub OggChaptersAreAppendedWithShift()
        Dim f = MainWindow()
        Dim lvi = OpenInQueue(MakeMedia("mp4", "ogg"))
        Dim mpd = CType(lvi.Tag, MP4Data)
        Assert.Null(mpd.Chapters)
        File.WriteAllLines(Path.ChangeExtension(mpd.Filename, ".ogg.txt"), {"CHAPTER01=00:00:00.000", "CHAPTER01NAME=Opening", "CHAPTER02=00:00:00.500", "CHAPTER02NAME=Middle"})
        Dim kb = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUIX11").GetField("Keyboard", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim keyState = CType(kb.GetType().GetField("key_state_table", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(kb), Byte())
        OnUI(Sub()
                 keyState(&H10) = &H80
                 Try
                     Raise(f.btnOGG, "Click", EventArgs.Empty)
                 Finally
                     keyState(&H10) = 0
                 End Try
             End Sub)
        Assert.Equal({"1 Opening", "2 Middle"}, mpd.Chapters.Select(Function(c) c.number & " " & c.title))
    End Sub

    ' Save as File puts the entry's cover beside the video, under the video's name.
    <Fact>
    Public Sub CoverIsSavedBesideTheVideo()
        Dim f = MainWindow()
        Dim lvi = OpenInQueue(MakeMedia("mp4", "covered"))
        Dim mpd = CType(lvi.Tag, MP4Data)
        mpd.Cover = BitmapToByteArray(New Drawing.Bitmap(8, 8))
        OnUI(Sub()
                 f.pbCover.Image = New Drawing.Bitmap(8, 8)
                 f.btnSaveCoverAsFile.PerformClick()
             End Sub)
        Assert.True(File.Exists(Path.ChangeExtension(mpd.Filename, ".jpg")))
    End Sub

    ' A TMDB series chosen for an episode gives all its genres and its network.
    <Fact>
    Public Sub ChosenSeriesGivesAllGenresAndTheNetwork()
        Dim f = MainWindow()
        Dim lvi = OpenInQueue(MakeMedia("mp4", "Copper Street"))
        With CType(lvi.Tag, MP4Data)
            .Kind = "TV Show" : .TVSeason = 1 : .TVEpisode = 2
        End With
        Search(SearchTypes.TMDB, 3, "Copper Street")
        OnUI(Sub()
                 f.lvResults.Items.Cast(Of ListViewItem).First(Function(i) i.ImageIndex = SearchTypes.TMDB).Selected = True
                 Raise(f.lvResults, "MouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0))
             End Sub)
        Dim mpd = CType(lvi.Tag, MP4Data)
        Assert.Equal({"Cold Trail", "Crime, Drama", "North Channel", "North Channel"}, {mpd.TVEpisodeID, mpd.Genre, mpd.Studio, mpd.TVNetwork})
    End Sub

    ' A selection dragged up and to the left crops the dragged area.
    <Fact>
    Public Sub CoverSelectionDraggedUpAndLeftIsCropped()
        MainWindow()
        Dim size = OnUI(Function()
                            Using d As New EditCover(True)
                                d.SetImage(New Drawing.Bitmap(100, 100))
                                d.Show()
                                Raise(d.pbCover, "MouseDown", New MouseEventArgs(MouseButtons.Left, 1, 80, 80, 0))
                                For Each p In {70, 60, 50, 40}
                                    Raise(d.pbCover, "MouseMove", New MouseEventArgs(MouseButtons.Left, 0, p, p, 0))
                                Next
                                Raise(d.pbCover, "MouseUp", New MouseEventArgs(MouseButtons.Left, 1, 40, 40, 0))
                                d.btnOK.PerformClick()
                                Return d.origCover.Size
                            End Using
                        End Function)
        Assert.Equal(New Drawing.Size(40, 40), size)
    End Sub

    ' When no configured rating names a country, the first country is shown, and its edited grid is
    ' saved under it.
    <Fact>
    Public Sub EditOfTheFirstShownCountryIsSavedUnderIt()
        MainWindow()
        Dim file = DBPath & "CountryRatings.dat"
        Dim kept = If(IO.File.Exists(file), IO.File.ReadAllBytes(file), Nothing)
        Dim savedCountries = countryRatings.ToList(), savedRatings = ratings
        Try
            countryRatings.Clear()
            countryRatings.Add(New CountryRating("Testland", "tl", {New knownRatingsData("tl|A|100|", "A")}))
            ratings = "zz"
            OnUI(Sub()
                     Using d As New EditCustomRatings
                         d.Show()
                         d.dgvRatings.Rows(0).Cells(1).Value = "B"
                         Raise(d.dgvRatings, "CellEndEdit", New DataGridViewCellEventArgs(1, 0))
                         d.btnOK.PerformClick()
                     End Using
                 End Sub)
            Assert.Equal({"Testland tl|B|100|"}, countryRatings.Select(Function(c) c.name & " " & String.Join(",", c.ratings.Select(Function(r) r.atomString))))
        Finally
            countryRatings.Clear() : countryRatings.AddRange(savedCountries)
            ratings = savedRatings
            If kept IsNot Nothing Then IO.File.WriteAllBytes(file, kept) Else IO.File.Delete(file)
        End Try
    End Sub

    ' A chapter length of zero is refused; the entry's chapters stay as they were.
    <Fact>
    Public Sub ZeroChapterLengthIsRefused()
        Dim f = MainWindow()
        Dim mpd = CType(OpenInQueue(MakeMedia("mp4", "zero length")).Tag, MP4Data)
        Dim before = mpd.Chapters
        OnUI(Sub()
                 f.tbChapFixedLen.Text = "0:00"
                 Raise(f.btnChapFixedLen, "Click", EventArgs.Empty)
             End Sub)
        Assert.Same(before, mpd.Chapters)
    End Sub

    ' Fixed-length chapters keep the titles the entry's chapters have, the last one's too.
    <Fact>
    Public Sub FixedLengthChaptersKeepTheirTitles()
        Dim f = MainWindow()
        Dim mpd = CType(OpenInQueue(MakeMedia("mp4", "titled")).Tag, MP4Data)
        mpd.duration = TimeSpan.FromSeconds(1)
        mpd.Chapters = {New chapterData With {.title = "Opening"}, New chapterData With {.title = "Middle"}, New chapterData With {.title = "Finale"}}
        OnUI(Sub()
                 f.tbChapFixedLen.Text = "0:00.5"
                 Raise(f.btnChapFixedLen, "Click", EventArgs.Empty)
             End Sub)
        Assert.Equal({"Opening", "Middle", "Finale"}, mpd.Chapters.Select(Function(c) c.title))
    End Sub

    ' The player opened with no entry selected has no movie; Play then does nothing.
    <Fact>
    Public Sub PlayWithoutAMovieDoesNothing()
        Dim f = MainWindow()
        OnUI(Sub()
                 f.lvQueue.SelectedItems.Clear()
                 Using mp As New MoviePlayer
                     mp.Show()
                     mp.tsbPlay.PerformClick()
                 End Using
             End Sub)
    End Sub

    ' Auto Tag passes over an entry its search finds nothing for (untitled, so not even its own
    ' tags are listed), and the run ends.
    <Fact>
    Public Sub AutoTagEndsWhenTheSearchFindsNothing()
        Dim f = MainWindow()
        OnUI(Sub() f.lvQueue.Items.Clear())
        CType(OpenInQueue(MakeMedia("mp4")).Tag, MP4Data).Title = ""
        Dim saved = writeAfterAutoTag
        Try
            writeAfterAutoTag = False
            OnUI(Sub() f.tsbAutoTag.PerformClick())
            For i = 1 To 100
                If Not OnUI(Function() inAutoTag) Then Exit For
                Threading.Thread.Sleep(100)
            Next
        Finally
            writeAfterAutoTag = saved
        End Try
        Assert.False(inAutoTag)
        Assert.Empty(UIErrors)
    End Sub

    ' Opening Preferences takes each link from its own setting: the episode-to-track setting
    ' leaves the artists/actors link alone.
    <Fact>
    Public Sub PreferencesTakeEachLinkFromItsOwnSetting()
        MainWindow()
        Dim saved = {[Global].GetSetting(sectionName, "linkArtistsActors"), [Global].GetSetting(sectionName, "linkEpisodeTrack"), logFileDirectory}
        Try
            [Global].SaveSetting(sectionName, "linkArtistsActors", "True")
            [Global].SaveSetting(sectionName, "linkEpisodeTrack", "False")
            forceEpisodeTrack = True
            OnUI(Sub()
                     Using p As New Preferences
                         p.Show()
                     End Using
                 End Sub)
            Assert.True(forceArtistsActors)
            Assert.False(forceEpisodeTrack)
        Finally
            [Global].SaveSetting(sectionName, "linkArtistsActors", saved(0))
            [Global].SaveSetting(sectionName, "linkEpisodeTrack", saved(1))
            forceArtistsActors = saved(0) = "True" : forceEpisodeTrack = saved(1) = "True" : logFileDirectory = saved(2)
        End Try
    End Sub
End Class
