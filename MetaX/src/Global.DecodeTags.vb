' Decodes stored metadata into MP4Data fields and rich text, applies option-driven copies between
' fields, switches editor controls, and reads or writes cover data on the selected queue items.
' ReadITUNAtom walks a plist XML string and collects people lists and a studio. DecodeTags
' rewrites a RichTextBox's text in two passes, first decoding entities and then markup tags, and
' uses StartMark and endMark to keep a stack of open font runs. HandleForcesAndLinks copies values
' between MP4Data fields according to global flags. The queue helpers call themselves again
' through Invoke when they are reached from a thread other than the UI thread.
Option Compare Text
Option Explicit On

Imports System.IO
Imports System.Xml
Imports System.Text
Imports Newtonsoft.Json

Partial Module [Global]

  ' read cast, directors, producers, screenwriters and studio from the iTunes plist nodes
  Friend Sub ReadITUNAtom(s As String, mpd As MP4Data)
    ' One builder per multi-valued field; GetITunArray appends to the builder for the matching
    ' key, and each builder's tail is trimmed after parsing.
    Dim [cast] As New Text.StringBuilder
    Dim mdirector As New Text.StringBuilder
    Dim mproducer As New Text.StringBuilder
    Dim mscreenwriter As New Text.StringBuilder
    Dim b, d As Integer
    Dim sr As StringReader
    Dim k As XmlTextReader
    Dim x, y As XmlNodeType
    Dim t As String
    Dim time As DateTime = Now
    If s Is Nothing Then Exit Sub
    ' The string is normalized, then cut to start at the first "<plist" so any text before the
    ' root element is skipped; without "<plist" the whole string is parsed.
    s = NormalizeString(s, True)
    d = s.IndexOf("<plist")
    If d <> -1 Then s = s.Substring(d)
    sr = New StringReader(s)
    k = New XmlTextReader(sr)
    Try
      Do While k.Read()
        t = k.Name
        ' On a node named "key", one more Read lands on its text, so Value holds the key name that
        ' decides which following value is collected.
        If t = "key" Then
          k.Read()
          t = k.Value
          If t = "cast" Then
            GetITunArray(k, [cast])
          ElseIf t = "directors" Then
            GetITunArray(k, mdirector)
          ElseIf t = "producers" Then
            GetITunArray(k, mproducer)
          ElseIf t = "screenwriters" Then
            GetITunArray(k, mscreenwriter)
          ElseIf t = "studio" Then
            ' Studio is a single value: the reader advances to the first "string" element after
            ' the key, and one more Read reaches its text, which goes into both Studio and
            ' fileStudio.
            While k.Read()
              If k.NodeType = XmlNodeType.Element AndAlso k.Name = "string" Then
                k.Read()
                mpd.Studio = k.Value
                mpd.fileStudio = mpd.Studio
                Exit While
              End If
            End While
          End If
        ElseIf t = "plist" AndAlso k.NodeType = XmlNodeType.EndElement Then
          Exit Do
        End If
      Loop
    Catch e As Exception
      MsgBox(My.Resources.LA_Strings.LA_String94 & s)
      Return
    End Try
    ' Each builder loses its last two characters before it is stored; a length of two or less
    ' leaves the field and its file copy unchanged. With forceArtistsActors, the cast also becomes
    ' Actors.
    If [cast].Length > 2 Then
      mpd.Cast = [cast].Remove([cast].Length - 2, 2).ToString
      mpd.fileCast = mpd.Cast
      If forceArtistsActors Then mpd.Actors = mpd.Cast
    End If
    If mdirector.Length > 2 Then
      mpd.Director = mdirector.Remove(mdirector.Length - 2, 2).ToString
      mpd.fileDirector = mpd.Director
    End If
    If mscreenwriter.Length > 2 Then
      mpd.Screenwriter = mscreenwriter.Remove(mscreenwriter.Length - 2, 2).ToString
      mpd.fileScreenwriter = mpd.Screenwriter
    End If
    If mproducer.Length > 2 Then
      mpd.Producer = mproducer.Remove(mproducer.Length - 2, 2).ToString
      mpd.fileProducer = mpd.Producer
    End If
  End Sub

  ''' <summary>
  ''' Opens a font run at output position newsub. If the current mark already has a font, it is an
  ''' enclosing run and is pushed so that endMark can resume it.
  ''' </summary>
  Friend Sub StartMark(ByRef sm As selectionMarks, smStack As Stack, f As Drawing.Font, newsub As Integer)
    If sm.selFont IsNot Nothing Then
      smStack.Push(sm)
      sm = New selectionMarks
    End If
    sm = New selectionMarks
    sm.selStart = newsub
    sm.selFont = f
  End Sub

  ''' <summary>
  ''' Closes the current run at newsub and adds it to selection, then resumes the enclosing run from
  ''' the stack, or a blank mark with no font if the stack is empty. Runs enter the collection when
  ''' they close, so an inner run precedes its outer one:
  ''' "&lt;b&gt;a&lt;i&gt;b&lt;/i&gt;c&lt;/b&gt;" adds italic [1,2) and then bold [0,3), and the
  ''' bold, applied later, covers the italic.
  ''' </summary>
  Friend Sub endMark(selection As Collection, ByRef sm As selectionMarks, smStack As Stack, newsub As Integer)
    sm.selEnd = newsub
    selection.Add(sm)
    If smStack.Count > 0 Then
      sm = DirectCast(smStack.Pop(), selectionMarks)
    Else
      sm = New selectionMarks
    End If
  End Sub

  ''' <summary>
  ''' Both passes copy from ch into dch with e as the write index. Tag positions are taken from e,
  ''' so every run indexes the output text, not the input.
  ''' </summary>
  Friend Sub DecodeTags(rtb As RichTextBox)
    Dim selection As New Collection
    Dim sm As selectionMarks
    Dim ch() As Char
    Dim dch() As Char = Nothing
    Dim b, e, k, C As Integer
    Dim smStack As New Stack
    Dim tag As String
    Try
      If rtb.Text = "" Then Exit Sub
      ' The first mark spans the whole text with rfont and is added first, so it is applied first
      ' as the base font and the tag runs override it. It also stays in sm, so the first opening
      ' tag pushes it to the bottom of the stack.
      If rtb.Text.Length Then
        sm.selStart = 0
        sm.selEnd = rtb.Text.Length
        sm.selFont = rfont
        selection.Add(sm)
      Else
        Exit Sub
      End If

      ' filter &quot; and &amp
      ch = rtb.Text.ToCharArray
      ' Entities are decoded before tags are parsed, so an encoded "&lt;b&gt;" becomes a real bold
      ' tag in the second pass. dch is as long as the input, and no step writes more characters
      ' than it reads ("&lt;" gives 1, "<br>" gives CR LF), so e never runs past it.
      Array.Resize(dch, ch.Length)
      For b = 0 To ch.Length - 1
        If ch(b) = "&"c Then
          ' Scans to the first ";" after the "&", however far away it is. If there is none, the
          ' loop ends with k equal to ch.Length, and the check below copies the "&" as it is.
          For k = b To ch.Length - 1
            If ch(k) = ";"c Then
              ' Indexes rtb.Text directly, which matches ch in this pass. For "a &amp; b", "&" is
              ' at 2 and ";" at 6, so the tag is "amp", a single "&" is written and b jumps to 6,
              ' giving "a & b".
              tag = rtb.Text.Substring(b + 1, k - b - 1)
              ' Option Compare Text makes these matches, and the tag names below,
              ' case-insensitive, so "&AMP;" and "<B>" are decoded too.
              Select Case tag
                Case "quot", "rdquo", "ldquo"
                  dch(e) = """"c
                Case "lsquo", "rsquo"
                  dch(e) = "'"c
                Case "ndash"
                  dch(e) = "-"c
                Case "lt"
                  dch(e) = "<"c
                Case "gt"
                  dch(e) = ">"c
                Case "reg"
                  dch(e) = "®"
                Case "amp"
                  dch(e) = "&"c
                ' An unknown name writes only the "&" and resets k to b, so scanning resumes at
                ' the next character and the rest, ";" included, is copied unchanged.
                Case Else
                  dch(e) = ch(b) : k = b
              End Select
              e += 1
              b = k
              Exit For
            End If
          Next
          If k = ch.Length Then
            dch(e) = ch(b)
            e += 1
          End If
        Else
          dch(e) = ch(b)
          e += 1
        End If
      Next
      ' The decoded characters go back into ch, shortened to e, and dch is cleared so that the tag
      ' pass can write from index 0 again.
      Array.Resize(ch, e)
      For b = 0 To ch.Length - 1
        ch(b) = dch(b)
      Next
      Array.Clear(dch, 0, dch.Length)

      e = 0
      For b = 0 To ch.Length - 1
        If ch(b) = "<"c Then
          ' A "<" is tried against each later ">" in turn. A known tag exits at its own ">". An
          ' unknown one keeps scanning, but every longer candidate contains a ">", so none can
          ' match; k reaches ch.Length, and the "<" and the rest of the tag are copied literally.
          For k = b To ch.Length - 1
            If ch(k) = ">" Then
              tag = New String(ch, b + 1, k - b - 1)
              Select Case tag
                Case "b"
                  ' Opening and closing tags emit no characters; they only record e. In
                  ' "x<b>yz</b>", bold opens at 1 and closes at 3, so "yz" is bold.
                  StartMark(sm, smStack, bfont, e)
                  b = k
                  Exit For
                Case "/b"
                  endMark(selection, sm, smStack, e)
                  b = k
                  Exit For
                ' br, "br/", "br /", p and /p all emit CR LF, so a paragraph gives a line break
                ' both before and after its text.
                Case "br"
                  dch(e) = vbCr : e += 1
                  dch(e) = vbLf : e += 1
                  b = k
                  Exit For
                Case "br/", "br /"
                  dch(e) = vbCr : e += 1
                  dch(e) = vbLf : e += 1
                  b = k
                  Exit For
                Case "p"
                  dch(e) = vbCr : e += 1
                  dch(e) = vbLf : e += 1
                  b = k
                  Exit For
                Case "/p"
                  dch(e) = vbCr : e += 1
                  dch(e) = vbLf : e += 1
                  b = k
                  Exit For
                Case "i"
                  StartMark(sm, smStack, ifont, e)
                  b = k
                  Exit For
                Case "/i"
                  endMark(selection, sm, smStack, e)
                  b = k
                  Exit For
                Case "em"
                  ' em uses bfont, the same font as b, not ifont.
                  StartMark(sm, smStack, bfont, e)
                  b = k
                  Exit For
                Case "/em"
                  endMark(selection, sm, smStack, e)
                  b = k
                  Exit For
                Case "l"
                  StartMark(sm, smStack, lfont, e)
                  b = k
                  Exit For
                Case "/l"
                  endMark(selection, sm, smStack, e)
                  b = k
                  Exit For
              End Select
            End If
          Next
          If k = ch.Length Then
            dch(e) = ch(b)
            e += 1
          End If
        Else
          dch(e) = ch(b)
          e += 1
        End If
      Next

      ' The text is replaced first so that run offsets refer to the new text; marks are then
      ' applied in collection order, and later ones win where they overlap.
      rtb.Text = New String(dch, 0, e)
      For Each sm In selection
        rtb.SelectionStart = sm.selStart
        rtb.SelectionLength = sm.selEnd - sm.selStart
        rtb.SelectionFont = sm.selFont
      Next
    Catch ex As Exception
      ' The message and stack trace are logged; if the failure came while fonts were being
      ' applied, the box keeps the new text with only some runs formatted.
      LogError(My.Resources.LA_Strings.LA_String95 & ex.Message & My.Resources.LA_Strings.LA_String96 & ex.StackTrace)
    End Try
  End Sub

  ''' <summary>
  ''' The flags are applied in a fixed order, and later steps read values that earlier ones changed.
  ''' Cast takes Actors before the show name replaces Actors. TVSeriesDescription gets
  ''' ShortDescription before forceLongToShort overwrites it. A comment taken from tbComment is
  ''' replaced by the description steps further down. Moving a block therefore changes results.
  ''' </summary>
  Friend Sub HandleForcesAndLinks(mpd As MP4Data)
    ' link Description and LongDescription
    If Global.MetaX.linkShortToLong Then
      ' Only one direction runs: an empty short takes the long; otherwise an empty long takes the
      ' short; when both are filled, neither changes.
      If mpd.ShortDescription = "" Then mpd.ShortDescription = mpd.LongDescription Else _
        If mpd.LongDescription = "" Then mpd.LongDescription = mpd.ShortDescription
    End If

    ' Force ShortDescription into iTunes TVSeriesDescription
    If Global.MetaX.forceShortToTVSeriesDesc Then mpd.TVSeriesDescription = mpd.ShortDescription

    ' force Actors into Cast
    If (Global.MetaX.forceArtistsActors) Then mpd.Cast = mpd.Actors

    ' forceShownameToArtist
    If (Global.MetaX.forceShownameToArtist AndAlso mpd.Kind = "TV Show") Then mpd.Actors = mpd.TVShow

    ' force short to comment
    If (Global.MetaX.forceShortToComment) Then mpd.Comment = theForm.tbComment.Text Else _
      If (Global.MetaX.forceLongToComment) Then mpd.Comment = theForm.tbComment.Text
    ' forceLongToShort
    If (Global.MetaX.forceLongToShort = True) Then mpd.ShortDescription = mpd.LongDescription

    ' TVEpisode -1 is skipped. Values above 255 do not fit the byte track index, so only a status
    ' message is logged and Tracks stays as it was.
    If Global.MetaX.forceEpisodeTrack AndAlso mpd.TVEpisode <> -1 Then
      If mpd.TVEpisode > 255 Then
        LogStatus(My.Resources.LA_Strings.LA_String206)
      Else
        mpd.Tracks.index = CByte(mpd.TVEpisode)
        ' Each forced value written here sets its toggle at the same time, as the sort name, disks
        ' and keyword below do.
        mpd.TracksToggle = True
      End If
    End If

    ' forceLongToComment
    If (Global.MetaX.forceLongToComment = True) Then
      ' This replaces the tbComment text copied above under the same flags, so the comment ends as
      ' the long description, or as the short one when only forceShortToComment is set.
      mpd.Comment = mpd.LongDescription
    ElseIf (Global.MetaX.forceShortToComment) Then
      mpd.Comment = mpd.ShortDescription
    End If

    Dim td As MP4V2Wrapper.trackDisk
    ' linkTVEpisodeToSortTitle
    If Global.MetaX.linkTVEpisodeToSortTitle AndAlso mpd.Kind = "TV Show" Then
      ' Show "Show", season 2, episode 5 gives "Show S02E05"; "0#" pads to at least two digits.
      ' For TV shows, this branch wins over forceTitleToSortTitle.
      mpd.SortName = mpd.TVShow & " S" & mpd.TVSeason.ToString("0#") & "E" & mpd.TVEpisode.ToString("0#")
      mpd.SortNameToggle = True
    ElseIf (Global.MetaX.forceTitleToSortTitle) Then
      mpd.SortName = mpd.NameFromFormat("Title")
      mpd.SortNameToggle = True
    End If

    ' forceLongToComment
    If (Global.MetaX.forceLongToComment = True) Then mpd.Comment = mpd.LongDescription

    ' forceSeasonToDisc
    If (Global.MetaX.forceSeasonToDisc = True) Then
      ' The season number fills both index and total, so season 3 becomes disc 3 of 3.
      td.index = CShort(mpd.TVSeason)
      td.total = CShort(mpd.TVSeason)
      mpd.Disks = td
      mpd.DisksToggle = True
    End If

    ' tvEpisodeNameToTitle
    If Global.MetaX.forceEpNameToTitle AndAlso mpd.Kind = "TV Show" Then
      mpd.Title = mpd.TVEpisodeID
    End If
    ' tvEpisodeNameToShort
    If Global.MetaX.forceTVEpNameToShort AndAlso mpd.Kind = "TV Show" Then
      ' This runs after the comment steps, so a comment copied from ShortDescription keeps the
      ' value from before this replacement.
      mpd.ShortDescription = mpd.TVEpisodeID
    End If

    ' save categoryID as keyword
    If catIDtoKeyword Then
      ' Any existing keyword is replaced by the CNID as text.
      mpd.Keyword = mpd.CNID.ToString
      mpd.KeywordToggle = True
    End If
  End Sub

  ''' <summary>
  ''' Only disables controls. EnableAllFields turns these back on, except tsbGrabber, which it never
  ''' touches, and the IMDB ID pair, which it always disables.
  ''' </summary>
  Friend Sub DisableAVIFields()
    ' tabGeneric
    theForm.tsbGrabber.Enabled = False
    theForm.tbShortDescription.Enabled = False
    theForm.tbLongDescription.Enabled = False
    theForm.pbCover.Enabled = False
    theForm.tbCoverSize.Enabled = False
    theForm.tbDirector.Enabled = False
    theForm.tbShow.Enabled = False
    theForm.tbTVNetwork.Enabled = False
    theForm.tbAlbum.Enabled = False
    theForm.tbAlbumArtist.Enabled = False
    theForm.tbCategory.Enabled = False
    theForm.tbTrackStart.Enabled = False
    theForm.tbTrackEnd.Enabled = False
    theForm.tbDiskStart.Enabled = False
    theForm.tbDiskEnd.Enabled = False
    theForm.tbGrouping.Enabled = False
    theForm.srStars.Enabled = False
    theForm.cmbAdvisory.Enabled = False
    theForm.cmbPodcast.Enabled = False
    theForm.cmbGapless.Enabled = False
    theForm.cmbCompilation.Enabled = False
    theForm.cmbHD.Enabled = False
    theForm.tbCNID.Enabled = False
    theForm.tbIMDBID.Enabled = False
    theForm.tbTagSortName.Enabled = False
    theForm.tbTagSortArtist.Enabled = False
    theForm.tbTagSortAlbumArtist.Enabled = False
    theForm.tbTagSortAlbum.Enabled = False
    theForm.tbTagSortShow.Enabled = False

    ' cbGeneric
    theForm.cbShortDescription.Enabled = False
    theForm.cbLongDescription.Enabled = False
    theForm.cbCover.Enabled = False
    theForm.cbKind.Enabled = False
    theForm.cbDirector.Enabled = False
    theForm.cbShow.Enabled = False
    theForm.cbSeason.Enabled = False
    theForm.cbEpisode.Enabled = False
    theForm.cbEpisodeID.Enabled = False
    theForm.cbTVNetwork.Enabled = False
    theForm.cbAlbum.Enabled = False
    theForm.cbAlbumArtist.Enabled = False
    theForm.cbCategory.Enabled = False
    theForm.cbGrouping.Enabled = False
    theForm.cbAdvisory.Enabled = False
    theForm.cbPodcast.Enabled = False
    theForm.cbGapless.Enabled = False
    theForm.cbCompilation.Enabled = False
    theForm.cbDisk.Enabled = False
    theForm.cbTrack.Enabled = False
    theForm.cbChapters.Enabled = False
    theForm.cbHD.Enabled = False
    theForm.cbCNID.Enabled = False
    theForm.cbIMDBID.Enabled = False
    theForm.cbTagSortName.Enabled = False
    theForm.cbTagSortArtist.Enabled = False
    theForm.cbTagSortAlbumArtist.Enabled = False
    theForm.cbTagSortShow.Enabled = False

    ' chapters
    theForm.dgvChapters.Enabled = False
    theForm.btnResize.Enabled = False
    theForm.btnDelete.Enabled = False
    theForm.btnEnlarge.Enabled = False
    theForm.btnOpenArt.Enabled = False
    theForm.btnChapDelete.Enabled = False
    theForm.btnChapMerge.Enabled = False
    theForm.btnChapReset.Enabled = False
    theForm.btnChapSplit.Enabled = False
  End Sub

  ''' <summary>
  ''' Same pattern as DisableAVIFields with a different set of controls; tsbGrabber is again left
  ''' off by EnableAllFields.
  ''' </summary>
  Friend Sub DisableMKVFields()
    theForm.tsbGrabber.Enabled = False
    theForm.tbCast.Enabled = False
    theForm.tbCategory.Enabled = False
    theForm.tbTVNetwork.Enabled = False
    theForm.tbTrackEnd.Enabled = False
    theForm.tbDiskStart.Enabled = False
    theForm.tbDiskEnd.Enabled = False
    theForm.cmbAdvisory.Enabled = False
    theForm.cmbPodcast.Enabled = False
    theForm.cmbGapless.Enabled = False
    theForm.cmbCompilation.Enabled = False
    theForm.srStars.Enabled = False
    theForm.cmbHD.Enabled = False
    theForm.tbCNID.Enabled = False
    theForm.cbCNID.Enabled = False
    theForm.tbTagSortArtist.Enabled = False
    theForm.tbTagSortAlbumArtist.Enabled = False
    theForm.tbTagSortAlbum.Enabled = False
    theForm.tbTagSortShow.Enabled = False
    theForm.cbCast.Enabled = False
    theForm.cbEpisode.Enabled = False
    theForm.cbTVNetwork.Enabled = False
    theForm.tbSeriesDescription.Enabled = False
    theForm.cbCategory.Enabled = False
    theForm.cbTrack.Enabled = False
    theForm.cbDisk.Enabled = False
    theForm.cbAdvisory.Enabled = False
    theForm.cbPodcast.Enabled = False
    theForm.cbGapless.Enabled = False
    theForm.cbCompilation.Enabled = False
  End Sub

  ''' <summary>
  ''' Same pattern for WMV input; this set also disables Studio, Comment, Keyword and the episode ID
  ''' fields.
  ''' </summary>
  Friend Sub DisableWMVFields()
    theForm.tsbGrabber.Enabled = False
    theForm.tbCast.Enabled = False
    theForm.tbStudio.Enabled = False
    theForm.tbComment.Enabled = False
    theForm.tbKeyword.Enabled = False
    theForm.tbShortDescription.Enabled = False
    theForm.tbShow.Enabled = False
    theForm.tbSeriesDescription.Enabled = False
    theForm.tbEpisodeID.Enabled = False
    theForm.tbTVNetwork.Enabled = False
    theForm.tbTrackStart.Enabled = False
    theForm.tbTrackEnd.Enabled = False
    theForm.tbDiskStart.Enabled = False
    theForm.tbDiskEnd.Enabled = False
    theForm.tbGrouping.Enabled = False
    theForm.cmbAdvisory.Enabled = False
    theForm.cmbPodcast.Enabled = False
    theForm.cmbGapless.Enabled = False
    theForm.cmbCompilation.Enabled = False
    theForm.tbAlbum.Enabled = False
    theForm.tbAlbumArtist.Enabled = False
    theForm.cmbHD.Enabled = False
    theForm.tbTagSortArtist.Enabled = False
    theForm.tbTagSortAlbumArtist.Enabled = False
    theForm.tbTagSortAlbum.Enabled = False
    theForm.tbTagSortShow.Enabled = False
    theForm.cbCast.Enabled = False
    theForm.cbStudio.Enabled = False
    theForm.cbComment.Enabled = False
    theForm.cbKeyword.Enabled = False
    theForm.cbShortDescription.Enabled = False
    theForm.cbShow.Enabled = False
    theForm.cbSeason.Enabled = False
    theForm.cbEpisode.Enabled = False
    theForm.cbEpisodeID.Enabled = False
    theForm.cbTVNetwork.Enabled = False
    theForm.cbTrack.Enabled = False
    theForm.cbDisk.Enabled = False
    theForm.cbGrouping.Enabled = False
    theForm.cbAdvisory.Enabled = False
    theForm.cbPodcast.Enabled = False
    theForm.cbGapless.Enabled = False
    theForm.cbCompilation.Enabled = False
    theForm.cbAlbum.Enabled = False
    theForm.cbAlbumArtist.Enabled = False
    theForm.cbHD.Enabled = False
    theForm.cbTagSortArtist.Enabled = False
    theForm.cbTagSortAlbumArtist.Enabled = False
    theForm.cbTagSortShow.Enabled = False
  End Sub

  ''' <summary>
  ''' Sets Enabled to b on every listed control, so passing False disables them all.
  ''' </summary>
  Friend Sub EnableAllFields(Optional b As Boolean = True)
    ' tabGeneric
    theForm.tbMovieName.Enabled = b
    theForm.lbGenre.Enabled = b
    theForm.tbTitle.Enabled = b
    theForm.tbActors.Enabled = b
    theForm.tbStudio.Enabled = b
    theForm.tbEncodedBy.Enabled = b
    theForm.tbEncoding.Enabled = b
    theForm.tbComment.Enabled = b
    theForm.tbKeyword.Enabled = b
    theForm.cmbRating.Enabled = b
    theForm.srStars.Enabled = b
    theForm.srStars.Enabled = b
    theForm.tbDate.Enabled = b
    theForm.tbProducer.Enabled = b
    theForm.tbScreenWriter.Enabled = b
    theForm.tbCopyright.Enabled = b
    theForm.tbShortDescription.Enabled = b
    theForm.tbLongDescription.Enabled = b
    theForm.pbCover.Enabled = b
    theForm.tbCoverSize.Enabled = b
    theForm.cmbKind.Enabled = b
    theForm.tbDirector.Enabled = b
    theForm.tbCast.Enabled = b
    theForm.tbShow.Enabled = b
    theForm.tbSeason.Enabled = b
    theForm.tbSeriesDescription.Enabled = b
    theForm.tbEpisode.Enabled = b
    theForm.tbEpisodeID.Enabled = b
    theForm.tbTVNetwork.Enabled = b
    theForm.tbCategory.Enabled = b
    theForm.tbTrackStart.Enabled = b
    theForm.tbTrackEnd.Enabled = b
    theForm.tbDiskStart.Enabled = b
    theForm.tbDiskEnd.Enabled = b
    theForm.tbGrouping.Enabled = b
    theForm.tbAlbum.Enabled = b
    theForm.tbAlbumArtist.Enabled = b
    theForm.cmbAdvisory.Enabled = b
    theForm.cmbPodcast.Enabled = b
    theForm.cmbGapless.Enabled = b
    theForm.cmbCompilation.Enabled = b
    theForm.cmbHD.Enabled = b
    theForm.tbCNID.Enabled = b
    theForm.tbTagSortName.Enabled = b
    theForm.tbTagSortArtist.Enabled = b
    theForm.tbTagSortAlbumArtist.Enabled = b
    theForm.tbTagSortAlbum.Enabled = b
    theForm.tbTagSortShow.Enabled = b
    ' cbGeneric
    theForm.cbShortDescription.Enabled = b
    theForm.cbLongDescription.Enabled = b
    theForm.cbCover.Enabled = b
    theForm.cbKind.Enabled = b
    theForm.cbStars.Enabled = b
    theForm.cbDirector.Enabled = b
    theForm.cbShow.Enabled = b
    theForm.cbSeason.Enabled = b
    theForm.cbEpisode.Enabled = b
    theForm.cbEpisodeID.Enabled = b
    theForm.cbTVNetwork.Enabled = b
    theForm.cbAlbum.Enabled = b
    theForm.cbAlbumArtist.Enabled = b
    theForm.cbCategory.Enabled = b
    theForm.cbGrouping.Enabled = b
    theForm.cbAdvisory.Enabled = b
    theForm.cbPodcast.Enabled = b
    theForm.cbGapless.Enabled = b
    theForm.cbCompilation.Enabled = b
    theForm.cbDisk.Enabled = b
    theForm.cbTrack.Enabled = b
    theForm.cbChapters.Enabled = b
    theForm.cbHD.Enabled = b
    theForm.cbCNID.Enabled = b
    theForm.cbTagSortName.Enabled = b
    theForm.cbTagSortArtist.Enabled = b
    theForm.cbTagSortAlbumArtist.Enabled = b
    theForm.cbTagSortShow.Enabled = b
    theForm.cbStudio.Enabled = b
    theForm.cbComment.Enabled = b
    theForm.cbCast.Enabled = b
    theForm.cbKeyword.Enabled = b

    ' chapters
    theForm.dgvChapters.Enabled = b
    theForm.btnClear.Enabled = b
    theForm.btnResize.Enabled = b
    theForm.btnDelete.Enabled = b
    theForm.btnEnlarge.Enabled = b
    theForm.btnAlternateCovers.Enabled = b
    theForm.btnSaveCoverAsFile.Enabled = b
    theForm.btnOpenArt.Enabled = b
    theForm.btnChapDelete.Enabled = b
    theForm.btnChapSplit.Enabled = b
    theForm.btnChapMerge.Enabled = b
    theForm.btnChapReset.Enabled = b
    theForm.btnChapterDB.Enabled = b
    theForm.btnChapterXML.Enabled = b
    theForm.btnChapterExport.Enabled = b
    theForm.btnChapTitles.Enabled = b
    theForm.btnChapEvenLen.Enabled = b
    theForm.btnChapFixedLen.Enabled = b
    theForm.btnOGG.Enabled = b
    theForm.btnCG.Enabled = b
    theForm.btnMetaX.Enabled = b
    ' These two end disabled whatever b is.
    theForm.tbIMDBID.Enabled = False
    theForm.cbIMDBID.Enabled = False
  End Sub

  ''' <summary>
  ''' If called off the UI thread, the method invokes itself on it and returns that result. No
  ''' selection returns Nothing. With several items, the arrays are compared by reference, so only
  ''' items sharing one array instance count as equal; any difference returns defaultCoverBytes.
  ''' </summary>
  Friend Function GetiTunesCoverArtFromQueue() As Byte()
    If theForm.InvokeRequired Then
      Dim d As New GetiTunesCoverArtFromQueueCallback(AddressOf GetiTunesCoverArtFromQueue)
      Return DirectCast(theForm.Invoke(d, New Object() {}), Byte())
    Else
      If theForm.lvQueue.SelectedItems.Count = 0 Then Return Nothing
      If theForm.lvQueue.SelectedItems.Count > 1 Then
        For b As Integer = 1 To theForm.lvQueue.SelectedItems.Count - 1
          If DirectCast(theForm.lvQueue.SelectedItems.Item(0).Tag, MP4Data).iTunesCoverArt IsNot DirectCast(theForm.lvQueue.SelectedItems.Item(b).Tag, MP4Data).iTunesCoverArt Then
            Return defaultCoverBytes
          End If
        Next
        Return DirectCast(theForm.lvQueue.SelectedItems.Item(0).Tag, MP4Data).iTunesCoverArt
      Else
        Return DirectCast(theForm.lvQueue.SelectedItems.Item(0).Tag, MP4Data).iTunesCoverArt
      End If
    End If
  End Function

  ' queue and selected items handling
  Friend Function GetiTunesCoverArtURLFromQueue() As String
    ' Same flow as the cover art lookup, but both an empty selection and mixed URLs return "".
    If theForm.InvokeRequired Then
      Dim d As New GetiTunesCoverArtURLFromQueueCallback(AddressOf GetiTunesCoverArtURLFromQueue)
      Return theForm.Invoke(d, New Object() {})
    Else
      If theForm.lvQueue.SelectedItems.Count = 0 Then Return ""
      If theForm.lvQueue.SelectedItems.Count > 1 Then
        For b As Integer = 1 To theForm.lvQueue.SelectedItems.Count - 1
          ' URLs are compared by value, so differing URLs return "".
          If Not String.Equals(DirectCast(theForm.lvQueue.SelectedItems.Item(0).Tag, MP4Data).iTunesCoverArtURL, DirectCast(theForm.lvQueue.SelectedItems.Item(b).Tag, MP4Data).iTunesCoverArtURL) Then
            Return ""
          End If
        Next
        Return DirectCast(theForm.lvQueue.SelectedItems.Item(0).Tag, MP4Data).iTunesCoverArtURL
      Else
        Return DirectCast(theForm.lvQueue.SelectedItems.Item(0).Tag, MP4Data).iTunesCoverArtURL
      End If
    End If
  End Function

  ''' <summary>
  ''' Writes url to every selected item. The empty-url check runs only before marshaling, so an
  ''' empty url from another thread is dropped, while a call made on the UI thread still writes it.
  ''' </summary>
  Friend Sub SetiTunesCoverArtURLToQueue(url As String)
    If theForm.InvokeRequired Then
      If url = "" Then Exit Sub
      Dim d As New SetiTunesCoverArtURLToQueueCallback(AddressOf SetiTunesCoverArtURLToQueue)
      theForm.Invoke(d, New Object() {url})
    Else
      If theForm.lvQueue.SelectedItems.Count = 0 Then Exit Sub
      If theForm.lvQueue.SelectedItems.Count > 1 Then
        For b As Integer = 0 To theForm.lvQueue.SelectedItems.Count - 1
          DirectCast(theForm.lvQueue.SelectedItems.Item(b).Tag, MP4Data).iTunesCoverArtURL = url
        Next
      Else
        DirectCast(theForm.lvQueue.SelectedItems.Item(0).Tag, MP4Data).iTunesCoverArtURL = url
      End If
    End If
  End Sub

End Module
