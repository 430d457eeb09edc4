' Keeps the per-field include toggles of queued MP4 items in step with the form's check boxes, and
' builds or reads the text used to exchange tags. SetToggles sets a batch of check boxes and then,
' through SaveToggleToTags, copies the same on/off value into the MP4Data held in the Tag of each
' selected queue row. MergeiTunMOVI later puts file-read values back into the people and studio
' fields whose toggle is off. CreatePartialAtom writes a key followed by an array of name
' dictionaries through the three myWrite helpers, which share the module-level tabDepth counter
' for indentation, and GetITunArray reads such an array back into one separated string. Option
' Compare Text makes the string comparisons below case-insensitive, including the Select Case on
' element names.
Option Compare Text
Imports System.Xml
Imports System.Text
Imports System.IO
Partial Module [Global]
#Region "GlobalDeclarations"

#End Region
#Region "Methods"
  ''' <summary>
  ''' Reads rows from the current selection, so nothing changes when no row is selected. Each Tag is
  ''' assigned to an MP4Data variable with no explicit conversion, so a Tag holding another type
  ''' throws InvalidCastException at run time. A FieldNumber with no Case below only gets the image
  ''' reset.
  ''' </summary>
  Friend Sub SaveToggleToTags(ByVal type As FieldNumber, ByVal toggle As Boolean)
    Dim li As ListViewItem
    Dim mpd As MP4Data
    For Each li In theForm.lvQueue.SelectedItems
      ' The image reset runs on every call, before the field is examined, so SetToggles, which
      ' calls this once per field, resets the same rows many times with the same result.
      li.ImageIndex = 0
    Next
    ' Each Case walks the selection again and writes one property. For example, type Genre with
    ' toggle False clears GenreToggle on every selected row and leaves all other toggles as they
    ' were.
    Select Case type
      Case FieldNumber.Title
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.TitleToggle = toggle
        Next
      Case FieldNumber.Kind
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.KindToggle = toggle
        Next
      Case FieldNumber.Director
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.DirectorToggle = toggle
        Next
      Case FieldNumber.Producer
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.ProducerToggle = toggle
        Next
      Case FieldNumber.Screenwriter
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.ScreenWriterToggle = toggle
        Next
      Case FieldNumber.Actors
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.ActorsToggle = toggle
        Next
      Case FieldNumber.Album
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.AlbumToggle = toggle
        Next
      Case FieldNumber.AlbumArtist
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.AlbumArtistToggle = toggle
        Next
      Case FieldNumber.Cast
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.CastToggle = toggle
        Next
      Case FieldNumber.MovieDate
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.MovieDateToggle = toggle
        Next
      Case FieldNumber.Rating
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.RatingToggle = toggle
        Next
      Case FieldNumber.Genre
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.GenreToggle = toggle
        Next
      Case FieldNumber.TVShow
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.TVShowToggle = toggle
        Next
      Case FieldNumber.TVSeason
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.TVSeasonToggle = toggle
        Next
      Case FieldNumber.TVEpisodeID
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.TVEpisodeIDToggle = toggle
        Next
      Case FieldNumber.TVEpisode
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.TVEpisodeToggle = toggle
        Next
      Case FieldNumber.TVSeriesDescription
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.TVSeriesDescriptionToggle = toggle
        Next
      Case FieldNumber.TVNetwork
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.TVNetworkToggle = toggle
        Next
      Case FieldNumber.ShortDescription
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.ShortDescriptionToggle = toggle
        Next
      Case FieldNumber.LongDescription
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.LongDescriptionToggle = toggle
        Next
      Case FieldNumber.HD
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.HDToggle = toggle
        Next
      Case FieldNumber.CNID
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.CNIDToggle = toggle
        Next
      Case FieldNumber.IMDB
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.IMDBIDToggle = toggle
        Next
      Case FieldNumber.Cover
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.CoverToggle = toggle
        Next
      Case FieldNumber.FeedURL
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.FeedURLToggle = toggle
        Next
      Case FieldNumber.EpisodeURL
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.EpisodeURLToggle = toggle
        Next
      Case FieldNumber.Category
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.CategoryToggle = toggle
        Next
      Case FieldNumber.Keyword
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.KeywordToggle = toggle
        Next
      Case FieldNumber.Advisory
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.AdvisoryToggle = toggle
        Next
      Case FieldNumber.Podcast
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.PodcastToggle = toggle
        Next
      Case FieldNumber.Copyright
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.CopyrightToggle = toggle
        Next
      Case FieldNumber.Tracks
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.TracksToggle = toggle
        Next
      Case FieldNumber.Disks
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.DisksToggle = toggle
        Next
      Case FieldNumber.Grouping
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.GroupingToggle = toggle
        Next
      Case FieldNumber.EncodingTool
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.EncodingToolToggle = toggle
        Next
      Case FieldNumber.EncodedBy
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.EncodedByToggle = toggle
        Next
      Case FieldNumber.Comment
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.CommentToggle = toggle
        Next
      Case FieldNumber.Gapless
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.GaplessToggle = toggle
        Next
      Case FieldNumber.Compilation
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.CompilationToggle = toggle
        Next
      Case FieldNumber.SortName
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.SortNameToggle = toggle
        Next
      Case FieldNumber.SortArtist
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.SortArtistToggle = toggle
        Next
      Case FieldNumber.SortAlbumArtist
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.SortAlbumArtistToggle = toggle
        Next
      Case FieldNumber.SortAlbum
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.SortAlbumToggle = toggle
        Next
      Case FieldNumber.SortShow
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.SortShowToggle = toggle
        Next
      Case FieldNumber.Chapters
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.ChaptersToggle = toggle
        Next
      Case FieldNumber.Studio
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.StudioToggle = toggle
        Next
      Case FieldNumber.StarRating
        For Each li In theForm.lvQueue.SelectedItems
          mpd = li.Tag
          mpd.StarRatingToggle = toggle
        Next
    End Select
  End Sub

  ''' <summary>
  ''' b is True only for Checked, so Indeterminate and Unchecked both save False. shiftKey chooses a
  ''' short list of boxes instead of the long list, and setFields False changes only the boxes, not
  ''' the tags.
  ''' </summary>
  Friend Sub SetToggles(ByVal st As CheckState, Optional ByVal setFields As Boolean = True,
                        Optional ByVal shiftKey As Boolean = False)
    Dim b As Boolean
    If st = CheckState.Checked Then b = True Else b = False
    ' decoding stays True while the CheckState assignments raise their change events, and goes
    ' back to False only after the tags are written.
    decoding = True
    ' With shiftKey, only the title, short description, kind, show, season, episode ID, episode
    ' and cover boxes change.
    If shiftKey Then
      theForm.cbTitle.CheckState = st
      theForm.cbShortDescription.CheckState = st
      theForm.cbKind.CheckState = st
      theForm.cbShow.CheckState = st
      theForm.cbSeason.CheckState = st
      theForm.cbEpisodeID.CheckState = st
      theForm.cbEpisode.CheckState = st
      theForm.cbCover.CheckState = st
    Else
      theForm.cbTitle.CheckState = st
      theForm.cbActors.CheckState = st
      theForm.cbDate.CheckState = st
      theForm.cbRating.CheckState = st
      theForm.cbGenre.CheckState = st
      theForm.cbStars.CheckState = st
      theForm.cbShortDescription.CheckState = st
      theForm.cbLongDescription.CheckState = st
      theForm.cbStars.CheckState = st
      theForm.cbHD.CheckState = st
      theForm.cbCNID.CheckState = st
      theForm.cbIMDBID.CheckState = st
      theForm.cbCover.CheckState = st
      theForm.cbKind.CheckState = st
      theForm.cbDirector.CheckState = st
      theForm.cbProducer.CheckState = st
      theForm.cbStars.CheckState = st
      theForm.cbScreenWriter.CheckState = st
      theForm.cbStudio.CheckState = st
      theForm.cbCopyright.CheckState = st
      theForm.cbAlbum.CheckState = st
      theForm.cbAlbumArtist.CheckState = st
      theForm.cbCast.CheckState = st
      theForm.cbShow.CheckState = st
      theForm.cbSeason.CheckState = st
      theForm.cbEpisodeID.CheckState = st
      theForm.cbEpisode.CheckState = st
      theForm.cbSeriesDescription.CheckState = st
      theForm.cbTVNetwork.CheckState = st
      theForm.cbTrack.CheckState = st
      theForm.cbChapters.CheckState = st
      ' The comment box joins the check-all only when includeCommentInCheckAll is set; the same
      ' flag gates saving its toggle below.
      If includeCommentInCheckAll Then theForm.cbComment.CheckState = st
    End If
    ' The saved list is the same whether or not shiftKey was set, so with shiftKey the selected
    ' rows also get toggles for fields whose boxes were left alone. Keyword, Category, Podcast,
    ' Gapless, Grouping and the sort fields are not in this list and keep their current toggles.
    If setFields Then
      SaveToggleToTags(FieldNumber.Title, b)
      SaveToggleToTags(FieldNumber.Kind, b)
      SaveToggleToTags(FieldNumber.Director, b)
      SaveToggleToTags(FieldNumber.Producer, b)
      SaveToggleToTags(FieldNumber.Screenwriter, b)
      SaveToggleToTags(FieldNumber.Actors, b)
      SaveToggleToTags(FieldNumber.Album, b)
      SaveToggleToTags(FieldNumber.Cast, b)
      SaveToggleToTags(FieldNumber.MovieDate, b)
      SaveToggleToTags(FieldNumber.StarRating, b)
      SaveToggleToTags(FieldNumber.Rating, b)
      SaveToggleToTags(FieldNumber.Genre, b)
      SaveToggleToTags(FieldNumber.TVShow, b)
      SaveToggleToTags(FieldNumber.TVSeason, b)
      SaveToggleToTags(FieldNumber.TVEpisodeID, b)
      SaveToggleToTags(FieldNumber.TVEpisode, b)
      SaveToggleToTags(FieldNumber.TVSeriesDescription, b)
      SaveToggleToTags(FieldNumber.TVNetwork, b)
      SaveToggleToTags(FieldNumber.ShortDescription, b)
      SaveToggleToTags(FieldNumber.LongDescription, b)
      SaveToggleToTags(FieldNumber.HD, b)
      SaveToggleToTags(FieldNumber.CNID, b)
      SaveToggleToTags(FieldNumber.IMDB, b)
      SaveToggleToTags(FieldNumber.Cover, b)
      SaveToggleToTags(FieldNumber.Studio, b)
      SaveToggleToTags(FieldNumber.Tracks, b)
      SaveToggleToTags(FieldNumber.Copyright, b)
      SaveToggleToTags(FieldNumber.AlbumArtist, b)
      SaveToggleToTags(FieldNumber.Album, b)
      SaveToggleToTags(FieldNumber.Chapters, b)
      If includeCommentInCheckAll Then SaveToggleToTags(FieldNumber.Comment,
                                                        b)
    End If
    decoding = False
  End Sub

  ''' <summary>
  ''' Acts only when autoCheckAll is off. For each of director, producer, cast, screenwriter and
  ''' studio whose toggle is off, the field is overwritten with the matching file-prefixed value, so
  ''' unchecked fields end up as the file had them. Fields whose toggle is on keep their edited
  ''' values.
  ''' </summary>
  Friend Sub MergeiTunMOVI(ByRef mpd As MP4Data)

    If Not autoCheckAll AndAlso Not mpd.DirectorToggle Then _
      mpd.Director = mpd.fileDirector
    If Not autoCheckAll AndAlso Not mpd.ProducerToggle Then _
      mpd.Producer = mpd.fileProducer
    If Not autoCheckAll AndAlso Not mpd.CastToggle Then mpd.Cast = mpd.fileCast
    If Not autoCheckAll AndAlso Not mpd.ScreenWriterToggle Then _
      mpd.Screenwriter = mpd.fileScreenwriter
    If Not autoCheckAll AndAlso Not mpd.StudioToggle Then _
      mpd.Studio = mpd.fileStudio
  End Sub

	''' <summary>
	''' Writes one multipart/form-data part: the boundary, a Content-Disposition header naming the
	''' field between q quotes, the blank line that ends the part headers, then the trimmed value.
	''' An empty key writes nothing, so the field is left out. A key of only spaces still writes a
	''' part with an empty value. No line break follows the value, so the next write starts right
	''' after it.
	''' </summary>
	Friend Sub WriteTag(ByVal sw As StreamWriter, ByVal name As String, ByVal key As String)
		If key <> "" Then
			sw.Write(boundary)
			sw.Write("Content-Disposition: form-data; name=" & q & name & q &
			         vbCrLf & vbCrLf)
			sw.Write(key.Trim)
		End If
	End Sub

  ''' <summary>
  ''' Writes a key element holding s, then an array with one dict per comma-separated entry of
  ''' names. Each dict holds a name key and the trimmed, escaped entry. For example, names "Ann,
  ''' Bob" gives two dicts with strings Ann and Bob. An empty names still gives one dict with an
  ''' empty string, because Split returns one empty item.
  ''' </summary>
  Friend Sub CreatePartialAtom(ByVal sb As StringBuilder, ByVal s As String, _
                               ByVal names As String)
    ' The key text only goes through ReplaceAmpersand, while each name gets full XML escaping
    ' through SecurityElement.Escape.
    s = ReplaceAmpersand(s)
    myWriteElementString(sb, "key", s, False)
    myWriteStartElement(sb, "array", True)
    Dim strArray() As String = names.Split(","c)
    For Each Name2 As String In strArray
      myWriteStartElement(sb, "dict", True)
      myWriteElementString(sb, "key", "name", False)
      myWriteElementString(sb, "string", Security.SecurityElement.Escape(Name2.Trim), False)
      ' The depth is lowered by hand, and myWriteEndElement is called with removeTab False, so
      ' each closing tag lines up with its opening tag. Trace: the array opens at depth d and
      ' raises tabDepth to d+1, each dict opens at d+1 and raises it to d+2, key and string sit at
      ' d+2, this line returns to d+1 for the dict close, and the step after the loop returns to
      ' d. tabDepth ends where it started.
      tabDepth -= 1
      myWriteEndElement(sb, "dict", False)
    Next
    tabDepth -= 1
    myWriteEndElement(sb, "array", False)
  End Sub

	''' <summary>
	''' The indent is the first tabDepth characters of tabSource, taken before any increment, so the
	''' opening tag sits at the current depth and only later lines go deeper. A tabDepth above the
	''' length of tabSource makes Substring throw ArgumentOutOfRangeException. Each line ends with a
	''' bare LF.
	''' </summary>
	Friend Sub myWriteStartElement(ByVal sb As StringBuilder, ByVal name As String, _
	                               ByVal addTab As Boolean)
		Dim spc As String = ""
		If tabDepth > 0 Then spc = tabSource.Substring(0, tabDepth)
		If addTab Then tabDepth += 1
		sb.Append(spc & "<" & name & ">" & vbLf)
	End Sub

	''' <summary>
	''' The value is written as given, so callers escape it first. addTab deepens only the lines
	''' that follow.
	''' </summary>
	Friend Sub myWriteElementString(ByVal sb As StringBuilder, ByVal name As String, _
	                                ByVal value As String, ByVal addTab As Boolean)
		Dim spc As String = ""
    If tabDepth > 0 Then spc = tabSource.Substring(0, tabDepth)
    If addTab Then tabDepth += 1
    sb.Append(spc & "<" & name & ">" & value & "</" & name & ">" & vbLf)
	End Sub

	''' <summary>
	''' The indent uses the depth before the decrement, so with removeTab True the closing tag sits
	''' one level deeper than its opening tag. The tabDepth &gt; 0 check keeps the counter from
	''' going below zero.
	''' </summary>
	Friend Sub myWriteEndElement(ByVal sb As StringBuilder, ByVal name As String, _
	                             ByVal removeTab As Boolean)
		Dim spc As String = ""
		If tabDepth > 0 Then spc = tabSource.Substring(0, tabDepth)
		If removeTab AndAlso tabDepth > 0 Then tabDepth -= 1
		sb.Append(spc & "</" & name & ">" & vbLf)
	End Sub

	''' <summary>
	''' Reads on from the reader's current position and appends the text of each string element,
	''' followed by peopleSepChar and a space. It stops at the first array end tag or at the end of
	''' input, and skips key and other elements. Strings A and B give A, separator, space, B,
	''' separator, space; with no strings nothing is appended.
	''' </summary>
	Friend Sub GetITunArray(ByVal xr As XmlTextReader, ByVal sb As StringBuilder)
		Dim s As String
		While xr.Read
			s = xr.Name
			Select Case s
				Case "string"
					If xr.NodeType = XmlNodeType.Element Then
						' This moves to the node after the start tag, normally its text. For an
						' empty element the next node is its end tag, whose Value is empty, so an
						' empty entry still adds a separator.
						xr.Read()
						sb.Append(xr.Value & peopleSepChar & " ")
					End If
				Case "array"
					' Only the end tag ends the loop, so a nested array that closes first stops
					' the read early.
					If xr.NodeType = XmlNodeType.EndElement Then Exit While
			End Select
		End While
	End Sub

#End Region
End Module
