Option Compare Text

Imports System.Linq

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Field boxes"

    ''' <summary>
    ''' The box beside a field says whether that field is written: its state becomes the field's
    ''' toggle on every selected queue entry. Filling the display (decoding) changes no toggle.
    ''' </summary>
    Private Sub cbField_CheckStateChanged(sender As Object, e As EventArgs) Handles cbActors.CheckStateChanged, cbAdvisory.CheckStateChanged,
            cbAlbum.CheckStateChanged, cbAlbumArtist.CheckStateChanged, cbCNID.CheckStateChanged, cbCast.CheckStateChanged, cbCategory.CheckStateChanged,
            cbChapters.CheckStateChanged, cbComment.CheckStateChanged, cbCompilation.CheckStateChanged, cbCopyright.CheckedChanged, cbCover.CheckStateChanged,
            cbDate.CheckStateChanged, cbDirector.CheckStateChanged, cbDisk.CheckStateChanged, cbEncodedBy.CheckStateChanged, cbEncoding.CheckStateChanged,
            cbEpisode.CheckStateChanged, cbEpisodeID.CheckStateChanged, cbGapless.CheckStateChanged, cbGrouping.CheckStateChanged, cbHD.CheckedChanged,
            cbIMDBID.CheckStateChanged, cbKeyword.CheckStateChanged, cbKind.CheckStateChanged, cbLongDescription.CheckStateChanged, cbPodcast.CheckStateChanged,
            cbProducer.CheckStateChanged, cbRating.CheckStateChanged, cbScreenWriter.CheckStateChanged, cbSeason.CheckStateChanged,
            cbSeriesDescription.CheckStateChanged, cbShortDescription.CheckStateChanged, cbShow.CheckStateChanged, cbStars.CheckedChanged,
            cbStudio.CheckedChanged, cbTVNetwork.CheckStateChanged, cbTagSortAlbum.CheckStateChanged, cbTagSortAlbumArtist.CheckStateChanged,
            cbTagSortArtist.CheckStateChanged, cbTagSortName.CheckStateChanged, cbTagSortShow.CheckStateChanged, cbTitle.CheckStateChanged, cbTrack.CheckStateChanged
        Static fields As New Dictionary(Of Object, FieldNumber) From {
            {cbActors, FieldNumber.Actors}, {cbAdvisory, FieldNumber.Advisory}, {cbAlbum, FieldNumber.Album}, {cbAlbumArtist, FieldNumber.AlbumArtist},
            {cbCNID, FieldNumber.CNID}, {cbCast, FieldNumber.Cast}, {cbCategory, FieldNumber.Category}, {cbChapters, FieldNumber.Chapters},
            {cbComment, FieldNumber.Comment}, {cbCompilation, FieldNumber.Compilation}, {cbCopyright, FieldNumber.Copyright}, {cbCover, FieldNumber.Cover},
            {cbDate, FieldNumber.MovieDate}, {cbDirector, FieldNumber.Director}, {cbDisk, FieldNumber.Disks}, {cbEncodedBy, FieldNumber.EncodedBy},
            {cbEncoding, FieldNumber.EncodingTool}, {cbEpisode, FieldNumber.TVEpisode}, {cbEpisodeID, FieldNumber.TVEpisodeID}, {cbGapless, FieldNumber.Gapless},
            {cbGrouping, FieldNumber.Grouping}, {cbHD, FieldNumber.HD}, {cbIMDBID, FieldNumber.IMDB}, {cbKeyword, FieldNumber.Keyword}, {cbKind, FieldNumber.Kind},
            {cbLongDescription, FieldNumber.LongDescription}, {cbPodcast, FieldNumber.Podcast}, {cbProducer, FieldNumber.Producer}, {cbRating, FieldNumber.Rating},
            {cbScreenWriter, FieldNumber.Screenwriter}, {cbSeason, FieldNumber.TVSeason}, {cbSeriesDescription, FieldNumber.TVSeriesDescription},
            {cbShortDescription, FieldNumber.ShortDescription}, {cbShow, FieldNumber.TVShow}, {cbStars, FieldNumber.StarRating}, {cbStudio, FieldNumber.Studio},
            {cbTVNetwork, FieldNumber.TVNetwork}, {cbTagSortAlbum, FieldNumber.SortAlbum}, {cbTagSortAlbumArtist, FieldNumber.SortAlbumArtist},
            {cbTagSortArtist, FieldNumber.SortArtist}, {cbTagSortName, FieldNumber.SortName}, {cbTagSortShow, FieldNumber.SortShow}, {cbTitle, FieldNumber.Title},
            {cbTrack, FieldNumber.Tracks}}
        If decoding Then Return
        SaveToggleToTags(fields(sender), CType(sender, CheckBox).Checked)
    End Sub

    ''' <summary>
    ''' The genre list saves no value itself, so a ticked genre box also saves the selected genres,
    ''' joined with the genre separator that DecodeMPD splits them by. Mono raises only
    ''' CheckedChanged when lbGenre sets Checked, hence both events.
    ''' </summary>
    Private Sub cbGenre_CheckStateChanged(sender As Object, e As EventArgs) Handles cbGenre.CheckStateChanged, cbGenre.CheckedChanged
        If decoding Then Return
        If cbGenre.Checked Then SaveMpdFieldToTags(FieldNumber.Genre, String.Join(peopleSepChar & " ", lbGenre.SelectedItems.Cast(Of Object)), True)
        SaveToggleToTags(FieldNumber.Genre, cbGenre.Checked)
    End Sub

    ''' <summary>
    ''' Asks for a genre: a name not in the list is added to it and to the user's genres, a listed
    ''' one is removed; a removed standard genre is kept as deleted. SaveGenres stores both at exit.
    ''' </summary>
    Private Sub btnEditGenres_Click(sender As Object, e As EventArgs) Handles btnEditGenres.Click
        Dim ap As New AddPreset
        ap.Text = "Edit Genres"
        ap.Label1.Text = "Genre to add, or a listed genre to remove:"
        If lbGenre.SelectedItems.Count = 1 Then ap.tbPresetName.Text = lbGenre.SelectedItem.ToString
        If ap.ShowDialog() <> DialogResult.OK OrElse ap.tbPresetName.Text.Trim = "" Then Return
        Dim g As String = ap.tbPresetName.Text.Trim
        decoding = True
        If lbGenre.Items.Contains(g) Then
            lbGenre.Items.Remove(g)
            If userGenres.Contains(g) Then userGenres.Remove(g) Else deletedGenres.Add(g, g)
        Else
            lbGenre.Items.Add(g)
            If deletedGenres.Contains(g) Then deletedGenres.Remove(g) Else userGenres.Add(g, g)
        End If
        decoding = False
    End Sub

    ''' <summary>
    ''' Picks the language the searches ask for, and keeps it as the preference does.
    ''' </summary>
    Private Sub btnLanguage_Click(sender As Object, e As EventArgs) Handles btnLanguage.Click
        Dim l As ISOCode = GetLanguage(TVDBDefaultLanguage.code)
        If l.code = "" Then Return
        TVDBDefaultLanguage = l
        TVDBDefaultLanguage.Code6292 = NameTo6292Code(l.name)
        SaveSetting(sectionName, "defaultLanguage", l.code)
        btnLanguage.Text = l.name
    End Sub

