' Loads one MP4Data record into the main form's editing controls and keeps fetched iTunes cover
' art on the selected queue items. DecodeMPD first disables controls by file extension and may
' wait briefly for a pending iTunes cover lookup. It then writes each field only when its control
' is enabled and its lock checkbox is not checked, so locked fields keep what the user typed. The
' shared decoding flag is raised for the whole pass, and Finally clears it and calls
' LockItemUpdate even after an error. SetiTunesCoverArtToQueue is called from DecodeMPD when an
' iTunes cover URL is known but its image has not been downloaded yet.
Option Compare Text

Imports System.IO
Imports System.Drawing.Graphics
Imports System.Reflection
Imports System.Threading

Partial Module [Global]

    ''' <summary>
    ''' Stores one downloaded cover image on the MP4Data tag of every selected queue row. It can be
    ''' called from a worker thread.
    ''' </summary>
    Sub SetiTunesCoverArtToQueue(ByVal cover As Byte())
        ' Off the UI thread, the call re-enters itself on the form's thread through the delegate.
        ' Invoke waits until that run has finished.
        If theForm.InvokeRequired Then
            Dim d As New SetiTunesCoverArtToQueueCallback(AddressOf SetiTunesCoverArtToQueue)
            theForm.Invoke(d, New Object() {cover})
        Else
            ' A Nothing image or an empty selection leaves every row unchanged.
            If IsNothing(cover) Then Exit Sub
            If theForm.lvQueue.SelectedItems.Count = 0 Then Exit Sub

            ' Whether one row or several are selected, each selected row's MP4Data gets the same
            ' array reference. Arrays are reference types, so the rows share one byte array.
            If theForm.lvQueue.SelectedItems.Count > 1 Then
                For i As Integer = 0 To theForm.lvQueue.SelectedItems.Count - 1
                    ' CType throws if a row's Tag holds anything other than an MP4Data.
                    CType(theForm.lvQueue.SelectedItems(i).Tag, MP4Data).iTunesCoverArt = cover
                Next
            Else
                CType(theForm.lvQueue.SelectedItems(0).Tag, MP4Data).iTunesCoverArt = cover
            End If
        End If
    End Sub

    ''' <summary>
    ''' With changeCheckBoxes False, the lock checkboxes stay as they are. With True, they are set
    ''' from the record's toggles, but only after every field has been written. The lock checks
    ''' below therefore always use the checkbox states from before this call.
    ''' </summary>
    Sub DecodeMPD(ByVal mpd As MP4Data, Optional ByVal changeCheckBoxes As Boolean = False)
        ' Running chapter start offset, moved forward by each chapter's duration.
        Dim startTime As New TimeSpan
        Dim genres As String() = Nothing
        Dim newMPD As New MP4Data
        Dim cover As Bitmap

        ' A Nothing record returns before the decoding flag is set, so the Finally block and
        ' LockItemUpdate do not run.
        If IsNothing(mpd) Then Exit Sub

        ' Option Compare Text makes these comparisons case-insensitive, so ".WMV" matches ".wmv".
        ' Other extensions disable nothing here.
        Dim ext As String = Path.GetExtension(mpd.Filename)
        If ext = ".wmv" Then
            DisableWMVFields()
        ElseIf ext = ".avi" Then
            DisableAVIFields()
        ElseIf ext = ".mkv" Then
            DisableMKVFields()
            ' The IMDB ID box and its checkbox are enabled again right after the MKV disable, so
            ' the ID block below can still fill them for .mkv files.
            theForm.tbIMDBID.Enabled = True
            theForm.cbIMDBID.Enabled = True
        End If

        ' This is to keep the main window from updating till iTunes is done
        If iTunesSearchStarted AndAlso useiTunesCoverArt AndAlso Not iTunesDied Then
            ' There are at most three one-second sleeps: i takes the values 0, 1 and 2, and the
            ' loop ends once i reaches 3. That is about three seconds before decoding continues
            ' without iTunes art.
            Dim i As Integer = 0
            Do
                Thread.Sleep(1000)
                ' A non-empty cover URL means the lookup has produced a result. Clearing
                ' iTunesSearchStarted stops later decodes from waiting again. If all three checks
                ' fail, the flag stays set and the next call waits again.
                If iTunesDied OrElse GetiTunesCoverArtURLFromQueue() <> "" Then
                    iTunesSearchStarted = False
                    Exit Do
                End If
                i += 1
            Loop While i <= 2
        End If

        ' Raised only after the wait, and cleared in Finally even when a later step throws.
        decoding = True
        Try

            ' The downloaded bytes are stored back on the record, so later decodes of the same
            ' item skip the download.
            If IsNothing(mpd.Cover) AndAlso mpd.CoverArtURL <> "" Then
                mpd.Cover = GetCoverArt(mpd.CoverArtURL)
            End If
            ' This bitmap is used for the square check below. The cover block later disposes it
            ' before choosing the image to display.
            cover = ByteArrayToBitmap(mpd.Cover)
            ' A 600 x 900 cover, for example, triggers the message. A 600 x 600 one does not.
            If checkForSquareCover AndAlso Not IsNothing(cover) AndAlso cover.Height <> cover.Width Then
                MyMsgBox(My.Resources.LA_Strings.LA_String97, MsgBoxStyle.Information, "")
            End If

            ' The queue row label is renamed only when exactly one row is selected. A pending new
            ' file name wins; otherwise the "File" format name is used.
            If MainForm.lvQueue.SelectedItems.Count = 1 Then
                If mpd.NewFilename <> "" Then
                    MainForm.lvQueue.SelectedItems(0).Text = Path.GetFileName(mpd.NewFilename)
                Else
                    MainForm.lvQueue.SelectedItems(0).Text = Path.GetFileName(mpd.NameFromFormat("File"))
                End If
            End If

            ' The toolbar tooltip follows the record's toggle flag, using one of two resource
            ' texts.
            If mpd.toggle Then
                theForm.tsbToggle.ToolTipText = My.Resources.LA_Strings.LA_String98
            Else
                theForm.tsbToggle.ToolTipText = My.Resources.LA_Strings.LA_String92
            End If

            ' Each field is written only when its lock checkbox is not Checked, and Indeterminate
            ' counts as unlocked. The title is also skipped when several rows are selected, so one
            ' record's title does not land on a group edit. The actors and cast lines do not test
            ' Enabled.
            If theForm.cbTitle.CheckState <> CheckState.Checked AndAlso theForm.lvQueue.SelectedItems.Count <= 1 Then theForm.tbTitle.Text = NormalizeString(mpd.NameFromFormat("Title"), False)
            If theForm.cbActors.CheckState <> CheckState.Checked Then theForm.tbActors.Text = RemoveThumb(NormalizeString(mpd.Actors, False))
            If theForm.cbCast.CheckState <> CheckState.Checked Then theForm.tbCast.Text = NormalizeString(mpd.Cast, False)

            If theForm.tbDate.Enabled AndAlso theForm.cbDate.CheckState <> CheckState.Checked Then
                ' A stored date of "" or "0" shows as an empty box.
                If mpd.MovieDate = "" OrElse mpd.MovieDate = "0" Then
                    theForm.tbDate.Text = ""
                Else
                    theForm.tbDate.Text = mpd.MovieDate
                End If
            End If

            ' The description is cleaned (special characters, then normalisation) and written back
            ' into mpd, so the cleaned text stays on the record.
            If theForm.tbShortDescription.Enabled AndAlso theForm.cbShortDescription.CheckState <> CheckState.Checked Then
                If Not IsNothing(mpd.ShortDescription) Then
                    mpd.ShortDescription = FixSpecialCharacters(mpd.ShortDescription)
                    mpd.ShortDescription = NormalizeString(mpd.ShortDescription, False)
                    theForm.tbShortDescription.Text = mpd.ShortDescription
                    ' maxShortDescLength (255) is the short description limit. A 300-character text
                    ' shows 300 against 255 in the label and turns the text blue.
                    If mpd.ShortDescription.Length > maxShortDescLength Then

                        ' Ellipsize appends one more resource text to the over-limit label. The
                        ' count and the limit are shown either way.
                        If Ellipsize Then
                            theForm.lShortDescription.Text = My.Resources.LA_Strings.LA_String99 & CStr(mpd.ShortDescription.Length) & My.Resources.LA_Strings.LA_String100 & CStr(maxShortDescLength) & My.Resources.LA_Strings.LA_String101
                        Else
                            theForm.lShortDescription.Text = My.Resources.LA_Strings.LA_String99 & CStr(mpd.ShortDescription.Length) & My.Resources.LA_Strings.LA_String100 & CStr(maxShortDescLength)
                        End If
                        theForm.tbShortDescription.ForeColor = Color.Blue
                    Else
                        ' The test uses > rather than >=, so a text of exactly maxShortDescLength
                        ' characters stays black and within the limit.
                        theForm.lShortDescription.Text = My.Resources.LA_Strings.LA_String99 & CStr(mpd.ShortDescription.Length) & My.Resources.LA_Strings.LA_String102
                        theForm.tbShortDescription.ForeColor = Color.Black
                    End If
                End If
                ' When ShortDescription is Nothing, the box ends up empty. The label and text
                ' colour keep whatever the previous decode set.
                theForm.tbShortDescription.Text = mpd.ShortDescription
                ' DecodeTags is handed the box only after its final text is in place.
                DecodeTags(theForm.tbShortDescription)
            End If

            If theForm.tbLongDescription.Enabled AndAlso theForm.cbLongDescription.CheckState <> CheckState.Checked Then
                If Not IsNothing(mpd.LongDescription) Then
                    mpd.LongDescription = FixSpecialCharacters(mpd.LongDescription)
                    mpd.LongDescription = NormalizeString(mpd.LongDescription, False)
                    ' Long descriptions follow the same count, limit and colour rules as short
                    ' ones, with maxLongDescLength as the limit. Here the box text is set once,
                    ' after the label.
                    If mpd.LongDescription.Length > maxLongDescLength Then
                        If Ellipsize Then
                            theForm.lLongDescription.Text = My.Resources.LA_Strings.LA_String103 & CStr(mpd.LongDescription.Length) & My.Resources.LA_Strings.LA_String100 & CStr(maxLongDescLength) & My.Resources.LA_Strings.LA_String101
                        Else
                            theForm.lLongDescription.Text = My.Resources.LA_Strings.LA_String103 & CStr(mpd.LongDescription.Length) & My.Resources.LA_Strings.LA_String100 & CStr(maxLongDescLength)
                        End If
                        theForm.tbLongDescription.ForeColor = Color.Blue
                    Else
                        theForm.lLongDescription.Text = My.Resources.LA_Strings.LA_String103 & CStr(mpd.LongDescription.Length) & My.Resources.LA_Strings.LA_String102
                        theForm.tbLongDescription.ForeColor = Color.Black
                    End If
                End If
                theForm.tbLongDescription.Text = mpd.LongDescription
                DecodeTags(theForm.tbLongDescription)
            End If
            If theForm.cmbHD.Enabled AndAlso theForm.cbHD.CheckState <> CheckState.Checked Then
                ' 255 clears the selection. A value below the item count selects that index; with
                ' three items, for example, 1 picks the second. Anything larger is logged and the
                ' previous selection stays.
                If mpd.HD = 255 Then
                    theForm.cmbHD.SelectedIndex = -1
                ElseIf mpd.HD < theForm.cmbHD.Items.Count Then
                    theForm.cmbHD.SelectedIndex = mpd.HD
                Else
                    LogStatus(My.Resources.LA_Strings.LA_String104 & CStr(mpd.HD))
                End If
            End If
            If theForm.tbCNID.Enabled AndAlso theForm.cbCNID.CheckState <> CheckState.Checked Then
                ' A CNID of 0 leaves the box holding the previous item's text. Any other value
                ' apart from -1 is converted to text for display.
                If mpd.CNID = 0 Then
                    ' do nothing
                ElseIf mpd.CNID = -1 Then  ' -1 means it's not set
                    theForm.tbCNID.Text = ""
                Else
                    theForm.tbCNID.Text = mpd.CNID
                End If
            End If
            If theForm.tbIMDBID.Enabled AndAlso theForm.cbIMDBID.CheckState <> CheckState.Checked Then
                ' An empty ID leaves both the box and its label untouched. Otherwise IDisTMDB
                ' decides whether the label reads TMDB ID or IMDB ID.
                If mpd.IMDBID <> "" Then
                    theForm.tbIMDBID.Text = mpd.IMDBID
                    If mpd.IDisTMDB Then
                        theForm.lblIMDBID.Text = "TMDB ID"
                    Else
                        theForm.lblIMDBID.Text = "IMDB ID"
                    End If
                End If
            End If
            ' The bitmap from the square check is disposed here before a new one is chosen.
            If theForm.pbCover.Enabled AndAlso theForm.cbCover.CheckState <> CheckState.Checked Then

                ' assign cover
                If Not IsNothing(cover) Then cover.Dispose()
                ' Source order with iTunes enabled: art stored on the selected queue item, then
                ' the record's own cover bytes, then defaultCover.
                If useiTunesCoverArt Then
                    ' use artwork from iTunes if it's there
                    If GetiTunesCoverArtURLFromQueue() <> "" AndAlso IsNothing(GetiTunesCoverArtFromQueue) Then
                        ' The image is downloaded once from the URL and stored on the selected
                        ' rows. On the next decode the test above finds the bytes and skips the
                        ' download.
                        SetiTunesCoverArtToQueue(GetCoverArt(GetiTunesCoverArtURLFromQueue()))
                    End If
                    If Not IsNothing(GetiTunesCoverArtFromQueue) Then
                        cover = ByteArrayToBitmap(GetiTunesCoverArtFromQueue)
                    ElseIf Not IsNothing(mpd.Cover) Then
                        cover = ByteArrayToBitmap(mpd.Cover)
                    Else
                        ' defaultCover is assigned as the same object, not a copy. The picture box
                        ' then shows that shared bitmap.
                        cover = defaultCover
                    End If
                Else ' don't use iTunes so don't worry about it
                    If IsNothing(mpd.Cover) Then
                        cover = defaultCover
                    Else
                        cover = ByteArrayToBitmap(mpd.Cover)
                    End If
                End If
                theForm.pbCover.Image = cover
                ' The size reads "width x height", for example "600 x 600".
                theForm.tbCoverSize.Text = cover.Size.Width & " x " & cover.Size.Height
            End If

            If theForm.lbGenre.Enabled AndAlso theForm.cbGenre.CheckState <> CheckState.Checked Then
                Dim genre As String
                If mpd.Genre Is Nothing Then
                    theForm.lbGenre.SelectedIndex = -1
                Else
                    ' Every character of peopleSepChar acts as a separator. With ',' among them,
                    ' "Drama, Comedy" splits into "Drama" and " Comedy", and the trim turns the
                    ' second into "Comedy".
                    genres = mpd.Genre.Split(peopleSepChar.ToCharArray)
                    ' see if it's in the list
                    theForm.lbGenre.SelectedItems.Clear()
                    For Each genre In genres
                        genre = genre.Trim
                        ' Empty pieces, such as one left by a trailing separator, are skipped.
                        If genre <> "" Then
                            ' A genre missing from the list box is added to it, and to userGenres
                            ' if not already there, so it can be selected.
                            If Not theForm.lbGenre.Items.Contains(genre) Then
                                ' if not, see if it is in the user list
                                If Not userGenres.Contains(genre) Then
                                    ' if not, add it
                                    userGenres.Add(genre, genre)
                                End If
                                theForm.lbGenre.Items.Add(genre)
                            End If
                            ' Each genre is selected in turn, so a record with several genres ends
                            ' with several items selected.
                            theForm.lbGenre.SelectedItems.Add(genre)
                        End If
                    Next
                End If
            End If

            If theForm.cmbRating.Enabled AndAlso theForm.cbRating.CheckState <> CheckState.Checked Then
                If mpd.Rating Is Nothing Then
                    theForm.cmbRating.SelectedIndex = -1
                Else
                    ' The trimmed rating is mapped together with the record's kind. An "Unknown"
                    ' result clears the combo; otherwise the returned item is selected in it.
                    Dim kRating As knownRatingsData = displayRatingToKnownRating(mpd.Kind, mpd.Rating.Trim)
                    If kRating.displayString = "Unknown" Then
                        theForm.cmbRating.SelectedIndex = -1
                    Else
                        theForm.cmbRating.SelectedItem = kRating
                    End If
                End If
            End If

            If theForm.cmbKind.Enabled AndAlso theForm.cbKind.CheckState <> CheckState.Checked Then
                ' Kinds map to fixed combo positions 0 to 4. Option Compare Text lets "movie"
                ' match "Movie", and any other kind clears the selection.
                Select Case mpd.Kind
                    Case "Movie" : theForm.cmbKind.SelectedIndex = 0
                    Case "Home Video" : theForm.cmbKind.SelectedIndex = 1
                    Case "Music Video" : theForm.cmbKind.SelectedIndex = 2
                    Case "TV Show" : theForm.cmbKind.SelectedIndex = 3
                    Case "Audio Book" : theForm.cmbKind.SelectedIndex = 4
                    Case Else : theForm.cmbKind.SelectedIndex = -1
                End Select
            End If

            If theForm.tbDirector.Enabled AndAlso theForm.cbDirector.CheckState <> CheckState.Checked Then theForm.tbDirector.Text = NormalizeString(mpd.Director, False)
            If theForm.tbShow.Enabled AndAlso theForm.cbShow.CheckState <> CheckState.Checked Then theForm.tbShow.Text = NormalizeString(mpd.TVShow, False)
            If theForm.tbSeason.Enabled AndAlso theForm.cbSeason.CheckState <> CheckState.Checked Then
                ' -1 marks an unset season and shows as empty. Other values are shown as numbers.
                If mpd.TVSeason <> -1 Then theForm.tbSeason.Text = mpd.TVSeason Else theForm.tbSeason.Text = ""
            End If

            ' The Aired checkbox is set from the record on every call, whatever the enabled and
            ' lock states.
            theForm.cbAired.Checked = mpd.AiredData
            If theForm.tbSeriesDescription.Enabled AndAlso theForm.cbSeriesDescription.CheckState <> CheckState.Checked Then
                ' With forceShortToTVSeriesDesc set, the series box shows the short description.
                ' That text was already cleaned above if its block ran.
                If forceShortToTVSeriesDesc Then
                    theForm.tbSeriesDescription.Text = NormalizeString(mpd.ShortDescription, False)
                Else
                    theForm.tbSeriesDescription.Text = NormalizeString(mpd.TVSeriesDescription, False)
                End If
            End If
            If theForm.tbEpisode.Enabled AndAlso theForm.cbEpisode.CheckState <> CheckState.Checked Then
                If mpd.TVEpisode <> -1 Then theForm.tbEpisode.Text = mpd.TVEpisode Else theForm.tbEpisode.Text = ""
            End If
            If theForm.tbEpisodeID.Enabled AndAlso theForm.cbEpisodeID.CheckState <> CheckState.Checked Then
                ' The episode ID is filled only for TV Show items; for other kinds the box keeps
                ' its text.
                If mpd.Kind = "TV Show" Then
                    theForm.tbEpisodeID.Text = NormalizeString(mpd.NameFromFormat("Episode"), False)
                End If
            End If
            If theForm.srStars.Enabled AndAlso theForm.cbStars.CheckState <> CheckState.Checked Then
                ' Ratings above 5 are logged and the star control keeps its old value.
                If mpd.StarRating > 5 Then
                    LogStatus(My.Resources.LA_Strings.LA_String108)
                Else

                    theForm.srStars.Value = mpd.StarRating
                End If
            End If

            If theForm.tbTVNetwork.Enabled AndAlso theForm.cbTVNetwork.CheckState <> CheckState.Checked Then theForm.tbTVNetwork.Text = NormalizeString(mpd.TVNetwork, False)
            If theForm.tbDirector.Enabled AndAlso theForm.cbDirector.CheckState <> CheckState.Checked Then theForm.tbDirector.Text = NormalizeString(mpd.Director, False)
            If theForm.tbProducer.Enabled AndAlso theForm.cbProducer.CheckState <> CheckState.Checked Then theForm.tbProducer.Text = NormalizeString(mpd.Producer, False)
            If theForm.tbScreenWriter.Enabled AndAlso theForm.cbScreenWriter.CheckState <> CheckState.Checked Then theForm.tbScreenWriter.Text = NormalizeString(mpd.Screenwriter, False)

            If theForm.tbCategory.Enabled AndAlso theForm.cbCategory.CheckState <> CheckState.Checked Then theForm.tbCategory.Text = mpd.Category
            If theForm.tbKeyword.Enabled AndAlso theForm.cbKeyword.CheckState <> CheckState.Checked Then theForm.tbKeyword.Text = mpd.Keyword

            If theForm.cmbAdvisory.Enabled AndAlso theForm.cbAdvisory.CheckState <> CheckState.Checked Then
                ' Unlike HD, 255 leaves the advisory selection as it was. Out-of-range values go
                ' to the error log rather than the status log.
                If mpd.Advisory = 255 Then
                    'Nothing
                ElseIf mpd.Advisory < theForm.cmbAdvisory.Items.Count Then
                    theForm.cmbAdvisory.SelectedIndex = mpd.Advisory
                Else
                    LogError(My.Resources.LA_Strings.LA_String109 & CStr(mpd.Advisory))
                End If
            End If
            If theForm.cmbPodcast.Enabled AndAlso theForm.cbPodcast.CheckState <> CheckState.Checked Then
                ' Only 0, 1 and 255 change the selection. Any other value leaves the previous
                ' choice in place.
                Select Case mpd.Podcast
                    Case 0 : theForm.cmbPodcast.SelectedIndex = 0
                    Case 1 : theForm.cmbPodcast.SelectedIndex = 1
                    Case 255 : theForm.cmbPodcast.SelectedIndex = -1
                End Select
            End If
            If theForm.tbCopyright.Enabled AndAlso theForm.cbCopyright.CheckState <> CheckState.Checked Then theForm.tbCopyright.Text = mpd.Copyright
            If theForm.tbStudio.Enabled AndAlso theForm.cbStudio.CheckState <> CheckState.Checked Then theForm.tbStudio.Text = mpd.Studio
            If theForm.tbTrackStart.Enabled AndAlso theForm.cbTrack.CheckState <> CheckState.Checked Then
                ' A track index of -1 shows as empty. A total of -1 or 255 shows as empty.
                If mpd.Tracks.index <> -1 Then theForm.tbTrackStart.Text = mpd.Tracks.index.ToString Else theForm.tbTrackStart.Text = ""
                If mpd.Tracks.total <> -1 AndAlso mpd.Tracks.total <> 255 Then theForm.tbTrackEnd.Text = mpd.Tracks.total.ToString Else theForm.tbTrackEnd.Text = ""
            End If
            If theForm.tbDiskStart.Enabled AndAlso theForm.cbDisk.CheckState <> CheckState.Checked Then
                ' For disks, both the index and the total treat -1 and 255 as unset.
                If mpd.Disks.index <> -1 AndAlso mpd.Disks.index <> 255 Then theForm.tbDiskStart.Text = mpd.Disks.index.ToString Else theForm.tbDiskStart.Text = ""
                If mpd.Disks.total <> -1 AndAlso mpd.Disks.total <> 255 Then theForm.tbDiskEnd.Text = mpd.Disks.total.ToString Else theForm.tbDiskEnd.Text = ""
            End If
            If theForm.tbGrouping.Enabled AndAlso theForm.cbGrouping.CheckState <> CheckState.Checked Then theForm.tbGrouping.Text = mpd.Grouping
            If theForm.tbEncoding.Enabled AndAlso theForm.cbEncoding.CheckState <> CheckState.Checked Then theForm.tbEncoding.Text = mpd.EncodingTool
            If theForm.tbEncodedBy.Enabled AndAlso theForm.cbEncodedBy.CheckState <> CheckState.Checked Then theForm.tbEncodedBy.Text = mpd.EncodedBy
            If theForm.tbComment.Enabled AndAlso theForm.cbComment.CheckState <> CheckState.Checked Then
                ' forceShortToComment takes priority over forceLongToComment. Either one also
                ' copies the shown text into mpd.Comment so the record matches the box.
                If forceShortToComment Then
                    theForm.tbComment.Text = NormalizeString(mpd.ShortDescription, False)
                    mpd.Comment = theForm.tbComment.Text
                ElseIf forceLongToComment Then
                    theForm.tbComment.Text = NormalizeString(mpd.LongDescription, False)
                    mpd.Comment = theForm.tbComment.Text
                Else
                    theForm.tbComment.Text = NormalizeString(mpd.Comment, False)
                End If
            End If


            ' Gapless and Compilation follow the Podcast rule: 0 and 1 select their index, 255
            ' clears, and other values change nothing.
            If theForm.cmbGapless.Enabled AndAlso theForm.cbGapless.CheckState <> CheckState.Checked Then
                Select Case mpd.Gapless
                    Case 0 : theForm.cmbGapless.SelectedIndex = 0
                    Case 1 : theForm.cmbGapless.SelectedIndex = 1
                    Case 255 : theForm.cmbGapless.SelectedIndex = -1
                End Select
            End If
            If theForm.cmbCompilation.Enabled AndAlso theForm.cbCompilation.CheckState <> CheckState.Checked Then
                Select Case mpd.Compilation
                    Case 0 : theForm.cmbCompilation.SelectedIndex = 0
                    Case 1 : theForm.cmbCompilation.SelectedIndex = 1
                    Case 255 : theForm.cmbCompilation.SelectedIndex = -1
                End Select
            End If


            ' Actions that should always occur
            If theForm.tbTagSortName.Enabled Then
                ' The name, show, artist and album tag boxes are written whenever this block runs,
                ' whatever their checkboxes say. Only the five sort fields below respect their
                ' locks. Leading articles are stripped from name, show, album and album artist,
                ' but not from artist.
                If stripArticlesForSort Then
                    theForm.tbTagName.Text = NormalizeString(StripLeadingArticle(mpd.NameFromFormat("Title")), False)
                    theForm.tbTagShow.Text = NormalizeString(StripLeadingArticle(mpd.TVShow), False)
                    theForm.tbTagAlbum.Text = NormalizeString(StripLeadingArticle(mpd.album), False)
                    theForm.tbTagAlbumArtist.Text = NormalizeString(StripLeadingArticle(mpd.albumArtist), False)
                    theForm.tbTagArtist.Text = NormalizeString(mpd.Actors, False)
                Else
                    theForm.tbTagName.Text = NormalizeString(mpd.NameFromFormat("Title"), False)
                    theForm.tbTagShow.Text = NormalizeString(mpd.TVShow, False)
                    theForm.tbTagArtist.Text = NormalizeString(mpd.Actors, False)
                    theForm.tbTagAlbum.Text = NormalizeString(mpd.album, False)
                    theForm.tbTagAlbumArtist.Text = NormalizeString(mpd.albumArtist, False)
                End If

                If theForm.cbTagSortName.CheckState <> CheckState.Checked Then theForm.tbTagSortName.Text = NormalizeString(mpd.SortName, False)
                If theForm.cbTagSortArtist.CheckState <> CheckState.Checked Then theForm.tbTagSortArtist.Text = NormalizeString(mpd.SortArtist, False)
                If theForm.cbTagSortAlbum.CheckState <> CheckState.Checked Then theForm.tbTagSortAlbum.Text = NormalizeString(mpd.SortAlbum, False)
                If theForm.cbTagSortAlbumArtist.CheckState <> CheckState.Checked Then theForm.tbTagSortAlbumArtist.Text = NormalizeString(mpd.SortAlbumArtist, False)
                If theForm.cbTagSortShow.CheckState <> CheckState.Checked Then theForm.tbTagSortShow.Text = NormalizeString(mpd.SortShow, False)

                ' Album and album artist are copied raw, without NormalizeString.
                theForm.tbAlbumArtist.Text = mpd.albumArtist
                theForm.tbAlbum.Text = mpd.album
            End If
            If theForm.dgvChapters.Enabled AndAlso theForm.cbChapters.CheckState <> CheckState.Checked Then
                ' The grid is emptied first, so a record without chapters shows no rows.
                theForm.dgvChapters.Rows.Clear()
                If Not IsNothing(mpd.Chapters) Then
                    For Each chap As chapterData In mpd.Chapters
                        ' Each row gets the sum of the earlier chapters' durations as its start
                        ' time. Durations of 5:00, 3:30 and 2:00, for example, give starts of
                        ' 0:00, 5:00 and 8:30.
                        theForm.dgvChapters.Rows.Add(chap.number, NormalizeString(chap.title, False), chap.duration, startTime)
                        startTime = startTime.Add(chap.duration)
                    Next
                    ' Sorting by the number column happens after the start times are computed, so
                    ' those times follow the array order.
                    theForm.dgvChapters.Sort(theForm.dgvChapters.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
                    ' The merge button is enabled only for two or more chapters. Nothing in this
                    ' method disables it again.
                    If mpd.Chapters.Length > 1 Then
                        theForm.btnChapMerge.Enabled = True
                    End If
                    ' Below MinRowsForSB chapters, the title column is 196 wide; at or above it,
                    ' 180.
                    If mpd.Chapters.Length < MinRowsForSB Then
                        theForm.dgvChapters.Columns(1).Width = 196
                    Else
                        theForm.dgvChapters.Columns(1).Width = 180
                    End If
                End If
            End If

            ' Each lock checkbox is set from the record's matching toggle. Because this runs after
            ' the fields, it affects only later edits and decodes.
            If changeCheckBoxes Then

                ' Actions that should be toggled

                SetCheckBox(theForm.cbTitle, mpd.TitleToggle)
                SetCheckBox(theForm.cbKind, mpd.KindToggle)
                SetCheckBox(theForm.cbDirector, mpd.DirectorToggle)
                SetCheckBox(theForm.cbProducer, mpd.ProducerToggle)
                SetCheckBox(theForm.cbScreenWriter, mpd.ScreenWriterToggle)
                SetCheckBox(theForm.cbActors, mpd.ActorsToggle)
                SetCheckBox(theForm.cbCast, mpd.CastToggle)
                SetCheckBox(theForm.cbDate, mpd.MovieDateToggle)
                SetCheckBox(theForm.cbStars, mpd.StarRatingToggle)
                SetCheckBox(theForm.cbRating, mpd.RatingToggle)
                SetCheckBox(theForm.cbGenre, mpd.GenreToggle)
                SetCheckBox(theForm.cbShow, mpd.TVShowToggle)
                SetCheckBox(theForm.cbSeason, mpd.TVSeasonToggle)
                SetCheckBox(theForm.cbSeriesDescription, mpd.TVSeriesDescriptionToggle)
                SetCheckBox(theForm.cbEpisodeID, mpd.TVEpisodeIDToggle)
                SetCheckBox(theForm.cbEpisode, mpd.TVEpisodeToggle)
                SetCheckBox(theForm.cbTVNetwork, mpd.TVNetworkToggle)
                SetCheckBox(theForm.cbShortDescription, mpd.ShortDescriptionToggle)
                SetCheckBox(theForm.cbLongDescription, mpd.LongDescriptionToggle)
                SetCheckBox(theForm.cbHD, mpd.HDToggle)
                SetCheckBox(theForm.cbCNID, mpd.CNIDToggle)
                SetCheckBox(theForm.cbIMDBID, mpd.IMDBIDToggle)
                SetCheckBox(theForm.cbCover, mpd.CoverToggle)
                SetCheckBox(theForm.cbFeedURL, mpd.FeedURLToggle)
                SetCheckBox(theForm.cbEpisodeURL, mpd.EpisodeURLToggle)
                SetCheckBox(theForm.cbCategory, mpd.CategoryToggle)
                SetCheckBox(theForm.cbKeyword, mpd.KeywordToggle)
                SetCheckBox(theForm.cbCopyright, mpd.CopyrightToggle)
                SetCheckBox(theForm.cbTrack, mpd.TracksToggle)
                SetCheckBox(theForm.cbDisk, mpd.DisksToggle)
                SetCheckBox(theForm.cbGrouping, mpd.GroupingToggle)
                SetCheckBox(theForm.cbEncoding, mpd.EncodingToolToggle)
                SetCheckBox(theForm.cbEncodedBy, mpd.EncodedByToggle)
                SetCheckBox(theForm.cbComment, mpd.CommentToggle)

                SetCheckBox(theForm.cbAlbum, mpd.AlbumToggle)
                SetCheckBox(theForm.cbAlbumArtist, mpd.AlbumArtistToggle)

                SetCheckBox(theForm.cbTagSortName, mpd.SortNameToggle)
                SetCheckBox(theForm.cbTagSortArtist, mpd.SortArtistToggle)
                SetCheckBox(theForm.cbTagSortAlbumArtist, mpd.SortAlbumArtistToggle)
                SetCheckBox(theForm.cbTagSortAlbum, mpd.SortAlbumToggle)
                SetCheckBox(theForm.cbTagSortShow, mpd.SortShowToggle)
                SetCheckBox(theForm.cbChapters, mpd.ChaptersToggle)

                SetCheckBox(theForm.cbFeedURL, mpd.FeedURLToggle)
                SetCheckBox(theForm.cbEpisodeURL, mpd.EpisodeURLToggle)
                SetCheckBox(theForm.cbCategory, mpd.CategoryToggle)
                SetCheckBox(theForm.cbKeyword, mpd.KeywordToggle)


                SetCheckBox(theForm.cbAdvisory, mpd.AdvisoryToggle)
                SetCheckBox(theForm.cbPodcast, mpd.PodcastToggle)
                SetCheckBox(theForm.cbCompilation, mpd.CompilationToggle)


                SetCheckBox(theForm.cbCopyright, mpd.CopyrightToggle)
                SetCheckBox(theForm.cbStudio, mpd.StudioToggle)
                SetCheckBox(theForm.cbTrack, mpd.TracksToggle)
                SetCheckBox(theForm.cbDisk, mpd.DisksToggle)
                SetCheckBox(theForm.cbGapless, mpd.GaplessToggle)

            End If
        Catch ex As Exception
            ' The exception is logged with its message and stack trace and not rethrown. Fields
            ' after the failing step keep their previous contents.
            LogError(My.Resources.LA_Strings.LA_String110 & ex.Message & ex.StackTrace)
        Finally
            ' This runs on every path after the null check. A locked record calls LockItemUpdate
            ' with an empty extension; otherwise the file's extension is passed.
            If mpd.lock Then
                LockItemUpdate(True, "")
            Else
                LockItemUpdate(False, Path.GetExtension(mpd.Filename))
            End If
            decoding = False
        End Try
    End Sub


End Module
