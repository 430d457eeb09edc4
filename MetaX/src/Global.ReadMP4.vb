' Reads an MP4 file's tags, chapters and cover art through the MP4V2Wrapper native calls into an
' MP4Data record, and provides the text, rating and file helpers that reading and saving rely on.
' ReadMP4 opens a handle, fetches a tag structure, decides the Kind (from the file, the default
' type, filename parsing or a user prompt), then copies each tag across, closing the handle and
' freeing the tags on its return paths. Module settings such as stripInfo, dontReadData and
' camelCase steer every step, and failures in optimizing or reading cover art may set the shared
' killSwitch flag. Option Compare Text makes every "=" and "<>" string comparison below
' case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports System.Text
Imports System.Web.HttpUtility
Imports Microsoft.VisualBasic


Partial Module [Global]

#Region "DataTypes"


#End Region


    Friend Function ReadMP4(ByVal s As String, ByRef canceled As Boolean) As MP4Data


        Dim newMpd As New MP4Data
        Dim t As MP4V2Wrapper.VBMP4Tags
        t = New MP4V2Wrapper.VBMP4Tags
        Dim h As IntPtr
        Dim tagPtr As IntPtr
        Dim tagValue As String = ""
        Dim chp() As MP4V2Wrapper.VBChapterData

        Dim frameWidth As Integer
        Dim c As Integer


        ' -1 marks season, episode and star rating as unset; StarRatingToStar passes -1 through
        ' unchanged, so an absent rating stays -1.
        newMpd.TVSeason = -1
        newMpd.TVEpisode = -1
        newMpd.StarRating = -1


        Try
            If enableDebug Then
                MP4V2Wrapper.MP4LogSetLevel(MP4DebugLevel, SafeUTF8GetBytes(logFileDirectory.Replace("\", "\\") & "mp4.log"))
            End If
            ' A zero handle means the file could not be opened; nothing has been allocated yet, so
            ' returning without cleanup is enough.
            h = MP4V2Wrapper.MP4Read(SafeUTF8GetBytes(s))
            If h = IntPtr.Zero Then
                LogError(s & My.Resources.LA_Strings.LA_String211)
                Return Nothing
            End If
        Catch ex As Exception
            MsgBox(My.Resources.LA_Strings.LA_String153 & ex.Message)
            MP4V2Wrapper.MP4Close(h)
            Return Nothing
        End Try

        If Not dontReadData Then
            Try
                If enableDebug Then
                    If MP4V2Wrapper.VBMP4SetDebugLevel(1, logFileDirectory & "wrapper.log") = 0 Then
                        LogError(My.Resources.LA_Strings.LA_String212)
                    End If
                End If
                ' Tags are fetched only in a full read; with dontReadData the structure stays
                ' empty and is never freed.
                tagPtr = MP4V2Wrapper.VBMP4TagsAlloc
                MP4V2Wrapper.VBMP4TagsFetch(t, h)
            Catch ex As Exception
                MsgBox(My.Resources.LA_Strings.LA_String153 & ex.Message)
                MP4V2Wrapper.MP4Close(h)
                Return Nothing
            End Try
        Else
            ' With no tags fetched, the season and episode are forced to -1 so the copies into
            ' newMpd below carry the unset marker.
            t.tvEpisode = -1
            t.tvSeason = -1
        End If

        ' The wrapper reports a failed read through this title text. Tags are freed only if they
        ' were fetched, and the handle is always closed here.
        If t.name = "Error reading file" Then
            If Not dontReadData Then MP4V2Wrapper.VBMP4TagsFree(t)
            MP4V2Wrapper.MP4Close(h)
            Return Nothing
        End If

        newMpd.Filename = s.Trim

        ' Blanking the kind as well as the name lets the Kind be decided again from the filename,
        ' and keeps the later re-read of t.kind from overriding it.
        If ignoreTitleInFile Then
            t.name = ""
            t.kind = ""
        End If


        ' Tells ParseMovie whether the title came from the file's tag rather than from the
        ' filename.
        Dim NameRetrievedFromTitle As Boolean = False

        If t.name <> "" Then
            NameRetrievedFromTitle = True
        End If

        newMpd.Kind = t.kind

        If newMpd.Kind <> "" Then
            LogStatus("The Kind was already set to " & newMpd.Kind & " in the file, if it's a TV Show, this will break parsing out the data from the filename.")
        End If


        newMpd.TVEpisode = t.tvEpisode
        newMpd.TVSeason = t.tvSeason

        ' A title from the tag is passed through UnicodeToUTF8, while a title built from the
        ' filename is used as it is.
        If t.name <> "" Then
            If stripInfo Then
                newMpd.Title = UnicodeToUTF8(getStrippedTitle(t.name.Trim))
            Else
                newMpd.Title = UnicodeToUTF8(t.name.Trim)
            End If

        Else
            If stripInfo Then
                newMpd.Title = getStrippedTitle(titleFromFileName(newMpd.Filename))
            Else
                newMpd.Title = titleFromFileName(newMpd.Filename)

            End If
        End If

        If enableDebug AndAlso thisDefaultFileType <> "Prompt" Then
            LogStatus("Default type set to " & thisDefaultFileType)
        End If

        ' A Kind that is still empty under the resource-defined default type is guessed: first as
        ' a TV episode, then as a movie. Failing both, auto-tagging assumes "Movie", and otherwise
        ' CheckKind asks the user; a refusal or cancel frees the tags, closes the handle and
        ' returns Nothing.
        If thisDefaultFileType = My.Resources.LA_Strings.LA_String210 AndAlso newMpd.Kind = "" Then

            If ParseTVEpisode(newMpd, True) Then
                newMpd.Kind = "TV Show"
            Else
                If ParseMovie(newMpd, NameRetrievedFromTitle, False) Then
                    ' Nothing to do here
                Else
                    If inAutoTag Then
                        ' Try to make an educated guess
                        newMpd.Kind = "Movie"
                    Else
                        If Not CheckKind(newMpd, canceled) Then
                            If Not dontReadData Then MP4V2Wrapper.VBMP4TagsFree(t)
                            MP4V2Wrapper.MP4Close(h)
                            Return Nothing
                        End If
                    End If
                End If
            End If
        Else
            ' Otherwise an empty Kind takes the default type, and only "TV Show" or "Movie" are
            ' parsed further; any other Kind skips parsing.
            If newMpd.Kind = "" Then
                newMpd.Kind = thisDefaultFileType
            End If

            If newMpd.Kind = "TV Show" Then
                ParseTVEpisode(newMpd, True)
            ElseIf newMpd.Kind = "Movie" Then
                ParseMovie(newMpd, NameRetrievedFromTitle, False)
            End If
        End If


        newMpd.lock = False

        ' Chapters are read before the dontReadData exit, so even a light read gets chapter titles
        ' and the summed duration.
        chp = GetChapterData(h, newMpd)

        If Not chp Is Nothing Then
            ' Both arrays are sized to the chapter count. origChapters is then replaced by a Clone
            ' of Chapters, giving a second array taken from the values as they were read.
            ReDim Preserve newMpd.Chapters(chp.Length - 1)
            ReDim Preserve newMpd.origChapters(chp.Length - 1)
            c = 0
            For Each chp1 As MP4V2Wrapper.VBChapterData In chp
                newMpd.Chapters(c).number = chp1.number
                newMpd.Chapters(c).title = UnicodeToUTF8(chp1.title)
                newMpd.Chapters(c).duration = chp1.duration
                ' duration accumulates across chapters, e.g. chapters of 300 and 450 add 750 to
                ' newMpd.duration.
                newMpd.duration += chp1.duration
                c += 1
            Next
            newMpd.origChapters = DirectCast(newMpd.Chapters.Clone(), chapterData())
            MP4V2Wrapper.VBMP4FreeChapterData()

        End If


        ' A light read stops here with Kind, Title and chapters filled; only the handle needs
        ' closing because no tags were fetched.
        If dontReadData Then
            Try
                MP4V2Wrapper.MP4Close(h)
            Catch ex As Exception
                LogError(My.Resources.LA_Strings.LA_String214 & s)
            End Try
            Return newMpd
        End If

        If t.artist IsNot Nothing Then
            newMpd.Actors = UnicodeToUTF8(t.artist)
            If forceArtistsActors Then
                newMpd.Cast = newMpd.Actors
            End If
        End If

        If t.albumArtist IsNot Nothing Then
            newMpd.albumArtist = UnicodeToUTF8(t.albumArtist)
        End If

        If t.album IsNot Nothing Then
            newMpd.album = UnicodeToUTF8(t.album)
        End If

        If t.sortAlbum IsNot Nothing Then
            newMpd.SortAlbum = UnicodeToUTF8(t.sortAlbum)
        End If

        If t.sortAlbumArtist IsNot Nothing Then
            newMpd.SortAlbumArtist = UnicodeToUTF8(t.sortAlbumArtist)
        End If

        If t.releaseDate IsNot Nothing Then
            newMpd.MovieDate = UnicodeToUTF8(t.releaseDate)
        End If

        ' The rating comes from the "WM/SharedUserRating" Xtra atom as a raw number, which
        ' StarRatingToStar maps to a star index.
        newMpd.StarRating = MP4V2Wrapper.VBMP4XtraFetchInt("WM/SharedUserRating", h)
        newMpd.StarRating = StarRatingToStar(newMpd.StarRating)


        If GetTagOrXtra(h, t.genre, "WM/Genre", tagValue) Then
            newMpd.Genre = UnicodeToUTF8(tagValue)
        End If

        If t.description IsNot Nothing Then
            newMpd.ShortDescription = UnicodeToUTF8(t.description)
        End If


        If GetTagOrXtra(h, t.contentRating, "WM/ParentalRating", tagValue) Then
            ' A value containing "|" is in atom form and is mapped through the rating list to its
            ' display text; any other value is stored raw, without UnicodeToUTF8.
            If tagValue.Contains("|") Then
                newMpd.Rating = atomRatingToKnownRating(UnicodeToUTF8(tagValue)).displayString
            Else
                newMpd.Rating = tagValue
            End If
        End If

        If t.longDescription IsNot Nothing Then
            newMpd.LongDescription = UnicodeToUTF8(t.longDescription)
        End If

        ' &HFF leaves CNID at its default instead of copying the tag.
        If t.ContentID <> &HFF Then
            newMpd.CNID = t.ContentID
        End If

        ' When the tag's HD value is &HFF or 0, the flag is derived from the first video track's
        ' width: below frameWidth720p gives 0, below frameWidth1280p gives 1, anything else gives
        ' 2. A width of 0 from a failed lookup falls into the lowest band whenever frameWidth720p
        ' is positive.
        If t.HD <> &HFF AndAlso t.HD <> 0 Then
            newMpd.HD = t.HD
        Else
            Dim trackid2 As UInt32 = MP4V2Wrapper.MP4FindTrackId(h, 0, "vide", 0)
            frameWidth = MP4V2Wrapper.MP4GetTrackVideoWidth(h, trackid2)
            If frameWidth = 0 Then
                LogStatus("Could not get frame width to auto-set HD")
            End If
            If frameWidth < frameWidth720p Then ' SD
                newMpd.HD = 0
            ElseIf frameWidth < frameWidth1280p Then
                newMpd.HD = 1
            Else
                newMpd.HD = 2
            End If
        End If


        If t.kind <> "" Then
            newMpd.Kind = UnicodeToUTF8(t.kind)
        End If

        ' These tag values override any show, season or episode that ParseTVEpisode took from the
        ' filename above, so the file's own tags win.
        If t.tvShow <> "" Then
            newMpd.TVShow = UnicodeToUTF8(t.tvShow)
        End If

        If t.tvSeason <> -1 Then
            newMpd.TVSeason = t.tvSeason
        End If

        If t.tvEpisodeID <> "" Then
            newMpd.TVEpisodeID = UnicodeToUTF8(t.tvEpisodeID)
        End If

        If t.tvEpisode <> -1 Then
            newMpd.TVEpisode = t.tvEpisode
        End If

        If t.tvNetwork IsNot Nothing Then
            newMpd.TVNetwork = UnicodeToUTF8(t.tvNetwork)
        End If

        If t.SDES IsNot Nothing Then
            newMpd.TVSeriesDescription = UnicodeToUTF8(t.SDES)
        End If


        If t.sortName IsNot Nothing Then
            newMpd.SortName = UnicodeToUTF8(t.sortName)
        End If

        If t.sortArtist IsNot Nothing Then
            newMpd.SortArtist = UnicodeToUTF8(t.sortArtist)
        End If


        If t.sortAlbum IsNot Nothing Then
            newMpd.SortAlbum = UnicodeToUTF8(t.sortAlbum)
        End If

        If t.sortAlbumArtist IsNot Nothing Then
            newMpd.SortAlbumArtist = UnicodeToUTF8(t.sortAlbumArtist)
        End If

        If t.sortTVShow IsNot Nothing Then
            newMpd.SortShow = UnicodeToUTF8(t.sortTVShow)
        End If

        If t.category IsNot Nothing Then
            newMpd.Category = UnicodeToUTF8(t.category)
        End If

        If GetTagOrXtra(h, t.keywords, "WM/Category", tagValue) Then
            newMpd.Keyword = UnicodeToUTF8(tagValue)
        End If

        If GetTagOrXtra(h, t.copyright, "Copyright", tagValue) Then
            newMpd.Copyright = UnicodeToUTF8(tagValue)
        End If

        If t.grouping IsNot Nothing Then
            newMpd.Grouping = UnicodeToUTF8(t.grouping)
        End If

        If GetTagOrXtra(h, t.encodedBy, "WM/EncodingBy", tagValue) Then
            newMpd.EncodedBy = UnicodeToUTF8(tagValue)
        End If

        If t.encodingTool IsNot Nothing Then
            newMpd.EncodingTool = t.encodingTool
        End If

        If GetTagOrXtra(h, t.comment, "Description", tagValue) Then
            newMpd.Comment = UnicodeToUTF8(tagValue)
        End If


        newMpd.Tracks = t.track

        newMpd.Disks = t.disk

        ' &HFF is kept as is; any other value is halved and rounded by CByte, so 4 becomes 2.
        If t.advisory = &HFF Then
            newMpd.Advisory = &HFF
        Else
            newMpd.Advisory = CByte(t.advisory / 2.0)
        End If

        newMpd.Podcast = t.podcast

        newMpd.Gapless = t.gapless

        newMpd.Compilation = t.compilation

        ' ReadITUNAtom fills the credit fields from the MOVI text, and the following lookups pass
        ' those values to GetTagOrXtra, so this step must come first.
        If t.MOVI IsNot Nothing Then
            ReadITUNAtom(UnicodeToUTF8(t.MOVI), newMpd)
        End If

        If GetTagOrXtra(h, newMpd.Director, "WM/Director", tagValue) Then
            newMpd.Director = tagValue
        End If

        If GetTagOrXtra(h, newMpd.Producer, "WM/Producer", tagValue) Then
            newMpd.Producer = tagValue
        End If

        If GetTagOrXtra(h, newMpd.Screenwriter, "WM/Writer", tagValue) Then
            newMpd.Screenwriter = tagValue
        End If


        Try
            ' Two calls: the first, given Nothing, returns the image count; the array is sized to
            ' that count and the second call fills it.
            c = MP4V2Wrapper.VBMP4GetCoverArt(Nothing)
            If c > 0 Then
                ReDim Preserve newMpd.Cover(c - 1)
                MP4V2Wrapper.VBMP4GetCoverArt(newMpd.Cover)
            End If
        Catch ex As Exception
            ' A failure while reading cover art sets killSwitch when CheckAvailVirtualMemory
            ' reports too little memory; otherwise only a status line is logged.
            If Not CheckAvailVirtualMemory() Then
                killSwitch = True
            Else
                LogStatus(My.Resources.LA_Strings.LA_String213)
            End If
        End Try


        ' if title was empty before, set it to the filename
        If newMpd.Title = "" Then
            ' Uses the trimmed path, matching how Filename was stored.
            newMpd.Title = titleFromFileName(s.Trim)
        End If

        Try
            MP4V2Wrapper.MP4Close(h)
        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String214 & s)
        End Try

        ' Waits for regChecked to become True, polling at most 13 times at 250 ms, about 3.25
        ' seconds, before giving up and continuing.
        c = 0
        Do While Not regChecked
            Thread.Sleep(250)
            c += 1
            If c > 12 Then
                Exit Do
            End If
        Loop

        ' Reached only in a full read, so the tags fetched earlier exist and are freed after the
        ' handle is closed.
        MP4V2Wrapper.VBMP4TagsFree(t)
        Return newMpd


    End Function


    ''' <summary>
    ''' Returns the index of the first entry in ratingStarValues that is at least sv, which assumes
    ''' the entries ascend. With entries {10, 30, 50}, 25 gives 1 and 60 gives -1.
    ''' </summary>
    Friend Function StarRatingToStar(ByVal sv As Integer) As Integer
        If sv = -1 Then
            Return -1
        End If
        For s As Integer = 0 To ratingStarValues.Length() - 1
            If sv <= ratingStarValues(s) Then
                Return s
            End If
        Next

        Return -1

    End Function


    ''' <summary>
    ''' Builds a string with one ChrW character per integer; an integer outside ChrW's range raises
    ''' an exception.
    ''' </summary>
    Friend Function GetText(ByVal chrs() As Integer) As String
        Dim sb As New System.Text.StringBuilder

        For Each s As Integer In chrs
            sb.Append(ChrW(s))
        Next

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Empty or Nothing gives TimeSpan.Zero, and unparseable text gives a TimeSpan of -1 ticks, so
    ''' callers can tell the two apart.
    ''' </summary>
    Friend Function ToDuration(ByVal s As String) As TimeSpan
        If s = "" Then
            Return TimeSpan.Zero
        End If

        ' TryParse reads "a:b" as hours and minutes, so minute:second text is padded first. ":45"
        ' becomes "0:45", then "0:0:45", which is 45 seconds; "3:20" becomes "0:3:20".
        If s.Substring(0, 1) = ":" Then
            s = "0" & s
        End If

        Dim t As Integer = 0

        For Each c As Char In s.ToCharArray
            If c = ":"c Then
                t += 1
            End If
        Next
        If t = 1 Then
            s = "0:" & s
        End If


        Dim ts1 As TimeSpan

        If TimeSpan.TryParse(s, ts1) Then
            Return ts1
        Else
            Return New TimeSpan(-1)
        End If

    End Function

    ''' <summary>
    ''' Repeatedly removes the first "(" or "[" group through the first matching closer anywhere in
    ''' the string, collapsing the double space left behind. "Movie (2009) [HD]" becomes "Movie
    ''' [HD]" and then "Movie " with a trailing space. The check on stripInfo makes this a no-op
    ''' when stripping is off.
    ''' </summary>
    Friend Function getStrippedTitle(ByVal fn As String) As String

        Dim strt As Integer = 0
        Dim en As Integer
        Dim ebc As Char


        If stripInfo AndAlso fn <> "" Then


            While strt <> -1

                strt = fn.IndexOfAny("([".ToCharArray)

                If strt <> -1 Then
                    If fn.ToCharArray()(strt) = "("c Then
                        ebc = ")"c
                    Else
                        ebc = "]"c
                    End If

                    en = fn.IndexOf(ebc)
                    ' A missing closer (-1), or one that comes before the opener, ends the
                    ' stripping and returns the text as it stands.
                    If en <= strt Then
                        Return fn
                    End If

                    fn = fn.Remove(strt, en - strt + 1)
                    fn = fn.Replace("  ", " ")

                End If

            End While

        End If
        Return fn
    End Function

    ''' <summary>
    ''' Drops the first word when it matches "a" or one of two resource strings, compared
    ''' case-insensitively, so "A Beautiful Mind" becomes "Beautiful Mind". Text without a space is
    ''' returned unchanged.
    ''' </summary>
    Friend Function StripLeadingArticle(ByVal s As String) As String

        If s = "" Then
            Return s
        End If

        Dim i As Int32 = s.IndexOf(" ")
        If i <> -1 Then
            Dim firstWord As String = s.Substring(0, i)
            If firstWord = "a" OrElse firstWord = My.Resources.LA_Strings.LA_String216 OrElse firstWord = My.Resources.LA_Strings.LA_String217 Then
                Return s.Substring(i + 1)
            End If
        End If
        Return s
    End Function


    Friend Function titleFromFileName(ByVal s As String) As String
        Dim j As Int32 = s.LastIndexOfAny({"\"c, "/"c})
        ' Takes the text between the last path separator and the last dot. The path needs an
        ' extension after the last separator, or Substring throws. "C:\Films\TheDarkKnight.m4v"
        ' gives "TheDarkKnight", then "The Dark Knight".
        s = s.Substring(j + 1, s.LastIndexOf("."c) - j - 1)

        'if there aren't any spaces, CamelCase will be introduced between words.
        If camelCase AndAlso Not s.Contains(" ") Then
            ' Each uppercase letter after the first character starts a new word, so a leading
            ' capital adds no space and "ABC" becomes "A B C".
            Dim sb As New System.Text.StringBuilder
            Dim ca() As Char = s.ToCharArray
            Dim i As Integer
            Dim k As Integer = 0
            For i = 1 To ca.Length() - 1
                If Char.IsUpper(ca(i)) Then
                    sb.Append(s.Substring(k, i - k) & " ")
                    k = i
                End If
            Next
            sb.Append(s.Substring(k))

            Return sb.ToString
        Else
            Return s
        End If

    End Function

    ''' <summary>
    ''' Nothing is returned as is. The substitution table runs first, in key order, so any invalid
    ''' characters its replacements bring in are still handled by the pass over
    ''' GetInvalidFileNameChars, which either replaces each one or removes it.
    ''' </summary>
    Friend Function RemoveFileNameInvalidChars(ByVal fn As String) As String
        If fn Is Nothing Then Return fn
        If stringSubstitution Then
            Dim s As String
            For Each s In replacementStrings.Keys
                If fn.Contains(s) Then
                    fn = fn.Replace(s, replacementStrings(s).ToString)
                End If
            Next
        End If

        Dim ar() As Char = Path.GetInvalidFileNameChars

        For i As Integer = 0 To ar.Length() - 1
            If fn.IndexOf(ar(i)) >= 0 Then
                If replaceInvalidFileChars Then
                    fn = fn.Replace(ar(i), invalidFileCharReplacement)
                Else
                    fn = fn.Replace(ar(i), "")
                End If
            End If
        Next

        Return fn
    End Function

    ''' <summary>
    ''' Matches the display text case-insensitively against the rating combo box items. An unmatched
    ''' non-empty value is logged, and empty or unmatched input returns a new "Unknown" record.
    ''' </summary>
    Friend Function displayRatingToKnownRating(ByVal kind As String, ByVal s As String) As knownRatingsData

        If s <> "" Then

            For Each kt As Object In theForm.cmbRating.Items
                Dim kt2 As knownRatingsData = CType(kt, knownRatingsData)
                If kt2.displayString.ToLower = s.ToLower Then
                    Return kt2
                End If
            Next

            If s = "" Then
                LogStatus(My.Resources.LA_Strings.LA_String218)
            Else
                LogStatus(My.Resources.LA_Strings.LA_String219 & s)
            End If

        End If

        Return New knownRatingsData("", "Unknown")
    End Function

    Friend Function atomRatingToKnownRating(ByVal s As String) As knownRatingsData
        ' chop out the string up to and including the "|"

        Dim i As Integer = s.LastIndexOf("|")
        ' Keeps the text up to and including the last "|", so "a|b|c" becomes "a|b|"; text without
        ' "|" becomes empty.
        s = s.Substring(0, i + 1)

        For Each st As Object In theForm.cmbRating.Items

            Dim st2 As knownRatingsData = CType(st, knownRatingsData)

            If st2.atomString = s Then
                Return st2
            End If
        Next

        Return New knownRatingsData("", "Unknown")

    End Function

    ''' <summary>
    ''' With originalsInTrash, the file is copied to a random name in its own folder, the original
    ''' is sent to the Recycle Bin, and the copy is moved back to the original name. Each failure
    ''' removes the temporary copy and returns False. With originalsInDeleted, the file is copied
    ''' into a "deleted" subfolder, and an existing copy there is overwritten only if the user
    ''' agrees. With neither flag, nothing is done and True is returned.
    ''' </summary>
    Friend Function SaveCopyOfFile(ByVal mpd As MP4Data) As Boolean

        Dim tempCopyPath As String = Nothing

        If originalsInTrash Then


            Try
                tempCopyPath = Path.GetDirectoryName(mpd.Filename) & "\" & Path.GetRandomFileName
                LogStatus(My.Resources.LA_Strings.LA_String220)
                If Not FileCopy(mpd.Filename, tempCopyPath) Then
                    Return False
                End If
            Catch ex As Exception
                LogError(My.Resources.LA_Strings.LA_String221 & Path.GetFileName(mpd.Filename) & My.Resources.LA_Strings.LA_String222 & tempCopyPath & My.Resources.LA_Strings.LA_String223 & ex.Message)
                Return False
            End Try

            Try
                FileIO.FileSystem.DeleteFile(mpd.Filename, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
            Catch ex As Exception
                LogError(My.Resources.LA_Strings.LA_String224 & Path.GetFileName(mpd.Filename) & My.Resources.LA_Strings.LA_String225 & ex.Message)
                If File.Exists(tempCopyPath) Then
                    File.Delete(tempCopyPath)
                End If
                Return False
            End Try

            Try
                ' ThrowException turns a user cancel in the move dialog into the
                ' OperationCanceledException handled below.
                FileIO.FileSystem.MoveFile(tempCopyPath, mpd.Filename, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.ThrowException)
            Catch ex As OperationCanceledException
                LogError(Path.GetFileName(mpd.Filename) & My.Resources.LA_Strings.LA_String226)
                If File.Exists(tempCopyPath) Then
                    File.Delete(tempCopyPath)
                End If
                Return False
            Catch ex As Exception
                LogError(Path.GetFileName(mpd.Filename) & My.Resources.LA_Strings.LA_String227 & ex.Message)
                If File.Exists(tempCopyPath) Then
                    File.Delete(tempCopyPath)
                End If
                Return False
            End Try


        ElseIf originalsInDeleted Then
            Try
                LogStatus(My.Resources.LA_Strings.LA_String228)
                Dim s As String = GetPathname(mpd.Filename)
                If Not Directory.Exists(s & "\deleted") Then
                    Directory.CreateDirectory(s & "\deleted")
                End If
                If File.Exists(s & "\deleted\" & GetBaseName(mpd.Filename)) Then
                    If MyMsgBox(My.Resources.LA_Strings.LA_String229 & GetBaseName(mpd.Filename).Trim(" "c) & My.Resources.LA_Strings.LA_String230, MsgBoxStyle.YesNo, "") = DialogResult.Yes Then
                        File.Delete(s & "\deleted\" & GetBaseName(mpd.Filename))
                        If Not FileCopy(mpd.Filename, s & "\deleted\" & GetBaseName(mpd.Filename)) Then
                            Return False
                        End If
                    Else
                        LogError(My.Resources.LA_Strings.LA_String231)
                        Return False
                    End If
                Else
                    If Not FileCopy(mpd.Filename, s & "\deleted\" & GetBaseName(mpd.Filename)) Then
                        Return False
                    End If
                End If

            Catch ex As OperationCanceledException
                LogError(My.Resources.LA_Strings.LA_String232)
                Return False
            Catch ex As Exception
                LogError(mpd.Title & My.Resources.LA_Strings.LA_String233 & ex.Message)
                Return False
            End Try


        End If
        Return True
    End Function


    ''' <summary>
    ''' True only when renaming is enabled for this Kind and the formatted name differs; Option
    ''' Compare Text makes a difference in case alone not count.
    ''' </summary>
    Friend Function ReformatFilename(ByVal mpd As MP4Data) As Boolean
        If (mpd.Kind = "Movie" AndAlso fileTagMovie) OrElse _
              (mpd.Kind = "TV Show" AndAlso fileTagTVShow) Then
            If mpd.Filename <> mpd.NameFromFormat("File") Then
                Return True
            End If
        End If
        Return False
    End Function

    Friend Function MyOptimize(ByVal src As String, ByVal dest As String, ByVal flag As Integer) As Boolean
        Dim bSrc() As Byte
        Dim bDest() As Byte

        ' An empty dest means optimizing in place, so the space check is run against the source
        ' alone.
        If dest = "" Then ' we're optimizing in place
            If Not IsThereSpace(src, src) Then
                LogError(My.Resources.LA_Strings.LA_String234)
                Return False
            End If
        Else ' optimizing to a file
            If Not IsThereSpace(src, dest) Then
                LogError(My.Resources.LA_Strings.LA_String234)
                Return False
            End If
        End If
        bSrc = SafeUTF8GetBytes(src)
        Dim destExt As String
        If dest = "" Then
            bDest = SafeUTF8GetBytes(src)
            destExt = Path.GetExtension(src)
        Else
            bDest = SafeUTF8GetBytes(dest)
            destExt = Path.GetExtension(dest)
        End If

        ' Only .mp4 and .m4v targets are accepted, in any letter case.
        If destExt <> ".mp4" AndAlso destExt <> ".m4v" Then
            LogStatus(My.Resources.LA_Strings.LA_String235 & dest & My.Resources.LA_Strings.LA_String236)
            Return False
        End If

        ' if dest is given to Optimize and is not ""
        ' and it does not Equal src,
        ' we can just optimize;
        If dest <> "" AndAlso src <> dest Then
            Return MP4V2Wrapper.MP4Optimize(bSrc, bDest, flag)
        End If
        ' otherwise, we're doing an optimize in place:
        ' optimize to a temp file, then replace the source with it

        Dim tmpName As String

        ' An in-place run writes to a temporary file in the source's folder, then deletes the
        ' source and moves the temp into its place; a failure in either step sets killSwitch.
        tmpName = GetTempFileOnDisk(src)

        If tmpName = "" Then Return False


        ' Optimize to the temp
        Dim b2 As Boolean = MP4V2Wrapper.MP4Optimize(bSrc, SafeUTF8GetBytes(tmpName), flag)
        Dim b1 As Boolean
        If b2 Then
            Try
                File.Delete(src)
                File.Move(tmpName, src)
                b1 = True
            Catch ex As Exception
                LogError(My.Resources.LA_Strings.LA_String237 & ex.Message)
                killSwitch = True
                b1 = False
            End Try
        Else
            killSwitch = True
            Return False
        End If
        Return b1
    End Function

    ''' <summary>
    ''' Returns "" when the source is missing, which MyOptimize treats as failure. Otherwise it
    ''' builds a GUID-named path in the same folder with the source's extension.
    ''' </summary>
    Friend Function GetTempFileOnDisk(ByVal src As String) As String


        If Not File.Exists(src) Then
            LogError(My.Resources.LA_Strings.LA_String238 & src & My.Resources.LA_Strings.LA_String239)
            Return ""
        End If

        Return Path.GetDirectoryName(src) & "\" & Guid.NewGuid.ToString() & Path.GetExtension(src)

    End Function

End Module
