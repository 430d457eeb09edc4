' Writes edited metadata back into a media file and then finishes everything that depends on the
' written file: cover images, renaming or moving, subtitle renames, timestamps, and index or
' sidecar files. WriteMPD runs the whole sequence in order. It checks preconditions, saves a copy,
' and normalises sort and genre fields. It then starts a format-specific writer thread and polls
' it from the UI thread, and only after a successful write does it relocate the file and call the
' helpers below. The shared global threadMPD carries the item into the writer thread, and the lock
' flag together with LockItemUpdate marks the item busy for the duration of the write. Option
' Compare Text makes every = and <> string test in this file case-insensitive, so extensions such
' as ".MKV" and kinds such as "tv show" still match.
Option Compare Text

Imports Newtonsoft
Imports System.IO
Imports MetaX.MP4Data

Partial Module [Global]

#Region "Preferences"
#End Region


    ''' <summary>
    ''' Returns True only when the tag write succeeded and the file ended up where it belongs.
    ''' Returns False when the user declines at a prompt or when any step fails. When a failure sets
    ''' killSwitch, the caller is told to stop processing further items.
    ''' </summary>
    Friend Function WriteMPD(ByRef mpd As MP4Data) As Boolean

        Dim destFilename As String = ""

        ' In archive-only mode nothing is written, but the item counts as a success.
        If archiveOnly Then Return True
        If mpd.Filename = "" Then
            LogStatus(My.Resources.LA_Strings.LA_String240 & mpd.Title)
            Return False
        End If

        ' When there is not enough virtual memory, killSwitch is raised so the whole batch stops,
        ' not just this item.
        If Not CheckAvailVirtualMemory() Then
            killSwitch = True
            Return False
        End If

        Dim hold As String
        ' The incoming names are captured so that a declined prompt can put both back exactly as
        ' they were.
        Dim oldFN As String = mpd.Filename
        Dim newFN As String = mpd.NewFilename
        Dim i As Integer, j As Integer
        Dim tFileInfo As FileInfo

        Try
            tFileInfo = New FileInfo(mpd.Filename)
            Dim originalTimestamp As DateTime
            originalTimestamp = tFileInfo.LastWriteTime
            ' The recycle-bin check only matters when the file's drive differs from the drive
            ' holding DBPath and that drive has no active recycle bin. Answering No leaves the
            ' file untouched.
            If originalsInTrash Then
                Dim mpdPathRoot As String = Path.GetPathRoot(mpd.Filename)
                If mpdPathRoot <> Path.GetPathRoot(DBPath) AndAlso (Not RecycleBin.IsRecycleBinActive(mpdPathRoot)) Then
                    LogStatus(My.Resources.LA_Strings.LA_String241 & mpdPathRoot)
                    Dim msgResult As MsgBoxResult = MsgBox(My.Resources.LA_Strings.LA_String242 & mpdPathRoot & My.Resources.LA_Strings.LA_String243, MsgBoxStyle.YesNo)
                    If msgResult = MsgBoxResult.No Then
                        mpd.Filename = oldFN
                        mpd.NewFilename = newFN
                        Return False
                    End If
                End If
            End If

            If (Not registeredUser) AndAlso (useCount >= maxUseCount) Then
                Return False
            End If

            Try
                ' A copy of the file must be saved before anything is modified; if saving fails or
                ' throws, the write is abandoned.
                If Not SaveCopyOfFile(mpd) Then Return False
            Catch ex As Exception
                LogError(My.Resources.LA_Strings.LA_String244)
                Return False
            End Try

#Region "Sort Field handling"
            ' The "0#" format pads to two digits, so show "Foo", season 3, episode 12 gives the
            ' sort name "Foo S03E12". This rule takes precedence over forceTitleToSortTitle.
            If linkTVEpisodeToSortTitle AndAlso mpd.Kind = "TV Show" Then
                mpd.SortName = mpd.TVShow & " S" & mpd.TVSeason.ToString("0#") & "E" & mpd.TVEpisode.ToString("0#")
                mpd.SortNameToggle = True
            ElseIf forceTitleToSortTitle Then
                mpd.SortName = mpd.NameFromFormat("Title")
                mpd.SortNameToggle = True
            End If
#End Region
            ' From here until the Finally after the writer thread, the item is marked busy so that
            ' it cannot be edited or rewritten concurrently.
            mpd.lock = True
            LockItemUpdate(True, "")

            ' Cover art is downloaded only when no image is already held, so an existing cover is
            ' never replaced by the URL.
            If mpd.Cover Is Nothing AndAlso mpd.CoverArtURL <> "" Then
                mpd.Cover = GetCoverArt(mpd.CoverArtURL)
            End If

            If mpd.Genre <> "" Then
                Dim sb As New Text.StringBuilder
                ' Genres are rejoined only when splitting yields more than one piece; a single
                ' genre is left exactly as entered. Each piece is trimmed before it is appended
                ' again.
                Dim genres() As String = mpd.Genre.Split(peopleSepChar.ToCharArray)
                If genres.Length > 1 Then
                    For Each genre As String In genres

                        Dim realGenre As String = genre
                        realGenre = realGenre.Trim()

                        If fixPlex Then
                            sb.Append(realGenre & peopleSepChar)
                        ElseIf kodiImageFilename AndAlso peopleSepChar = "/" Then
                            sb.Append(realGenre & " / ")
                        Else
                            sb.Append(realGenre & peopleSepChar & " ")
                        End If
                    Next
                    ' Trimming the trailing separator depends on the style used above. For
                    ' example, with separator "," the value "Drama,Comedy" becomes "Drama, Comedy,
                    ' " and loses 2 characters, or becomes "Drama,Comedy," and loses one under
                    ' fixPlex. With separator "/" in the kodiImageFilename style, "Drama / Comedy
                    ' / " loses 3 characters.
                    If sb.Length > 3 Then
                        If fixPlex Then
                            sb.Remove(sb.Length - peopleSepChar.Length, peopleSepChar.Length)
                        ElseIf kodiImageFilename AndAlso peopleSepChar = "/" Then
                            sb.Remove(sb.Length - 3, 3)
                        Else
                            sb.Remove(sb.Length - 2, 2)
                        End If
                        mpd.Genre = sb.ToString
                    End If
                End If
            End If
        Catch ex As Exception
            LogError("Error attempting to write " & mpd.Filename & ".  " & ex.Message)
            killSwitch = True
            Return False
        End Try

        ' A zero CNID is written in place of the catalogue ID when that option is on.
        If dontWriteCatID Then mpd.CNID = 0

        ' ReformatFilename is always evaluated first, whatever the kind. The placeholder checks
        ' only run when it returns True for a TV show with file tagging on. Each %3 to %6
        ' placeholder that refers to an empty show, a zero season or episode, or a missing episode
        ' ID sends the user to the confirmation prompt.
        If ReformatFilename(mpd) AndAlso mpd.Kind = "TV Show" AndAlso fileTagTVShow Then
            If (fileTagTVShowFormat.Contains("%3") AndAlso mpd.TVShow = "") Then
                GoTo nowrite
            End If
            If fileTagTVShowFormat.Contains("%4") AndAlso mpd.TVSeason = 0 Then
                GoTo nowrite
            End If
            If fileTagTVShowFormat.Contains("%5") AndAlso mpd.TVEpisode = 0 Then
                GoTo nowrite
            End If
            If fileTagTVShowFormat.Contains("%6") AndAlso mpd.TVEpisodeID = "" Then
                GoTo nowrite
            End If
            GoTo writeok
nowrite:
            ' This return sits outside the Try whose Finally unlocks the item, so the unlock has
            ' to be done here by hand.
            If MyMsgBox(My.Resources.LA_Strings.LA_String247, MsgBoxStyle.YesNo, "") = Windows.Forms.DialogResult.No Then
                mpd.lock = False
                LockItemUpdate(False, Path.GetExtension(mpd.Filename))
                Return False
            End If
        End If
writeok:
        Dim writeThread As Threading.Thread
        Try
            ' threadMPD is assigned before the thread starts, and the cover-saving code after the
            ' thread also reads from threadMPD.
            threadMPD = mpd
            ' The writer is chosen by extension, and any extension other than mkv, avi or wmv goes
            ' to MP4V2Write. The thread is set to STA before Start, because the apartment state
            ' cannot be changed once a thread is running.
            If Path.GetExtension(threadMPD.Filename) = ".mkv" Then
                writeThread = New Threading.Thread(Sub() MKVWrite())
            ElseIf Path.GetExtension(threadMPD.Filename) = ".avi" Then
                writeThread = New Threading.Thread(Sub() AVIWrite())
            ElseIf Path.GetExtension(threadMPD.Filename) = ".wmv" Then
                writeThread = New Threading.Thread(Sub() WMVWrite())
            Else
                writeThread = New Threading.Thread(Sub() MP4V2Write())
            End If
            writeThread.SetApartmentState(Threading.ApartmentState.STA)
            writeThread.Start()
            ' Each poll sleeps 200 ms, so 100 polls is 20 s, and 250 polls
            ' is 50 s. The dialog shows maxLoop * 0.2 * j, so after one "keep waiting" at 100
            ' polls it reads 40 s.
            Dim maxLoop As Integer
            If enableNetworkStreaming Then
                maxLoop = 250
            Else
                maxLoop = 100
            End If
            i = 0
            j = 1
            ' The UI thread polls instead of calling Join, and Application.DoEvents keeps the form
            ' responsive while it waits. While waitOnHungThread is True the counter never
            ' advances, so the hung-thread dialog never appears.
            Do While writeThread.IsAlive
                Threading.Thread.Sleep(200)
                If Not waitOnHungThread Then
                    i += 1
                    If i > maxLoop Then
                        Dim hungDlg As New HungThread
                        hungDlg.tbWarning.Text = "MetaX has waited " & maxLoop * 0.2 * j & " seconds for the write thread to complete, continue waiting, abort the write, or continue without waiting?  Note that aborting the write will probably corrupt the file."
                        hungDlg.ShowDialog()
                        ' OK resets the counter and raises the multiplier for the next prompt.
                        ' Cancel leaves the loop while the thread keeps running, and Abort kills
                        ' the thread.
                        Select Case hungDlg.result
                            Case Windows.Forms.DialogResult.OK
                                i = 0
                                j += 1
                            Case Windows.Forms.DialogResult.Cancel
                                waitOnHungThread = False
                                Exit Do
                            Case Windows.Forms.DialogResult.Abort
                                writeThread.Abort()
                                Exit Do
                        End Select
                    End If
                End If
                Application.DoEvents()
            Loop

            ' A False threadStatus after the loop ends the write with False, and the Finally below
            ' still unlocks the item.
            If Not threadStatus Then Return False

        Catch ex As Exception
            ' The wording of the error message depends on whether the queue holds more than
            ' maxFilesToTag items. Either way killSwitch stops the batch.
            If MainForm.lvQueue.Items.Count > maxFilesToTag Then
                Dim msgParts() As String = {My.Resources.LA_Strings.LA_String142, _
                             mpd.NameFromFormat(My.Resources.LA_Strings.LA_String246), _
                             My.Resources.LA_Strings.LA_String8, _
                             ex.Message, _
                             My.Resources.LA_Strings.LA_String148, _
                             ex.StackTrace, _
                             crlf, _
                             My.Resources.LA_Strings.LA_String143, _
                             mpd.NameFromFormat("File"), _
                             My.Resources.LA_Strings.LA_String144, _
                             My.Resources.LA_Strings.LA_String145, _
                             maxFilesToTag, _
                             My.Resources.LA_Strings.LA_String146}
                MsgBox(String.Concat(msgParts), MsgBoxStyle.OkOnly)
            Else
                Dim msgParts() As String = {My.Resources.LA_Strings.LA_String142, _
                             mpd.NameFromFormat("File"), _
                             My.Resources.LA_Strings.LA_String8, _
                             ex.Message, _
                             My.Resources.LA_Strings.LA_String148, _
                             ex.StackTrace, _
                             crlf, _
                             My.Resources.LA_Strings.LA_String143, _
                             mpd.NameFromFormat("File"), _
                             My.Resources.LA_Strings.LA_String144, _
                             My.Resources.LA_Strings.LA_String147}
                MsgBox(String.Concat(msgParts), MsgBoxStyle.OkOnly)
            End If
            killSwitch = True
            Return False
        Finally
            ' The item is unlocked here on every path out of the writer stage: normal completion,
            ' an early Return and an exception.
            mpd.lock = False
            LockItemUpdate(False, Path.GetExtension(mpd.Filename))
        End Try

        Dim objWriter As BinaryWriter
        ' destFilename stays empty when dontRename is set, and the cover is then placed using
        ' GetDestFN.
        If dontRename = False Then
            ' A name already set in NewFilename wins over the one computed by GetDestFN.
            If mpd.NewFilename <> "" Then
                destFilename = mpd.NewFilename
            Else
                destFilename = GetDestFN(mpd)
            End If
        End If
        Dim coverFilenames As New ArrayList
        ' No cover image is written when the cover matches the default cover bytes.
        If saveCoverImage AndAlso threadMPD.Cover IsNot Nothing AndAlso (Not CompareCovers(threadMPD.Cover, defaultCoverBytes)) Then
            Dim tgtFN As String
            If destFilename = "" Then
                tgtFN = GetDestFN(mpd)
            Else
                tgtFN = destFilename
            End If
            ' Each option produces its own set of image names: two generic names, two media-centre
            ' names, or one image named after the media file. All of them go in the target file's
            ' folder.
            If useGenericNames Then
                coverFilenames.Add(Path.GetDirectoryName(tgtFN) & "\folder.jpg")
                coverFilenames.Add(Path.GetDirectoryName(tgtFN) & "\cover.jpg")
            ElseIf kodiImageFilename Then
                coverFilenames.Add(Path.GetDirectoryName(tgtFN) & "\folder.jpg")
                coverFilenames.Add(Path.GetDirectoryName(tgtFN) & "\poster.jpg")
            Else
                hold = Path.GetFileNameWithoutExtension(threadMPD.NameFromFormat("File"))
                coverFilenames.Add(Path.GetDirectoryName(tgtFN) & "\" & hold & ".jpg")
            End If
            For Each imageFilename As String In coverFilenames
                If File.Exists(imageFilename) Then
                    ' The user chooses per image whether to replace an existing file; declining
                    ' skips only that image.
                    If MyMsgBox(imageFilename & My.Resources.LA_Strings.LA_String248, MsgBoxStyle.YesNo, "") = Windows.Forms.DialogResult.Yes Then
                        File.Delete(imageFilename)
                    Else
                        Continue For
                    End If
                End If
                Try
                    ' CreateNew throws if the file appeared after the check above; that failure is
                    ' logged and the next image is tried.
                    Using mpdCoverStream As FileStream = New FileStream(imageFilename, FileMode.CreateNew)
                        objWriter = New BinaryWriter(mpdCoverStream)
                        objWriter.Write(threadMPD.Cover)
                        objWriter.Close()
                        mpdCoverStream.Close()
                    End Using
                Catch e As Exception
                    LogError("Could not create " & imageFilename & ", " & e.Message)
                    Continue For
                End Try
            Next
        End If
#Region "Handle what happens to the output file"

        ' Because of Option Compare Text, this branch does not run when the names differ only in
        ' letter case. Such case-only renames are handled by the case-sensitive compare further
        ' down.
        If destFilename <> "" AndAlso destFilename <> mpd.Filename Then
            If File.Exists(destFilename) Then
                ' An existing destination is deleted only after the user confirms; declining
                ' returns False, and the tags already written stay in the original file.
                If MyMsgBox(My.Resources.LA_Strings.LA_String249 & destFilename & My.Resources.LA_Strings.LA_String250, MsgBoxStyle.YesNo, "") = Windows.Forms.DialogResult.Yes Then
                    File.Delete(destFilename)
                Else
                    'ABORT TAG!
                    Return False
                End If
            End If
            ' TV shows and movies each have their own pair of options, and the file is handled in
            ' one of three ways. With saveTagged and tagAndDelete it is moved, with saveTagged
            ' alone it is copied and the original stays, and otherwise it is moved.
            Dim saveTagged As Boolean
            Dim tagAndDelete As Boolean
            If mpd.Kind = "TV Show" Then
                saveTagged = saveTaggedInDirTV
                tagAndDelete = tagAndDeleteTV
            Else
                saveTagged = saveTaggedInDirMovie
                tagAndDelete = tagAndDeleteMovie
            End If
            If saveTagged Then
                If tagAndDelete Then
                    If Not FileMove(mpd.Filename, destFilename) Then
                        Return False
                    End If
                Else
                    If Not FileCopy(mpd.Filename, destFilename) Then
                        Return False
                    End If
                End If
            Else
                If Not FileMove(mpd.Filename, destFilename) Then
                    Return False
                End If
            End If

            ' Subtitles have to be renamed before mpd.Filename changes, because RenameSrtFiles
            ' finds them through the old name.
            If renameSRT Then RenameSrtFiles(mpd, destFilename)
            mpd.Filename = destFilename
        Else
            ' For streaming-enabled mp4 or m4v files the file is optimized in place, and in that
            ' case no case-only rename happens.
            If enableNetworkStreaming AndAlso (Path.GetExtension(mpd.Filename) = ".mp4" OrElse Path.GetExtension(mpd.Filename) = ".m4v") Then
                If Not MyOptimize(mpd.Filename, Nothing, 0) Then
                    LogError(My.Resources.LA_Strings.LA_String251)
                End If
            Else

                ' Passing False to String.Compare makes this a case-sensitive comparison, which
                ' catches names that differ only in letter case. For example, "movie.m4v" is
                ' renamed to "Movie.m4v".
                If destFilename <> "" AndAlso String.Compare(destFilename, mpd.Filename, False) <> 0 Then
                    Rename(mpd.Filename, destFilename)
                End If
            End If
        End If

#End Region
        ' tFileInfo caches its attributes from the first read at the start of this method, so this
        ' passes the last-write time from before the write.
        HandleTimestamp(If(destFilename = "", mpd.Filename, destFilename), mpd.MovieDate, tFileInfo.LastWriteTime)

        ' NewFilename is cleared so that a later write of the same item computes its destination
        ' afresh.
        mpd.NewFilename = Nothing
        ' A failure to add the file to the library is logged but does not turn the result into a
        ' failure.
        Try
            If sendToITunes Then
                LogStatus(My.Resources.LA_Strings.LA_String252)
                ITunesAdd(mpd)
            End If
        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String253)
        End Try
#Region "Finish up writing indexes if success"
        ' Each index or sidecar option runs independently of the others, in this fixed order, and
        ' only after the file is in its final place.
        If syncMovieLibrary Then
            UpdateMovieLibrary(mpd)
        End If
        If createPlexMatchFile Then
            CreatePlexHintFile(mpd)
        End If
        If writeNFOFile Then
            WriteNFOToFile(mpd)
        End If
        If writeWDTVXMLFile Then
            WriteWDTVXML(mpd)
        End If
        If writeVsMetaFile Then
            VideoStation.WriteVideostationFile(mpd)
        End If
#End Region

        Return True
    End Function

    ''' <summary>
    ''' Moves subtitle files whose names begin with the media file's old base name, first .srt and
    ''' then .vtt, into the new file's folder. The first match of the old base name in each subtitle
    ''' name is replaced by the new one. For example, "Movie.en.srt" with the new name "Film
    ''' (2001).m4v" becomes "Film (2001).en.srt". Each failed move is logged and the loop carries
    ''' on.
    ''' </summary>
    Private Sub RenameSrtFiles(ByVal mpd As MP4Data, ByVal newFN As String)
        Dim oldFN As String = Path.GetFileNameWithoutExtension(mpd.Filename)
        Dim newBaseFN As String = Path.GetFileNameWithoutExtension(newFN)
        Dim newParentFolder = Path.GetDirectoryName(newFN)

        ' The wildcard also matches longer names that merely start with the base name, such as
        ' "Movie2.srt" when the base name is "Movie".
        Dim srtFiles() = Directory.GetFiles(Path.GetDirectoryName(mpd.Filename), Path.GetFileNameWithoutExtension(mpd.Filename) & "*.srt")
        Dim srtNewFN As String
        For Each srtFile In srtFiles
            srtNewFN = newParentFolder & "\" & CaseInsensitiveReplace(Path.GetFileName(srtFile), oldFN, newBaseFN)
            If File.Exists(srtFile) Then
                Try
                    File.Move(srtFile, srtNewFN)
                Catch ex As Exception
                    LogError("Could not rename .srt file, " & ex.Message)
                End Try
            End If
        Next

        srtFiles = Directory.GetFiles(Path.GetDirectoryName(mpd.Filename), Path.GetFileNameWithoutExtension(mpd.Filename) & "*.vtt")
        For Each srtFile In srtFiles
            srtNewFN = newParentFolder & "\" & CaseInsensitiveReplace(Path.GetFileName(srtFile), oldFN, newBaseFN)
            If File.Exists(srtFile) Then
                Try
                    File.Move(srtFile, srtNewFN)
                Catch ex As Exception
                    LogError("Could not rename .vtt file, " & ex.Message)
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Replaces only the first occurrence of oldValue, matched without regard to case under the
    ''' current culture. For example, ("abcABC", "B", "x") returns "axcABC". An empty or Nothing
    ''' newValue is logged and the string is returned unchanged, an empty oldValue returns the
    ''' input, and a Nothing input returns Nothing.
    ''' </summary>
    Friend Function CaseInsensitiveReplace(originalString As String, oldValue As String, newValue As String) As String
        If newValue = "" Then
            LogError("CaseInsensitiveReplace called with null newvalue.")
            Return originalString
        End If

        If originalString Is Nothing Then Return Nothing
        If oldValue = "" Then Return originalString

        Dim startIndex As Integer = originalString.IndexOf(oldValue, StringComparison.CurrentCultureIgnoreCase)
        If startIndex <> -1 Then
            originalString = originalString.Remove(startIndex, oldValue.Length)
            originalString = originalString.Insert(startIndex, newValue)
        End If
        Return originalString
    End Function

    ''' <summary>
    ''' Appends one record to the binary library file through the shared MLbr reader and MLbw
    ''' writer, and adds its index key through MLIsw when that writer exists. Nothing happens when
    ''' MLbw is Nothing, and any exception is logged rather than raised.
    ''' </summary>
    Friend Sub UpdateMovieLibrary(ByVal mpd As MP4Data)
        Dim movieCount As Integer
        Dim libraryType As Integer
        Dim taggedFolder As String

        Try
            If MLbw IsNot Nothing Then
                LogStatus(My.Resources.LA_Strings.LA_String254)

                If mpd.Kind = "TV Show" Then
                    taggedFolder = taggedDirTV
                Else
                    taggedFolder = taggedDirMovie
                End If

                ' String.Contains is ordinal, so this test stays case-sensitive despite Option
                ' Compare Text. When it matches, the stored filename is rebuilt from the title.
                ' For example, the title "Alien: Part 2.0" with extension ".m4v" becomes
                ' taggedFolder & "Alien- Part 2_0.m4v".
                If taggedFolder.Contains("automatically add to itunes") Then
                    Dim ext As String = Path.GetExtension(mpd.Filename)
                    mpd.Filename = mpd.Title
                    mpd.Filename = mpd.Filename.Replace(":", "-")
                    mpd.Filename = mpd.Filename.Replace("/", "_")
                    mpd.Filename = mpd.Filename.Replace("\", "_")
                    mpd.Filename = mpd.Filename.Replace(".", "_")
                    mpd.Filename = taggedFolder & mpd.Filename
                    mpd.Filename = mpd.Filename & ext
                End If

                MLbr.BaseStream.Seek(0, SeekOrigin.Begin)

                ' The first Int32 is the library type. Only the values 9 and 10 are accepted, and
                ' any other value leaves the file unchanged.
                libraryType = MLbr.ReadInt32()
                If libraryType <> 10 AndAlso libraryType <> 9 Then
                    LogError(My.Resources.LA_Strings.LA_String255 & libraryType & My.Resources.LA_Strings.LA_String256 & 10 & My.Resources.LA_Strings.LA_String257)
                    Exit Sub
                End If

                ' The second Int32, at offset 4, is the record count. It is incremented and
                ' written back in place before the new record is added.
                movieCount = MLbr.ReadInt32()
                movieCount += 1

                MLbw.BaseStream.Seek(4, SeekOrigin.Begin)
                MLbw.Write(movieCount)

                ' Writing starts one byte before the end, so the record overwrites the file's last
                ' byte and a single zero byte is written after it. The recorded offset is where
                ' this record starts.
                MLbw.BaseStream.Seek(-1, SeekOrigin.End)

                'Add movie to it
                mpd.offset = MLbw.BaseStream.Position

                mpd.Write(MLbw, True, True)
                MLbw.Write(CType(0, Byte))
                If MLIsw IsNot Nothing Then
                    MLIsw.BaseStream.Seek(0, SeekOrigin.End)
                    MLIsw.WriteLine(CreateIDXKey(mpd))
                End If
            End If
        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String258)
        End Try
    End Sub

    ''' <summary>
    ''' With dontUpdateTimestamp set, the pre-write last-write time is put back and the creation
    ''' date is left alone. Otherwise, when setCreationDate is on, the creation time is set from
    ''' movieDate, and a date that cannot be parsed is only logged. File errors are logged, never
    ''' raised.
    ''' </summary>
    Private Sub HandleTimestamp(ByVal newFN As String, ByVal movieDate As String, ByVal lastWriteTime As Date)
        Try
            If dontUpdateTimestamp Then
                File.SetLastWriteTime(newFN, lastWriteTime)
                Exit Sub
            End If
            If setCreationDate Then
                Dim movDate As Date
                If MyDateTryParse(movieDate, movDate) Then
                    Dim dFileInfo As New FileInfo(newFN)
                    With dFileInfo
                        .CreationTime = movDate
                    End With
                Else
                    LogStatus(My.Resources.LA_Strings.LA_String259)
                End If
            End If
        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String260 & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one element per entry in XMLMappingData, in that order, with each entry's FieldIndex
    ''' choosing the value. Fields not matched by any case keep "N/A", and so does a year whose date
    ''' cannot be parsed.
    ''' </summary>
    Friend Sub WriteXML(ByVal mpd As MP4Data)
        Dim settings As Xml.XmlWriterSettings = New Xml.XmlWriterSettings
        Dim mp4XMLWriter As Xml.XmlWriter

        Try
            settings.Indent = True
            settings.IndentChars = vbTab
            settings.NewLineChars = crlf
            settings.NewLineOnAttributes = True

            settings.ConformanceLevel = Xml.ConformanceLevel.Auto
            Dim newFN As String = "c:\downloads\dummy.xml"
            mp4XMLWriter = Xml.XmlWriter.Create(newFN, settings)

            With mp4XMLWriter
                .WriteStartDocument()
                .WriteStartElement("details")

                For Each element In XMLMappingData

                    Dim val As String = "N/A"
                    Select Case element.FieldIndex
                        Case MP4FieldNumber.title
                            val = mpd.Title
                        Case MP4FieldNumber.year
                            Dim y As Date
                            If Date.TryParse(mpd.MovieDate, y) Then
                                val = y.Year.ToString
                            End If
                        Case MP4FieldNumber.shortDesc
                            val = mpd.ShortDescription
                        Case MP4FieldNumber.longDesc
                            val = mpd.LongDescription
                        Case MP4FieldNumber.art
                            val = mpd.CoverArtURL
                        Case MP4FieldNumber.rating
                            val = mpd.Rating
                        Case MP4FieldNumber.genre
                            val = mpd.Genre
                        Case MP4FieldNumber.director
                            val = mpd.Director
                        Case MP4FieldNumber.movie
                            ' The Kind test is case-insensitive here, so any casing of "TV Show"
                            ' is written as the item's own Kind text.
                            If mpd.Kind = "TV Show" Then
                                val = mpd.Kind
                            Else
                                val = "Movie"
                            End If
                        Case MP4FieldNumber.season
                            val = mpd.TVSeason.ToString
                        Case MP4FieldNumber.studio
                            val = mpd.Studio
                        Case MP4FieldNumber.album
                            val = mpd.album
                        Case MP4FieldNumber.albumartist
                            val = mpd.albumArtist
                        Case MP4FieldNumber.id
                            val = mpd.CNID.ToString
                        Case MP4FieldNumber.chapter
                            val = "not sure of format for chapters"
                        Case MP4FieldNumber.seriesName
                            val = mpd.TVShow
                        Case MP4FieldNumber.sorttitle
                            val = mpd.SortName
                        Case MP4FieldNumber.episode
                            val = mpd.TVEpisode.ToString
                    End Select
                    WriteNFOElement(mp4XMLWriter, element.XMLName, val, Nothing)
                Next
                .WriteEndElement()
                .WriteEndDocument()
                .Close()
            End With
        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String263 & ex.Message & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Writes an XML sidecar next to the media file, with the same base name and an .xml extension.
    ''' An existing file is replaced only if the user agrees.
    ''' </summary>
    Friend Sub WriteWDTVXML(ByVal mpd As MP4Data)

        'Movies are saved in an xml file in the same directory with the same name as the movies, but with the extension xml instead of mp4/m4v.

        'title
        'Movie title.
        'plot
        'Short description.
        'mpaa
        'MPAA rating.
        'genre
        'Genre.
        'director
        'Director.

        Dim movDate As Date
        Dim settings As Xml.XmlWriterSettings = New Xml.XmlWriterSettings
        Dim newFN As String
        Dim values(), csvString As String
        Dim sb As Text.StringBuilder

        Try
            settings.Indent = True
            settings.IndentChars = vbTab
            settings.NewLineChars = crlf
            settings.NewLineOnAttributes = True

            settings.ConformanceLevel = Xml.ConformanceLevel.Auto
            If mpd.Filename = "" Then
                LogError(My.Resources.LA_Strings.LA_String261)
                Exit Sub
            End If
            newFN = Path.ChangeExtension(mpd.Filename, ".xml")
            If File.Exists(newFN) AndAlso MyMsgBox(newFN & My.Resources.LA_Strings.LA_String262, MsgBoxStyle.YesNo, "") = Windows.Forms.DialogResult.No Then Exit Sub
            Using mp4XMLWriter As Xml.XmlWriter = Xml.XmlWriter.Create(newFN, settings)

                With mp4XMLWriter
                    .WriteStartDocument()
                    If Not noAttribution Then .WriteComment("This file created by MetaX for Windows")
                    .WriteStartElement("details")
                    Dim val As String
                    ' Genre is split on commas and joined with " / ", so "Drama, Comedy" becomes
                    ' "Drama / Comedy". An empty genre leaves only " / ", which fails the length
                    ' check, so no genre element is written.
                    If mpd.Genre IsNot Nothing Then
                        sb = New Text.StringBuilder
                        csvString = mpd.Genre
                        values = csvString.Split(","c)
                        For Each value In values
                            sb.Append(value.Trim & " / ")
                        Next
                        If sb.Length > 3 Then
                            sb.Remove(sb.Length - 3, 3)
                            val = sb.ToString
                            WriteNFOElement(mp4XMLWriter, "genre", val, Nothing)
                        End If
                    End If
                    WriteNFOElement(mp4XMLWriter, "id", mpd.CNID.ToString, Nothing)
                    WriteNFOElement(mp4XMLWriter, "plot", mpd.ShortDescription, Nothing)
                    WriteNFOElement(mp4XMLWriter, "overview", mpd.LongDescription, Nothing)
                    WriteNFOElement(mp4XMLWriter, "mpaa", mpd.Rating, Nothing)
                    If mpd.MovieDate IsNot Nothing AndAlso MyDateTryParse(mpd.MovieDate, movDate) Then
                        ' Despite its name, this element holds a full date padded as year-MM-dd,
                        ' for example "2001-07-04".
                        WriteNFOElement(mp4XMLWriter, "year", movDate.Year & "-" & movDate.Month.ToString("00") & "-" & movDate.Day.ToString("00"), Nothing)
                    End If
                    ' Minutes are written with two decimals in the current culture, so 95.5
                    ' minutes becomes "95.50".
                    WriteNFOElement(mp4XMLWriter, "runtime", mpd.duration.TotalMinutes.ToString("N2"), Nothing)
                    WriteNFOElement(mp4XMLWriter, "title", mpd.NameFromFormat("Title"), Nothing)
                    If mpd.Actors IsNot Nothing Then
                        sb = New Text.StringBuilder
                        csvString = mpd.Actors
                        If peopleSepChar Is Nothing Then
                            LogError("WriteWDTVXML: null peopleSepChar")
                            Exit Sub
                        End If
                        ' Only the first character of peopleSepChar is used to split the actor
                        ' list, which is rejoined with " / " in the same way as the genres.
                        values = csvString.Split(peopleSepChar.ToCharArray()(0))
                        For Each atr In values
                            sb.Append(atr.Trim & " / ")
                        Next
                        If sb.Length > 3 Then
                            sb.Remove(sb.Length - 3, 3)
                            val = sb.ToString
                            WriteNFOElement(mp4XMLWriter, "cast", val, Nothing)
                        End If
                    End If
                    WriteNFOElement(mp4XMLWriter, "director", mpd.Director, Nothing)
                    .WriteEndElement()
                    .WriteEndDocument()
                    .Close()
                End With
            End Using
        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String263 & ex.Message & ex.StackTrace)
        End Try
    End Sub

End Module
