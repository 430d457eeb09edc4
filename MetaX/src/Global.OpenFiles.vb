' Loads video files into the queue list view and resets the editing form. OpenDirectory gathers
' paths from a folder tree through the recursive ProcessFolder, and AddFilesToLV reads each path
' with a reader chosen by extension, stores the result as the Tag of a new queue item, and then
' fills the search box or switches to multi-selection menus. The shared flag killSwitch stops
' folder walks and loads between files, and CheckAvailVirtualMemory can set it when memory runs
' low. The decoding flag is held True while the form is filled or cleared. Option Compare Text
' makes every = and <> string comparison in these methods case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Threading

Partial Module [Global]

    'in terms of percent of virtual memory that we want available at all times

    Friend Sub RememberLastDirectory(s As String, dir As Boolean)
        ' When s is a file path rather than a folder, it is cut before its last Chr(92) so only
        ' the part ahead of it is kept. If there is no such character, s is kept whole.
        If Not dir Then
            Dim start As Integer = s.LastIndexOf(Chr(92))
            If start <> -1 Then
                s = s.Substring(0, start)
            End If
        End If
        ' The value is both persisted through SaveSetting and kept in the shared lastDir.
        SaveSetting("Preferences", "LastDir", s)
        lastDir = s
    End Sub

    ''' <summary>
    ''' Recursively appends to al every file under s whose extension is in exts. Files come before
    ''' subfolders, so al lists each folder's own files ahead of those of its children.
    ''' </summary>
    Friend Sub ProcessFolder(s As String, al As ArrayList)
        Dim subdirs() As String
        Dim sFileType As String

        ' List.Contains compares case-sensitively, unlike the = comparisons in this file, so a
        ' file ending in ".MP4" is not collected here even though AddFilesToLV would open it.
        Dim exts As New List(Of String)(New String() {".mp4", ".m4v", ".mov", ".mkv", ".avi", ".wmv"})

        Dim sFiles As String()

        Try
            sFiles = Directory.GetFiles(s)
        Catch ex As Exception
            ' If the folder cannot be listed, the error is logged and the folder and all its
            ' subfolders are skipped. The caller gets whatever was collected elsewhere.
            LogError(s & My.Resources.LA_Strings.LA_String553 & ", " & ex.Message)
            Exit Sub
        End Try

        For Each file As String In sFiles
            ' DoEvents keeps the window responsive during long walks and lets a cancel set
            ' killSwitch. Exit Sub leaves only this level, but killSwitch stays set, so each
            ' enclosing level also exits at its next check.
            Application.DoEvents()
            If killSwitch Then Exit Sub
            sFileType = Path.GetExtension(file)
            If exts.Contains(sFileType) Then
                al.Add(file)
            End If
        Next

        subdirs = Directory.GetDirectories(s)
        For Each d As String In subdirs
            Application.DoEvents()
            If killSwitch Then Exit Sub
            Dim start As Integer = d.LastIndexOf("\")
            If start <> -1 Then
                Dim thisDir As String = d.Substring(start + 1)
                ' A subfolder whose last path segment is "Deleted" is skipped in any letter case,
                ' together with everything below it.
                If thisDir = "Deleted" Then
                    GoTo skipit
                End If
            End If
            ' Recursion depth follows the folder nesting depth.
            ProcessFolder(d, al)
skipit:
        Next
    End Sub

    ''' <summary>
    ''' Returns the collected paths as a String array, which is empty when nothing matched or the
    ''' root could not be listed. The window title is changed before and after the walk, and
    ''' DoEvents lets each title repaint.
    ''' </summary>
    Friend Function OpenDirectory(dirName As String) As String()
        Dim al As New ArrayList

        MainForm.Text = My.Resources.LA_Strings.LA_String554
        Application.DoEvents()
        ProcessFolder(dirName, al)
        MainForm.Text = My.Resources.LA_Strings.LA_String555
        Application.DoEvents()
        Return al.ToArray(GetType(String))
    End Function

    ''' <summary>
    ''' Reads each path in s and adds one queue item per successfully read file. Folders in s are
    ''' skipped silently. fileType, when given, replaces defaultFileType in the shared
    ''' thisDefaultFileType for this load.
    ''' </summary>
    Friend Sub AddFilesToLV(s() As String, Optional fileType As String = "")
        'load file(s) into listview
        Dim lvi As ListViewItem
        Dim IoExt As String
        Dim fatts As IO.FileAttributes
        Dim basefname As String
        Dim mp4 As MP4Data = Nothing
        ' Passed by reference to each reader. After a read returns Nothing, it decides whether the
        ' user is asked to continue or the load simply stops.
        Dim canceled As Boolean    'set by the readers when the user cancels

        ' The cancel button's previous state is kept so it can be put back when the load ends or
        ' is cut short.
        Dim oldCancelEnabled As Boolean = theForm.btnCancel.Enabled
        Dim warnCount As Integer = 1500

        ' For example, 1501 paths trigger the prompt while 1500 do not. Answering No leaves
        ' without changing anything. Answering Yes also forces virtual-memory checking on for this
        ' load and afterwards.
        If s.Length > warnCount Then
            If MyMsgBox("Opening this many files at once runs a risk of data corruption, continue?", MsgBoxStyle.YesNo, "") = DialogResult.No Then Exit Sub
            If enableVMCheck = False Then
                MsgBox("Automatically turning on virtual memory checking.")
                enableVMCheck = True
            End If
        End If

        theForm.btnCancel.Enabled = True

        ' Held True for the whole loop and cleared only at the end of this method.
        decoding = True

        theForm.lvQueue.Focus()
        For Each l As ListViewItem In theForm.lvQueue.Items
            l.Selected = False
        Next

        If fileType = "" Then
            thisDefaultFileType = defaultFileType
        Else
            thisDefaultFileType = fileType
        End If

        For Each tf As String In s
            If enableVMCheck = True Then
                ' This check runs before every file, so a low-memory refusal stops the load before
                ' the next read and restores the cancel button.
                If CheckAvailVirtualMemory() = False Then
                    theForm.btnCancel.Enabled = oldCancelEnabled
                    Exit Sub
                End If
            End If

            ' killSwitch is consumed here: it is reset to False so the next operation does not
            ' start cancelled.
            If killSwitch Then
                killSwitch = False
                theForm.btnCancel.Enabled = oldCancelEnabled
                Exit Sub
            End If
            If Directory.Exists(tf) = False Then
                ' Paths longer than maxPathLength are reported and skipped without being opened.
                If tf.Length > maxPathLength Then
                    MsgBox(tf & My.Resources.LA_Strings.LA_String120)
                Else
                    Try
                        fatts = File.GetAttributes(tf)
                        IoExt = Path.GetExtension(tf)
                        ' The comparison is exact equality with Directory, not a flag test.
                        If fatts <> FileAttributes.Directory Then

                            ' Extensions match in any case. This list also accepts .asf, .m4a and
                            ' .m4b, which ProcessFolder does not collect. Other extensions are
                            ' logged and skipped, and mp4 keeps the value from the previous file.
                            If IoExt = ".mkv" Then
                                mp4 = ReadMKV(tf, canceled)
                            ElseIf IoExt = ".avi" Then
                                mp4 = ReadAVI(tf, canceled)
                            ElseIf IoExt = ".wmv" OrElse IoExt = ".asf" Then
                                mp4 = ReadWMV(tf, canceled)
                            ElseIf IoExt = ".mp4" OrElse IoExt = ".m4v" OrElse IoExt = ".mov" OrElse IoExt = ".m4a" OrElse IoExt = ".m4b" Then
                                mp4 = ReadMP4(tf, canceled)
                            Else
                                LogStatus(My.Resources.LA_Strings.LA_String121 & Path.GetExtension(tf))
                                Continue For
                            End If

                            If Not mp4 Is Nothing Then
                                mp4.Title = ProcessRemovalStrings(mp4.Title)
                                HandleForcesAndLinks(mp4)

                                basefname = GetBaseName(tf)
                                lvi = theForm.lvQueue.Items.Add(basefname)
                                ' The group caption counts every item in the queue, including
                                ' items present before this call, and uses the singular only for
                                ' exactly one.
                                If MainForm.lvQueue.Items.Count = 1 Then
                                    MainForm.gbQueue.Text = "Queue (1 item)"
                                Else
                                    MainForm.gbQueue.Text = "Queue (" & MainForm.lvQueue.Items.Count & " items)"
                                End If
                                theForm.lvQueue.EnsureVisible(theForm.lvQueue.Items.Count - 1)
                                If dontReplaceSearch = False Then
                                    ' Dots and underscores in the show name become spaces, so
                                    ' "My.Show_Name" becomes "My Show Name", unless
                                    ' dontReplaceSearch is set.
                                    If mp4.TVShow <> "" Then
                                        mp4.TVShow = mp4.TVShow.Replace(".", " ").Replace("_", " ")
                                    End If
                                End If
                                ' The queue item's Tag carries the value returned by Clone(True),
                                ' and later selection code reads its data from there.
                                lvi.Tag = mp4.Clone(True)
                                ' Because decoding is still True here unless something during the
                                ' read cleared it, new items are normally left unselected.
                                If decoding = False Then
                                    lvi.Selected = True
                                End If
                                Application.DoEvents()
                            Else
                                ' A read that returns Nothing with canceled False lets the user
                                ' continue or stop. With canceled True the load stops without
                                ' asking.
                                If canceled = False Then
                                    If MyMsgBox("An error occured reading " & tf & ".  Continue loading files?", MsgBoxStyle.YesNo, "") = DialogResult.No Then
                                        LogStatus("Loading stopped.")
                                        Exit Sub
                                    End If
                                Else
                                    Exit Sub
                                End If

                            End If
                        End If
                    Catch ex As UnauthorizedAccessException
                        ' Unreadable or missing files are logged and the loop moves on to the next
                        ' path. Any other exception is logged with its stack trace in the same
                        ' way.
                        LogError(My.Resources.LA_Strings.LA_String122 & tf & My.Resources.LA_Strings.LA_String123)
                        Continue For
                    Catch ex As FileNotFoundException
                        LogError(tf & My.Resources.LA_Strings.LA_String124)
                        Continue For
                    Catch ex As Exception
                        LogError(My.Resources.LA_Strings.LA_String125 & tf & My.Resources.LA_Strings.LA_String126 & ex.Message & ex.StackTrace)
                        Continue For
                    End Try
                End If
            End If
        Next

        ' The branch is chosen by the total queue size and by mp4, which holds the result for the
        ' last file that was read. With an empty queue nothing is changed.
        If theForm.lvQueue.Items.Count = 0 Then
        ElseIf theForm.lvQueue.Items.Count = 1 AndAlso Not mp4 Is Nothing Then
            MultiSelectionMenus(True)
            If mp4.Kind = "TV Show" AndAlso mp4.TVShow <> "" Then
                theForm.tbMovieName.Text = mp4.TVShow
                theForm.tbShow.Text = mp4.TVShow
            ElseIf mp4.Kind = "TV Show" AndAlso mp4.searchTerm <> "" Then
                theForm.tbMovieName.Text = mp4.searchTerm
            ElseIf Not mp4.Title Is Nothing Then
                If dontReplaceSearch Then
                    theForm.tbMovieName.Text = mp4.Title
                Else
                    theForm.tbMovieName.Text = mp4.Title.Replace(".", " ").Replace("_", " ")
                End If
            Else
                theForm.tbMovieName.Text = ""
            End If
        Else
            ' With several items, or a single item when no file was read in this call, the form
            ' switches to multi-selection menus and mp4 is rebuilt from GetMpdFromTags.
            MultiSelectionMenus(False)
            mp4 = GetMpdFromTags()
        End If

        theForm.btnCancel.Enabled = oldCancelEnabled
        decoding = False
    End Sub

    ''' <summary>
    ''' Returns False when memory is low and the user chooses to stop. Returns True when checking is
    ''' off, memory is sufficient, or the user chooses to continue.
    ''' </summary>
    Friend Function CheckAvailVirtualMemory() As Boolean
        'This is done because files are loaded into memory until an operation is complete -- waiting to write out, finished searching, etc.  If
        'the program gets too far ahead of the operator, it can cause problems on deployments with small amounts of physical memory.

        If enableVMCheck = False Then
            Return True
        End If

        ' Two measurements are used, depending on the OS major version, and both are compared
        ' against the same VMMinimum.
        If Environment.OSVersion.Version.Major < 11 Then
            Dim ci As New Microsoft.VisualBasic.Devices.ComputerInfo()
            Dim AvMem As ULong = ci.AvailableVirtualMemory
            Dim TotMem As ULong = ci.TotalVirtualMemory

            ' The ratio becomes a percentage: 2 GB free of 8 GB total gives 25, which is then
            ' compared with VMMinimum.
            If ((AvMem * 100) / TotMem) < VMMinimum Then
                If MyMsgBox("System is running low on virtual memory!  This is due to too many files being processed at once.  It is STRONGLY recommended that you exit MetaX and process fewer files in the next run.  Failure to do this can result in data corruption.  Continue anyway?", MsgBoxStyle.YesNo, "") = DialogResult.No Then
                    ' Only this branch sets killSwitch on refusal. The other branch just returns
                    ' False, which AddFilesToLV treats the same way.
                    killSwitch = True
                    Return False
                End If
            End If
        Else

            Dim AvMem As Integer = AvailableVM()

            If AvMem < VMMinimum Then
                If MyMsgBox("System is running low on virtual memory!  This is due to too many files being processed at once.  It is STRONGLY recommended that you exit MetaX and process fewer files in the next run.  Failure to do this can result in data corruption.  Continue anyway?", MsgBoxStyle.YesNo, "") = DialogResult.No Then
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Resets every metadata field and its check box to empty or unselected. decoding is held True
    ''' during the reset and cleared at the end.
    ''' </summary>
    Friend Sub ClearDisplay(Optional clearResultsQ As Boolean = True)

        decoding = True

        theForm.tbTitle.Text = ""
        theForm.cbTitle.Checked = False
        theForm.tbActors.Text = ""
        theForm.cbActors.Checked = False
        theForm.tbDate.Text = ""
        theForm.cbDate.Checked = False
        Try
            theForm.tbShortDescription.Text = ""
            'Using rtf here seems to break .SelectionFont, so we have to set it specifically
            theForm.tbShortDescription.SelectionStart = 0
            theForm.tbShortDescription.SelectionLength = 0
            theForm.tbShortDescription.SelectionFont = rfont
            theForm.cbShortDescription.Checked = False
            theForm.lShortDescription.Text = My.Resources.LA_Strings.LA_String127
            theForm.tbLongDescription.Text = ""
            theForm.tbLongDescription.SelectionStart = 0
            theForm.tbLongDescription.SelectionLength = 0
            theForm.tbLongDescription.SelectionFont = rfont
            theForm.cbLongDescription.Checked = False
            theForm.lLongDescription.Text = My.Resources.LA_Strings.LA_String128
        Catch ex As Exception
            ' A failure while resetting the description boxes is logged, and the rest of the
            ' fields are still cleared.
            LogStatus("Error clearing description fields.")
            'an error is thrown if we resize the window really tiny and move to another file
            'in ms's implementation of richedit.  Nothing we can do about that.  It's because
            'we can't leave the tiniest little box open.  We can only prevent the exception
            'if the file was all here or all not here.
        End Try
        theForm.cbHD.Checked = False
        theForm.cbCNID.Checked = False
        theForm.cbIMDBID.Checked = False
        ' The current cover is disposed only when it differs from defaultCover, so the shared
        ' default image is never disposed.
        If Not theForm.pbCover.Image Is Nothing AndAlso theForm.pbCover.Image IsNot defaultCover Then
            theForm.pbCover.Image.Dispose()
            theForm.pbCover.Image = defaultCover
        End If
        theForm.pbCover.Image = defaultCover
        theForm.cbCover.Checked = False
        theForm.tbCoverSize.Text = ""
        theForm.lbGenre.SelectedIndex = -1
        theForm.cbGenre.Checked = False
        theForm.cmbRating.SelectedIndex = -1
        theForm.cbRating.Checked = False
        theForm.srStars.Value = 0
        theForm.cbStars.Checked = False
        theForm.cmbKind.SelectedIndex = -1
        theForm.cbKind.Checked = False
        theForm.tbDirector.Text = ""
        theForm.cbDirector.Checked = False
        theForm.tbProducer.Text = ""
        theForm.cbProducer.Checked = False
        theForm.cbStudio.Checked = False
        theForm.tbStudio.Text = ""
        theForm.cbCopyright.Checked = False
        theForm.tbCopyright.Text = ""
        theForm.tbCast.Text = ""
        theForm.cbCast.Checked = False
        theForm.tbScreenWriter.Text = ""
        theForm.cbScreenWriter.Checked = False
        theForm.tbShow.Text = ""
        theForm.cbShow.Checked = False
        theForm.tbSeason.Text = ""
        theForm.tbSeriesDescription.Text = ""
        theForm.cbSeriesDescription.Checked = False
        theForm.cbSeason.Checked = False
        theForm.tbEpisodeID.Text = ""
        theForm.cbEpisodeID.Checked = False
        theForm.tbEpisode.Text = ""
        theForm.cbEpisode.Checked = False
        theForm.tbTVNetwork.Text = ""
        theForm.cbTVNetwork.Checked = False
        theForm.cbChapters.Checked = False
        theForm.dgvChapters.Rows.Clear()
        theForm.tbEpisodeURL.Text = ""
        theForm.cbEpisodeURL.Checked = False
        theForm.tbCategory.Text = ""
        theForm.cbCategory.Checked = False
        theForm.tbKeyword.Text = ""
        theForm.cbKeyword.Checked = False
        theForm.cmbAdvisory.SelectedIndex = -1
        theForm.cbAdvisory.Checked = False
        theForm.cmbPodcast.SelectedIndex = -1
        theForm.cbPodcast.Checked = False
        theForm.tbCopyright.Text = ""
        theForm.cbCopyright.Checked = False
        theForm.tbGrouping.Text = ""
        theForm.cbGrouping.Checked = False
        theForm.tbTrackStart.Text = ""
        theForm.tbTrackEnd.Text = ""
        theForm.cbTrack.Checked = False
        theForm.tbDiskStart.Text = ""
        theForm.tbDiskEnd.Text = ""
        theForm.cbDisk.Checked = False
        theForm.cmbGapless.SelectedIndex = -1
        theForm.cbGapless.Checked = False
        theForm.cmbCompilation.SelectedIndex = -1
        theForm.cbCompilation.Checked = False

        theForm.cbEncoding.Checked = False
        theForm.tbEncoding.Text = ""
        theForm.cbEncodedBy.Checked = False
        theForm.tbEncodedBy.Text = ""

        theForm.cbComment.Checked = False
        theForm.tbComment.Text = ""

        theForm.cbAlbum.Checked = False
        theForm.tbAlbum.Text = ""
        theForm.cbAlbumArtist.Checked = False
        theForm.tbAlbumArtist.Text = ""

        theForm.tbTagName.Text = ""
        theForm.tbTagArtist.Text = ""
        theForm.tbTagShow.Text = ""

        theForm.tbTagName.Text = ""
        theForm.tbTagSortArtist.Text = ""
        theForm.cbTagSortName.Checked = False
        theForm.tbTagSortName.Text = ""
        theForm.cbTagSortArtist.Checked = False
        theForm.tbTagSortArtist.Text = ""
        theForm.cbTagSortArtist.Checked = False
        theForm.tbTagSortAlbumArtist.Text = ""
        theForm.cbTagSortAlbumArtist.Checked = False
        theForm.tbTagSortAlbum.Text = ""
        theForm.cbTagSortAlbum.Checked = False
        theForm.tbTagSortShow.Text = ""
        theForm.cbTagSortShow.Checked = False
        theForm.tbMovieName.Text = ""

        ' Passing False keeps the search results list while clearing the rest of the form.
        If clearResultsQ = True Then theForm.lvResults.Items.Clear()
        theForm.cmbHD.SelectedIndex = -1
        theForm.cbHD.Checked = False
        theForm.tbCNID.Text = ""
        theForm.tbIMDBID.Text = ""

        theForm.cbCNID.Checked = False
        theForm.cbIMDBID.Checked = False

        decoding = False
    End Sub

    ''' <summary>
    ''' Acts only while the search button shows the running-search caption. The Finally block puts
    ''' back SearchButtonText on every exit path, including the early Exit Sub.
    ''' </summary>
    Friend Sub StopSearchs()
        If theForm.btnSearchGo.Text = My.Resources.LA_Strings.LA_String129 Then
            Try
                killSearch = True
                ' Up to 30 passes of 100 ms each, about 3 seconds, for the searches to notice
                ' killSearch. The method returns early only when the TVDB, TMDB and iTunes flags
                ' all report finished.
                For i As Integer = 0 To 5 * 6 - 1 'so that we can break out early, TVDB doesn't take that long
                    Thread.Sleep(100)
                    If TVDBDied AndAlso TMDBDied AndAlso iTunesDied Then
                        Exit Sub
                    End If
                Next
                ' Any search thread still alive after the wait is aborted, and Join blocks until
                ' it has ended before the next thread is handled.
                If Not tTVDBSearch Is Nothing AndAlso tTVDBSearch.IsAlive AndAlso tTVDBSearch.Name IsNot Nothing Then
                    tTVDBSearch.Abort()
                    tTVDBSearch.Join()
                End If
                If Not tTMDBSearch Is Nothing AndAlso tTMDBSearch.IsAlive AndAlso tTMDBSearch.Name IsNot Nothing Then
                    tTMDBSearch.Abort()
                    tTMDBSearch.Join()
                End If
                If Not tTVMazeSearch Is Nothing AndAlso tTVMazeSearch.IsAlive AndAlso tTVMazeSearch.Name IsNot Nothing Then
                    tTVMazeSearch.Abort()
                    tTVMazeSearch.Join()
                End If
                If Not tiTunesSearch Is Nothing AndAlso tiTunesSearch.IsAlive AndAlso tiTunesSearch.Name IsNot Nothing Then
                    tiTunesSearch.Abort()
                    tiTunesSearch.Join()
                End If
            Finally
                theForm.btnSearchGo.Text = SearchButtonText
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Appends the ratings of every entry in countryRatings whose abbreviation matches country in
    ''' any case. Existing combo items are not cleared, and an unmatched country adds nothing.
    ''' </summary>
    Friend Sub fillRatings(ByRef cmb As ComboBox, country As String)
        For Each cr As CountryRating In countryRatings
            If cr.abbr.ToLower = country.ToLower Then
                For Each r As knownRatingsData In cr.ratings
                    cmb.Items.Add(r)
                Next
            End If

        Next

    End Sub

    ''' <summary>
    ''' When ellipsize is on and s is longer than maxLen, the result is exactly maxLen characters
    ''' long. For example, a 12-character string with maxLen 10 keeps 6 characters plus " ...". This
    ''' requires maxLen of at least 4, or Substring throws.
    ''' </summary>
    Friend Function EllipsizeString(s As String, maxLen As Integer) As String
        If ellipsize AndAlso s.Length > maxLen Then
            Return s.Substring(0, maxLen - 4) & " ..."
        Else
            Return s
        End If
    End Function

End Module