#End Region

#Region "Queue"

    ''' <summary>
    ''' Shows the selected entries: one entry as it is, several merged by GetMpdFromTags. The search
    ''' box gets the show or title as when the files were opened.
    ''' </summary>
    Private Sub lvQueue_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvQueue.SelectedIndexChanged
        If deleting Then Return
        Dim mpd As MP4Data = GetMpdFromTags()
        ClearDisplay(False)
        If mpd Is Nothing Then Return
        DecodeMPD(mpd, True)
        If lvQueue.SelectedItems.Count > 1 Then MultiSelectionMenus(False)
        If mpd.Kind = "TV Show" AndAlso mpd.TVShow <> "" Then
            tbMovieName.Text = mpd.TVShow
        ElseIf mpd.Kind = "TV Show" AndAlso mpd.searchTerm <> "" Then
            tbMovieName.Text = mpd.searchTerm
        ElseIf mpd.Title IsNot Nothing Then
            tbMovieName.Text = If(dontReplaceSearch, mpd.Title, mpd.Title.Replace(".", " ").Replace("_", " "))
        End If
    End Sub

    Private Sub lvQueue_DragEnter(sender As Object, e As DragEventArgs) Handles lvQueue.DragEnter
        e.Effect = If(e.Data.GetDataPresent(DataFormats.FileDrop), DragDropEffects.Copy, DragDropEffects.None)
    End Sub

    ''' <summary>
    ''' Dropped files and folders are opened as the Open command opens them.
    ''' </summary>
    Private Sub lvQueue_DragDrop(sender As Object, e As DragEventArgs) Handles lvQueue.DragDrop
        If Not e.Data.GetDataPresent(DataFormats.FileDrop) Then Return
        killSwitch = False
        OpenMovieFiles(CType(e.Data.GetData(DataFormats.FileDrop), String()), "")
    End Sub

    Private Sub lvQueue_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles lvQueue.MouseDoubleClick
        cmnuRename_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' A name typed over an entry is where the next Write puts the file, in the same folder. An
    ''' edit that leaves the name as it was changes nothing.
    ''' </summary>
    Private Sub lvQueue_AfterLabelEdit(sender As Object, e As LabelEditEventArgs) Handles lvQueue.AfterLabelEdit
        If e.Label Is Nothing OrElse String.Equals(e.Label, lvQueue.Items(e.Item).Text) Then Return
        Dim q As MP4Data = CType(lvQueue.Items(e.Item).Tag, MP4Data)
        q.NewFilename = IO.Path.Combine(IO.Path.GetDirectoryName(q.Filename), e.Label)
    End Sub

    ''' <summary>
    ''' The queue's menu hangs on its group box, so a right-click on the list opens it here.
    ''' </summary>
    Private Sub lvQueue_MouseDown(sender As Object, e As MouseEventArgs) Handles lvQueue.MouseDown
        If e.Button = MouseButtons.Right Then cmnuWriteQ.Show(lvQueue, e.Location)
    End Sub

