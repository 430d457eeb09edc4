' Reads the tags of MKV, AVI and WMV files into an MP4Data record through each format's library,
' then settles the record's Kind. A kind already in the file, or a chosen default type, picks
' TV-episode or movie filename parsing directly. Otherwise TV parsing is tried first, then movie
' parsing, then Movie during auto tagging or a dialog in CheckKind. Read failures return Nothing,
' and low virtual memory sets killSwitch instead of logging. Option Compare Text makes every
' string test here case-insensitive, so a stored kind of "movie" matches "Movie".
Option Compare Text

Imports System.IO
Imports System.Threading

Partial Module [Global]

    ''' <summary>
    ''' Returns Nothing when the tags cannot be read or the kind dialog is cancelled; canceled is
    ''' set True only through CheckKind.
    ''' </summary>
    Friend Function ReadMKV(ByVal s As String, ByRef canceled As Boolean) As MP4Data
        Dim mpd As New MP4Data
        Dim titleFoundInFile As Boolean
        Dim mkvTags As New MKVLibrary.MKVLib.MKVTags
        Dim tracks As MP4V2Wrapper.trackDisk

        ' With dontReadData the file is not opened at all; season and episode are set to -1 so
        ' they read as unset like the other -1 fields below.
        If Not dontReadData Then
            Try
                If enableDebug Then
                    ' Only in debug mode does the library get a log path under DBPath; an empty
                    ' path is passed otherwise.
                    mkvTags = MKVLibrary.MKVLib.ReadMKVTags(s, DBPath & "MKVRead.log")
                Else
                    mkvTags = MKVLibrary.MKVLib.ReadMKVTags(s, "")
                End If
            Catch ex As MKVLibrary.MKVLibException
                LogError(My.Resources.LA_Strings.LA_String205 & s & My.Resources.LA_Strings.LA_String126 & ex.Message)
                Return Nothing
            Catch ex As Exception
                ' A general failure is first checked against available virtual memory; if memory
                ' is short, killSwitch is raised and no error is logged for this file.
                If Not CheckAvailVirtualMemory() Then
                    killSwitch = True
                Else
                    LogError(My.Resources.LA_Strings.LA_String205 & s & My.Resources.LA_Strings.LA_String126 & ex.Message & ex.StackTrace)
                End If
                Return Nothing
            End Try
        Else
            mkvTags.TVSeason = -1
            mkvTags.TVEpisode = -1
        End If

        mpd.Filename = s

        ' This must come before titleFoundInFile is computed, so that titleFoundInFile is only True
        ' for a name from the file that is kept.
        If ignoreTitleInFile Then
            mkvTags.title = ""
            mkvTags.name = ""
            mkvTags.kind = ""
        End If

        ' The flag is passed to ParseMovie, so it reflects a name that survived the
        ' ignoreTitleInFile clearing above.
        If mkvTags.name <> "" Then
            titleFoundInFile = True
        End If

        If mkvTags.kind = "Movie" Then
            LogStatus("The Kind was already set to Movie in the file, if it's a TV Show, this will break parsing out the data from the filename.")
        End If
        mpd.Kind = mkvTags.kind
        If mpd.Kind <> "" Then
            LogStatus("The Kind (Movie, TV Show, ...) was already set in the file.")
        End If
        ' Index and total of -1 mark track and disk numbers as unset; the same structure values
        ' are given to both Tracks and Disks.
        tracks.index = -1
        tracks.total = -1
        mpd.Tracks = tracks
        mpd.Disks = tracks
        mpd.TVSeason = mkvTags.TVSeason
        mpd.TVEpisode = mkvTags.TVEpisode

        ' LA_String210 is the default-type value under which CheckKind shows its dialog, so here
        ' it means no type has been fixed yet; only then, and only with no kind from the file, is
        ' the kind guessed.
        If thisDefaultFileType = My.Resources.LA_Strings.LA_String210 AndAlso mpd.Kind = "" Then
            ' A successful TV parse fixes the kind; a failure falls through to movie parsing.
            If ParseTVEpisode(mpd, True) Then
                mpd.Kind = "TV Show"
            Else
                ' The Then branch is empty on purpose: a successful movie parse leaves Kind as it
                ' stands, and only a failure goes on to the fallback.
                If ParseMovie(mpd, titleFoundInFile, False) Then
                Else
                    ' During auto tagging no dialog is shown, so an unclassified file is treated
                    ' as a movie.
                    If inAutoTag Then
                        mpd.Kind = "Movie"
                    Else
                        If Not CheckKind(mpd, canceled) Then
                            Return Nothing
                        End If
                    End If
                End If
            End If

        Else
            ' This branch is reached when a default type is set or the file already had a kind.
            ' A set default type replaces the kind, and only TV Show and Movie get file name
            ' parsing.
            If thisDefaultFileType <> My.Resources.LA_Strings.LA_String210 Then mpd.Kind = thisDefaultFileType

            If mpd.Kind = "TV Show" Then
                ParseTVEpisode(mpd, True)
            ElseIf mpd.Kind = "Movie" Then
                ParseMovie(mpd, titleFoundInFile, False)
            End If
        End If

        ' Tag values are copied in only after the kind and the parsed filename data are in place.
        CopyMKVToMP4(mpd, mkvTags)

        Return mpd
    End Function

    ''' <summary>
    ''' Fills an MP4Data from AVI tags, using -1 for unset numbers and 255 for unset flag bytes,
    ''' then falls back to the file name for the title.
    ''' </summary>
    Friend Sub CopyAVIToMP4(ByVal mpd As MP4Data, ByVal avi As AVILibrary.AVILib.AVITags)
        Dim i As Integer

        mpd.TVEpisode = -1
        mpd.TVSeason = -1

        Dim tracks As MP4V2Wrapper.trackDisk

        tracks.index = -1
        tracks.total = -1
        mpd.Tracks = tracks
        mpd.Disks = tracks

        mpd.HD = 255
        mpd.Advisory = 255
        mpd.Podcast = 255
        mpd.Gapless = 255
        mpd.Compilation = 255
        mpd.CNID = -1

        If avi.name = "" Then
            ' The file name is used only when no title has been set at all; an existing empty
            ' string is handled by the check further down.
            If mpd.Title Is Nothing Then
                mpd.Title = titleFromFileName(mpd.Filename)
            End If
        Else
            mpd.Title = avi.name
        End If

        If stripInfo Then
            mpd.Title = getStrippedTitle(mpd.Title)
        End If
        If avi.artist IsNot Nothing Then
            mpd.Actors = avi.artist
            ' With forceArtistsActors, Cast mirrors Actors, but a non-empty cast tag below
            ' replaces it.
            If forceArtistsActors Then
                mpd.Cast = mpd.Actors
            End If
        End If

        If avi.cast <> "" Then
            mpd.Cast = avi.cast
        End If

        mpd.Producer = avi.producer
        mpd.Screenwriter = avi.screenwriter

        mpd.Studio = avi.studio
        mpd.Comment = avi.comment

        mpd.Genre = avi.genre
        If avi.releaseDate <> "" Then
            mpd.MovieDate = avi.releaseDate
        End If

        mpd.Rating = avi.contentRating

        mpd.Copyright = avi.copyright
        mpd.EncodingTool = avi.encodingTool
        mpd.EncodedBy = avi.encodedBy

        mpd.Keyword = avi.keywords

        ' Catches a title that is still empty, for example one that stripping reduced to nothing
        ' or an empty string left at the first check.
        If mpd.Title = "" Then
            mpd.Title = titleFromFileName(mpd.Filename)
        End If
        ' Waits for regChecked, which nothing in this loop sets: at most 13 sleeps of 250 ms,
        ' about 3.25 seconds, before going on regardless.
        i = 0
        While regChecked = False
            Thread.Sleep(250)
            i += 1
            If i > 12 Then
                Exit While
            End If
        End While

        ' TV parsing here passes False, unlike the True used by the Read functions.
        If mpd.Kind = "TV Show" Then
            ParseTVEpisode(mpd, False)
        End If

    End Sub

    ''' <summary>
    ''' Only AVILibException is caught here; in it, the same memory check decides between killSwitch
    ''' and logging. Other exception types leave this function uncaught.
    ''' </summary>
    Friend Function ReadAVI(ByVal s As String, ByRef canceled As Boolean) As MP4Data
        Dim titleFoundInFile As Boolean
        Dim aviTags As AVILibrary.AVILib.AVITags
        Dim mpd As New MP4Data

        If Not dontReadData Then
            Try
                aviTags = AVILibrary.AVILib.ReadAVITags(s)
            Catch ex As AVILibrary.AVILibException
                If Not CheckAvailVirtualMemory() Then
                    killSwitch = True
                Else
                    LogError(My.Resources.LA_Strings.LA_String207 & s & My.Resources.LA_Strings.LA_String126 & ex.Message)
                End If
                Return Nothing
            End Try
        Else
            ' With dontReadData the tag variable is reset, so the name test below sees an empty
            ' value.
            aviTags = Nothing
        End If

        mpd.Filename = s

        If ignoreTitleInFile Then
            aviTags.name = ""
        End If
        If aviTags.name <> "" Then
            titleFoundInFile = True
        End If

        CopyAVIToMP4(mpd, aviTags)


        ' Unlike the MKV and WMV readers, the else branch below assigns thisDefaultFileType to
        ' Kind without first checking it against LA_String210.
        If mpd.Kind <> "" Then
            LogStatus("The Kind (Movie, TV Show, ...) was already set in the file.")
        End If

        If thisDefaultFileType = My.Resources.LA_Strings.LA_String210 AndAlso mpd.Kind = "" Then
            If ParseTVEpisode(mpd, True) Then
                mpd.Kind = "TV Show"
            Else
                If ParseMovie(mpd, titleFoundInFile, False) Then
                Else
                    If inAutoTag Then
                        mpd.Kind = "Movie"
                    Else
                        If Not CheckKind(mpd, canceled) Then
                            Return Nothing
                        End If
                    End If
                End If
            End If
        Else
            mpd.Kind = thisDefaultFileType
            If mpd.Kind = "TV Show" Then
                ParseTVEpisode(mpd, True)
            ElseIf mpd.Kind = "Movie" Then
                ParseMovie(mpd, titleFoundInFile, False)
            End If
        End If

        Return mpd

    End Function

    ''' <summary>
    ''' Maps WMV tags onto MP4Data the same way as the AVI copy, and adds director, star rating,
    ''' kind, category, description, sort name, collection ID, chapters and cover art.
    ''' </summary>
    Friend Sub CopyWMVToMP4(ByVal mpd As MP4Data, ByVal wmv As WMVLibrary.mainClass.WMVTags)
        Dim i As Integer
        If wmv.title = "" Then
            If mpd.Title Is Nothing Then
                mpd.Title = titleFromFileName(mpd.Filename)
            End If
        Else
            mpd.Title = wmv.title
        End If


        If stripInfo Then
            mpd.Title = getStrippedTitle(mpd.Title)
        End If
        If wmv.albumArtist IsNot Nothing Then
            mpd.Actors = wmv.albumArtist
            If forceArtistsActors Then
                mpd.Cast = mpd.Actors
            End If
        End If
        Dim tracks As MP4V2Wrapper.trackDisk

        tracks.index = -1
        tracks.total = -1
        mpd.TVSeason = -1
        mpd.TVEpisode = -1
        mpd.Disks = tracks
        mpd.Tracks = tracks

        mpd.Advisory = 255
        mpd.Podcast = 255
        mpd.Compilation = 255
        mpd.Gapless = 255
        mpd.HD = 255
        mpd.Director = wmv.director

        mpd.Producer = wmv.producer
        mpd.Screenwriter = wmv.screenWriter
        ' StarRatingToStar turns the WMV rating into the value that StarRating holds.
        mpd.StarRating = StarRatingToStar(wmv.starRating)

        mpd.Genre = wmv.genre
        If wmv.releaseDate <> "" Then
            mpd.MovieDate = wmv.releaseDate
        End If
        mpd.Kind = wmv.kind
        mpd.Category = wmv.category
        If wmv.description <> "" Then
            mpd.LongDescription = wmv.description
        End If

        mpd.Rating = wmv.contentRating

        mpd.SortName = wmv.albumSortOrder

        mpd.Copyright = wmv.copyright
        mpd.EncodingTool = wmv.encodingTool
        mpd.EncodedBy = wmv.encodedBy
        ' Comparing a string with Nothing in VB treats Nothing as an empty string, so an empty
        ' collection ID skips this block.
        If wmv.collectionID <> Nothing Then
            Dim id As String

            id = wmv.collectionID.Trim
            ' A non-numeric ID is only logged and CNID keeps its earlier value.
            If IsNumericOrBlank(id) Then

                mpd.CNID = CInt(wmv.collectionID.Trim)
            Else
                LogStatus(My.Resources.LA_Strings.LA_String208 & wmv.collectionID)
            End If
        End If
        If wmv.chapters IsNot Nothing Then
            ' Resizes Chapters to the WMV chapter count, e.g. 3 chapters give indices 0 to 2
            ' numbered 1 to 3.
            ReDim Preserve mpd.Chapters(wmv.chapters.Length - 1)
            For i = 0 To wmv.chapters.Length - 1
                mpd.Chapters(i).number = i + 1
                mpd.Chapters(i).title = wmv.chapters(i).title
                mpd.Chapters(i).duration = wmv.chapters(i).duration
            Next
            ' Clone gives origChapters its own array holding the chapters as they were read.
            mpd.origChapters = mpd.Chapters.Clone
        End If

        ' Cover is only replaced when the WMV tags carry image data.
        If wmv.coverArt.data IsNot Nothing Then
            mpd.Cover = wmv.coverArt.data
        End If

        If mpd.Title = "" Then
            mpd.Title = titleFromFileName(mpd.Filename)
        End If
        i = 0
        While regChecked = False
            Thread.Sleep(250)
            i += 1
            If i > 12 Then
                Exit While
            End If
        End While

        If mpd.Kind = "TV Show" Then
            ParseTVEpisode(mpd, False)
        End If

    End Sub

    ''' <summary>
    ''' Same flow as ReadMKV for WMV files: library errors are logged, and other exceptions go
    ''' through the memory check.
    ''' </summary>
    Friend Function ReadWMV(ByVal s As String, ByRef canceled As Boolean) As MP4Data
        Dim titleFoundInFile As Boolean
        Dim wmv As WMVLibrary.mainClass.WMVTags
        Dim mpd As New MP4Data
        If Not dontReadData Then
            Try
                wmv = WMVLibrary.mainClass.ReadWMVTags(s)
            Catch ex As WMVLibrary.WMVLibException
                LogError(My.Resources.LA_Strings.LA_String209 & s & My.Resources.LA_Strings.LA_String126 & ex.Message)
                Return Nothing
            Catch ex As Exception
                If Not CheckAvailVirtualMemory() Then
                    killSwitch = True
                Else
                    LogError(My.Resources.LA_Strings.LA_String209 & s & My.Resources.LA_Strings.LA_String126 & ex.Message & ex.StackTrace)
                End If
                Return Nothing
            End Try
        Else
            wmv = Nothing
        End If

        mpd.Filename = s

        If ignoreTitleInFile Then
            wmv.title = ""
            wmv.kind = ""
        End If
        If wmv.title <> "" Then
            titleFoundInFile = True
        End If

        If wmv.kind = "Movie" Then
            LogStatus("The Kind was already set to Movie in the file, if it's a TV Show, this will break parsing out the data from the filename.")
        End If

        ' Kind is seeded from the category tag before the copy, and CopyWMVToMP4 assigns Kind
        ' again from the kind tag.
        mpd.Kind = wmv.category
        CopyWMVToMP4(mpd, wmv)

        If thisDefaultFileType = My.Resources.LA_Strings.LA_String210 AndAlso mpd.Kind = "" Then
            If ParseTVEpisode(mpd, True) Then
                mpd.Kind = "TV Show"
            Else
                If ParseMovie(mpd, titleFoundInFile, False) Then
                Else
                    If inAutoTag Then
                        mpd.Kind = "Movie"
                    Else
                        If Not CheckKind(mpd, canceled) Then
                            Return Nothing
                        End If
                    End If
                End If
            End If
        Else
            ' A default type replaces the kind only when one has been fixed; otherwise the kind
            ' from the file is kept and decides which parser runs.
            If thisDefaultFileType <> My.Resources.LA_Strings.LA_String210 Then mpd.Kind = thisDefaultFileType
            If mpd.Kind = "TV Show" Then
                ParseTVEpisode(mpd, True)
            ElseIf mpd.Kind = "Movie" Then
                ParseMovie(mpd, titleFoundInFile, False)
            End If
        End If


        Return mpd

    End Function

    ''' <summary>
    ''' Returns False only when the dialog is cancelled, with canceled set True; a record that
    ''' already has a kind is returned unchanged.
    ''' </summary>
    Friend Function CheckKind(ByVal mpd As MP4Data, ByRef canceled As Boolean) As Boolean
        'check default kind first

        If mpd.Kind = "" Then
            If thisDefaultFileType = My.Resources.LA_Strings.LA_String210 Then
                Dim ft As New FileType

                ft.Text = Path.GetFileName(mpd.Filename)
                ' The dialog appears only when no default type is fixed; its title shows the file
                ' name.
                If ft.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' Either check box fixes the type for the rest of the run through
                    ' thisDefaultFileType, but only cbUseForAll also saves it under Preferences as
                    ' defaultFileType.
                    If ft.cbUseForAll.Checked OrElse ft.cbUseForAllCurrent.Checked Then
                        If ft.rbtnMovie.Checked = True Then
                            thisDefaultFileType = "Movie"
                        ElseIf ft.rbtnTV.Checked = True Then
                            thisDefaultFileType = "TV Show"
                        ElseIf ft.rbtnMusic.Checked = True Then
                            thisDefaultFileType = "Music Video"
                        ElseIf ft.rbtnHomeVideo.Checked = True Then
                            thisDefaultFileType = "Home Video"
                        ElseIf ft.rbtnNone.Checked Then
                            thisDefaultFileType = "None"
                        Else
                            thisDefaultFileType = My.Resources.LA_Strings.LA_String210
                        End If

                        If ft.cbUseForAll.Checked Then
                            defaultFileType = thisDefaultFileType
                            SaveSetting("Preferences", "defaultFileType", defaultFileType)
                        End If
                    End If

                    ' Only Movie, TV Show and Music Video are written to this record; Home Video
                    ' or None leave its Kind empty even though they can become the default.
                    If ft.rbtnMovie.Checked = True Then
                        mpd.Kind = "Movie"
                    ElseIf ft.rbtnTV.Checked = True Then
                        mpd.Kind = "TV Show"
                    ElseIf ft.rbtnMusic.Checked = True Then
                        mpd.Kind = "Music Video"
                    End If
                Else
                    canceled = True
                    Return False
                End If
            Else
                ' A fixed default is applied as the kind without asking, including Home Video and
                ' None.
                mpd.Kind = thisDefaultFileType
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Prefers the tag value; otherwise it fetches the labelled string from the open MP4 file. It
    ''' returns True when either gives a non-empty value, and useVal holds the fetch result even
    ''' when that is empty.
    ''' </summary>
    Friend Function GetTagOrXtra(ByVal filePtr As IntPtr, ByVal tagValue As String, ByVal XtraLabel As String, ByRef useVal As String) As Boolean
        If tagValue <> "" Then
            useVal = tagValue
            Return True
        End If

        useVal = MP4V2Wrapper.VBMP4XtraFetchString(XtraLabel, filePtr)
        If useVal <> "" Then
            Return True
        End If
        Return False
    End Function

    Friend Function GetMP4Version() As String
        Dim result() As Char
        Dim version(0 To 20) As Byte
        Dim i As Integer

        ReDim result(0 To 20)

        ' The library fills a 21-byte buffer whose text starts at offset 2.
        MP4V2Wrapper.MP4GetVersion(version)

        i = 0

        ' Copies bytes from offset 2 as characters until a zero byte or 20 characters, so the
        ' result is as long as the text found.
        While i < 20
            If version(i + 2) = 0 Then
                Exit While
            End If
            result(i) = Chr(version(i + 2))
            i += 1
        End While
        Return New String(result, 0, i)
    End Function

    Friend Sub LogVM(ByVal s As String)
        Dim availMemory As Decimal

        ' Converts bytes to megabytes, e.g. 2147483648 bytes gives 2048, logged with the "F"
        ' format's decimal places.
        availMemory = CDec(My.Computer.Info.AvailableVirtualMemory / (1024 * 1024))
        LogStatus(s & " = " & availMemory.ToString("F"))
    End Sub

    ''' <summary>
    ''' Opens the image-grab form modally for this record, with offset passed as its justGrabStep.
    ''' </summary>
    Friend Sub JustGrabImage(ByVal mpd As MP4Data, ByVal offset As Integer)
        Dim gi As New grabImage

        gi.mpd = mpd
        gi.justGrabStep = offset
        gi.ShowDialog()
    End Sub
End Module