#End Region

#Region "Search results"

    ''' <summary>
    ''' Applies the chosen result to every selected entry: a movie's details are fetched once, a
    ''' series' episode for each entry's season and episode. Fields whose box is ticked keep their
    ''' values; the others take the result's, and those filled get ticked. The entries are marked
    ''' for writing.
    ''' </summary>
    Private Sub lvResults_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles lvResults.MouseDoubleClick
        If lvResults.SelectedItems.Count = 0 OrElse lvQueue.SelectedItems.Count = 0 Then Return
        Dim src As Integer = lvResults.SelectedItems(0).ImageIndex
        Dim r As Object = lvResults.SelectedItems(0).Tag
        If r Is Nothing Then Return
        Dim movie As MP4Data = TryCast(r, MP4Data)
        If movie IsNot Nothing AndAlso (src <> SearchTypes.TMDB OrElse movie.Kind = "Movie") Then
            movie = movie.Clone(True)
            If src = SearchTypes.TVDB Then TVDBGetMovieDetail(movie, movie.CNID)
            If src = SearchTypes.TMDB Then
                Dim rating As String = TMDBGetMovieRating(CStr(movie.CNID))
                If rating <> "" Then movie.Rating = rating
                TMDBGetCovers(movie.CNID, "movie")
            End If
            If src <> SearchTypes.Local Then HandleForcesAndLinks(movie)
        Else
            movie = Nothing
        End If
        For Each q As ListViewItem In lvQueue.SelectedItems
            Dim d As MP4Data = If(movie, ResultEpisode(src, r, CType(q.Tag, MP4Data)))
            If d Is Nothing Then Continue For
            If movie Is Nothing Then HandleForcesAndLinks(d)
            CType(q.Tag, MP4Data).MergeByToggle(d, True)
            q.ImageIndex = 0
        Next
        lvQueue_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The episode of series result r (a TVDBSeries, or TMDB's series MP4Data) for queue entry q's
    ''' season and episode, from source src; Nothing when the source has none.
    ''' </summary>
    Private Function ResultEpisode(src As Integer, r As Object, q As MP4Data) As MP4Data
        Dim ser As TVDBSeries = If(TypeOf r Is MP4Data, Nothing, CType(r, TVDBSeries))
        Dim d As MP4Data = If(TypeOf r Is MP4Data, CType(r, MP4Data).Clone(True), New MP4Data With {.TVShow = ser.name, .TVSeriesDescription = ser.seriesDescription, .TVSeriesDebut = ser.debutDate})
        d.Kind = "TV Show"
        Select Case src
            Case SearchTypes.TVDB
                Return TVDBGetEpisodeDetail(ser.name, ser.ID, q.TVSeason, q.TVEpisode, q.TVEpisodeID)
            Case SearchTypes.TMDB
                Dim id As String = CStr(d.CNID)
                If Not TMDBGetTVSeriesDetails(id, q.TVSeason, q.TVEpisode, q.TVEpisodeID, d) Then Return Nothing
                TMDBGetTVSeriesCrew(id, d.TVSeason, d.TVEpisode, d)
            Case SearchTypes.iTunes
                ' The language and store country as the iTunes search sends them.
                Dim us As Boolean = searchCountry.Matches("US") AndAlso TVDBDefaultLanguage.code <> "en"
                Dim country As String = If(us, TVDBDefaultLanguage.code, If(searchCountry.Matches("UK"), "gb", searchCountry.countryAbbr))
                Dim lang As String = If(searchCountry.Matches("UK"), "en_GB", TVDBDefaultLanguage.code & "_" & If(us, TVDBDefaultLanguage.code.ToUpper, searchCountry.countryAbbr))
                Dim key As String = ser.name.ToLower & "-" & q.TVSeason
                If Not iTunesSeriesCache.ContainsKey(key) Then iTunesGetTVShowDetails(ser.name, q.TVSeason, d, lang, country)
                If Not iTunesSeriesCache.ContainsKey(key) Then Return Nothing
                Dim show As TVDBCachedSeriesData = iTunesSeriesCache(key)
                Dim i As Integer = show.episodes.FindIndex(Function(x) x.season = q.TVSeason AndAlso x.epNum = q.TVEpisode)
                If i = -1 Then Return Nothing
                FillMPDFromTMDBTV(d, show, show.episodes(i))
            Case SearchTypes.TVMaze
                If Not TVMazeGetSeriesDetails(ser.ID, q.TVSeason, q.TVEpisode, q.TVEpisodeID, d) Then Return Nothing
        End Select
        Return d
    End Function

    Private Sub lvResults_KeyUp(sender As Object, e As KeyEventArgs) Handles lvResults.KeyUp
        If e.KeyCode = Keys.Enter Then lvResults_MouseDoubleClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Shows the selected result's description and cover where their boxes are not ticked; the
    ''' queue entries stay as they are until the result is applied.
    ''' </summary>
    Private Sub lvResults_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvResults.SelectedIndexChanged
        If decoding OrElse inAutoTag OrElse lvResults.SelectedItems.Count = 0 OrElse lvResults.SelectedItems(0).Tag Is Nothing Then Return
        Dim m As MP4Data = TryCast(lvResults.SelectedItems(0).Tag, MP4Data)
        decoding = True
        If m Is Nothing Then
            If Not cbSeriesDescription.Checked Then tbSeriesDescription.Text = NormalizeString(CType(lvResults.SelectedItems(0).Tag, TVDBSeries).seriesDescription, False)
        Else
            If Not cbLongDescription.Checked Then tbLongDescription.Text = NormalizeString(If(m.LongDescription, m.TVSeriesDescription), False)
            If m.Cover Is Nothing AndAlso m.CoverArtURL <> "" Then m.Cover = GetCoverArt(m.CoverArtURL)
            If Not cbCover.Checked AndAlso m.Cover IsNot Nothing Then
                pbCover.Image = ByteArrayToBitmap(m.Cover)
                tbCoverSize.Text = pbCover.Image.Width & " x " & pbCover.Image.Height
            End If
        End If
        decoding = False
    End Sub

#End Region

#Region "Cover and chapters"

    Private Sub pbCover_DragEnter(sender As Object, e As DragEventArgs) Handles pbCover.DragEnter
        e.Effect = If(e.Data.GetDataPresent(DataFormats.FileDrop), DragDropEffects.Copy, DragDropEffects.None)
    End Sub

    ''' <summary>
    ''' A dropped picture file becomes the cover, as Open Art does.
    ''' </summary>
    Private Sub pbCover_DragDrop(sender As Object, e As DragEventArgs) Handles pbCover.DragDrop
        If Not e.Data.GetDataPresent(DataFormats.FileDrop) Then Return
        GetCoverFromFile(CType(e.Data.GetData(DataFormats.FileDrop), String())(0))
        If pbCover.Image IsNot Nothing Then tbCoverSize.Text = pbCover.Image.Width & " x " & pbCover.Image.Height
    End Sub

    Private Sub mnuCopyCover_Click(sender As Object, e As EventArgs) Handles mnuCopyCover.Click
        If pbCover.Image IsNot Nothing Then Clipboard.SetImage(pbCover.Image)
    End Sub

    ''' <summary>
    ''' Split and Delete need a current row of the one selected entry; Merge also a row after it.
    ''' The chapter commands call this with Nothing after changing the rows.
    ''' </summary>
    Private Sub dgvChapters_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgvChapters.RowEnter
        Dim row As Integer = If(e IsNot Nothing, e.RowIndex, If(dgvChapters.CurrentRow Is Nothing, -1, dgvChapters.CurrentRow.Index))
        Dim ok As Boolean = dgvChapters.Enabled AndAlso lvQueue.SelectedItems.Count = 1 AndAlso row >= 0
        btnChapSplit.Enabled = ok
        btnChapDelete.Enabled = ok
        btnChapMerge.Enabled = ok AndAlso row < dgvChapters.Rows.Count - 1
    End Sub

    Private Sub dgvChapters_KeyUp(sender As Object, e As KeyEventArgs) Handles dgvChapters.KeyUp
        If e.KeyCode = Keys.Delete AndAlso btnChapDelete.Enabled Then btnChapDelete_Click(Nothing, Nothing)
    End Sub

#End Region

End Class
