' Handlers for the main form's toolbar and menu, plus the search machinery they start. The user
' can grab covers, auto-tag, watch a folder, toggle and write queue items, and search online
' sources. A search click starts up to four STA threads. Each thread reads UI state through
' Invoke-marshalled getters and posts results back through SetLviItem. Each thread sets its own
' Died flag, and whichever finishes last restores the search button's text. Option Compare Text
' makes every = and Select Case string test case-insensitive, so ".MP4" matches ".mp4".
Option Compare Text

Imports System
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Web
Imports System.Net.Sockets
Imports Microsoft.Win32

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' With several queue items selected, one time offset is applied to each item. With zero or one
    ''' selected, the movie player dialog is used instead.
    ''' </summary>
    Private Sub tsbGrabber_Click(sender As System.Object, e As System.EventArgs) Handles tsbGrabber.Click
        ' Several selected items skip the player entirely and grab a frame at the chosen offset
        ' for each item.
        If lvQueue.SelectedItems.Count > 1 Then
            Dim JGO As New JustGrabOffset
            If JGO.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The offset is counted in seconds. For example, 1 hour, 2 minutes and 3 seconds
                ' gives 3600 + 120 + 3 = 3723.
                Dim offset As Integer = Convert.ToInt32(JGO.nudHours.Value * 3600 + JGO.nudMinutes.Value * 60 + JGO.nudSeconds.Value)
                For Each lvi As ListViewItem In lvQueue.SelectedItems
                    Dim mpdv2 As MP4Data = CType(lvi.Tag, MP4Data)
                    JustGrabImage(mpdv2, offset)
                    lvi.Tag = mpdv2
                Next
            End If
        Else
            ' Any failure in the player path, including a dialog that produced no image, shows one
            ' message and leaves the tags unchanged.
            Try
                Dim MP As New MoviePlayer
                ' Any result other than Cancel is accepted, and the grabbed bitmap becomes the
                ' cover of every selected item.
                If MP.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
                    For i As Integer = 0 To lvQueue.SelectedItems.Count - 1
                        Dim mpdv2 As MP4Data = CType(lvQueue.SelectedItems(i).Tag, MP4Data)
                        ' Selected rows whose Tag holds no MP4Data are skipped rather than given a
                        ' cover.
                        If mpdv2 Is Nothing Then Continue For
                        mpdv2.Cover = BitmapToByteArray(MP.grabbedCover)
                        lvQueue.SelectedItems(i).Tag = mpdv2
                    Next
                    ' The size box and preview show the grabbed image itself, not the byte array
                    ' stored in the tags.
                    tbCoverSize.Text = MP.grabbedCover.Width & " x " & MP.grabbedCover.Height
                    pbCover.Image = MP.grabbedCover
                End If
            Catch ex As Exception
                MsgBox(LA_String564)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Prepares auto-tagging and then hands it to AutoTimer, which starts its first tick after 500
    ''' ms. It starts in atState.Start at entry 0, with confirmations suppressed and both list views
    ''' disabled.
    ''' </summary>
    Private Sub tsbAutoTag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbAutoTag.Click
        autoSearch = False
        inAutoTag = True
        lvResults.Items.Clear()
        lvResults.Enabled = False
        lvQueue.Enabled = False
        ' The equality tests match Alt alone or Shift alone, not combinations. Either key, or an
        ' empty queue, runs the Open command first. If that Open sets killSwitch, the run is
        ' abandoned.
        If Control.ModifierKeys = Keys.Alt OrElse Control.ModifierKeys = Keys.Shift OrElse lvQueue.Items.Count = 0 Then
            tsbOpen_Click(Nothing, Nothing)
            If killSwitch Then Exit Sub
        End If
        ' The current noConfirms value is kept in noConfirm before confirmations are forced off
        ' for the run.
        noConfirm = noConfirms
        noConfirms = True
        tsbAutoTag.Enabled = False
        autoTagState = atState.Start
        AutoTimer.Interval = 500
        autoTagEntry = 0
        ' Every queue item is deselected, so the run begins from a clean selection.
        For Each lvi As ListViewItem In lvQueue.Items
            lvi.Selected = False
        Next
        btnCancel.Enabled = True
        AutoTimer.Start()
    End Sub

    ''' <summary>
    ''' One click starts a folder watch and the next click stops it. A non-empty watchPath marks the
    ''' watch as running.
    ''' </summary>
    Private Sub tsbWatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbWatch.Click
        Dim fb As New FolderBrowserDialog
        ' Watching is allowed only when all four save-in-folder and tag-and-delete options are on
        ' and writeAfterAutoTag is set. Otherwise a message is shown and nothing changes.
        If Not (saveTaggedInDirMovie AndAlso saveTaggedInDirTV AndAlso tagAndDeleteMovie AndAlso tagAndDeleteTV) OrElse Not writeAfterAutoTag Then
            MsgBox(LA_String565)
        Else
            ' Stopping detaches FileAdded from watchAutoTag.Created, re-enables Auto Tag and Open,
            ' and clears watchPath.
            If watchPath <> "" Then
                RemoveHandler watchAutoTag.Created, AddressOf FileAdded
                tsbAutoTag.Enabled = True
                tsbOpen.Enabled = True
                LogStatus(LA_String566 & watchPath & LA_String567)
                watchPath = ""
                Exit Sub
            Else
                ' Search sources are saved before the watch begins.
                SaveSearchSources()
                If lastDir = "" Then
                    fb.SelectedPath = Environment.CurrentDirectory
                Else
                    fb.SelectedPath = lastDir
                End If
                ' With Shift held alone, the path is typed into a text dialog instead of being
                ' picked in the folder browser.
                If Control.ModifierKeys = Keys.Shift Then
                    Dim AP As New AddPreset
                    AP.Label1.Text = LA_String556
                    AP.Text = LA_String557
                    If AP.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        watchPath = AP.tbPresetName.Text
                        startWatch()
                    End If
                ElseIf fb.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    watchPath = fb.SelectedPath
                    startWatch()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reuses an open archive window when one can be found by its title; otherwise a new one is
    ''' opened.
    ''' </summary>
    Private Sub tsbArchive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbArchive.Click
        If archiveOpen Then
            ' FindWindowA looks the window up by its caption. If archiveOpen is set but no such
            ' window exists, execution falls through and opens a new one.
            Dim archiveWindow As IntPtr = FindWindowA(Nothing, LA_String568)
            If archiveWindow <> IntPtr.Zero Then
                BringWindowToTop(archiveWindow)
                Exit Sub
            End If
        End If
        ' archiveOpen is set before Show, so a second click finds the window through the lookup
        ' above.
        Dim pArchive As New frmArchive
        archiveOpen = True
        pArchive.Show()
    End Sub

    ''' <summary>
    ''' Opens the default browser on a title search for the current movie name. An empty name does
    ''' nothing, and launch errors are logged instead of raised.
    ''' </summary>
    Private Sub tsbIMDBBrowser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbIMDBBrowser.Click
        Try
            If tbMovieName.Text <> "" Then
                ' EscapeDataString percent-encodes spaces and reserved characters, so the name
                ' fits safely into the query string.
                Dim x As String = Uri.EscapeDataString(tbMovieName.Text)
                Process.Start("http://www.imdb.com/find?s=tt&q=" & x & "&x=0&y=0")
            End If
        Catch ex As Exception
            LogError(LA_String569 & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Flips the toggle state of the selected queue items and mirrors that state in the field
    ''' checkboxes through SetToggles.
    ''' </summary>
    Private Sub tsbToggle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbToggle.Click
        ' Shift counts only when it is the sole modifier pressed.
        Dim shiftKey As Boolean = (Control.ModifierKeys = Keys.Shift)
        If lvQueue.SelectedItems.Count = 0 Then
            LogStatus(LA_String570)
            Exit Sub
        End If
        ' With several items selected, any untoggled item turns all of them on, and only an
        ' all-toggled selection turns them all off. For example, with 2 of 3 items toggled, all 3
        ' become toggled.
        If lvQueue.SelectedItems.Count > 1 Then
            Dim allToggled As Boolean = True
            For Each lvi As ListViewItem In lvQueue.SelectedItems
                If Not CType(lvi.Tag, MP4Data).toggle Then
                    allToggled = False
                    Exit For
                End If
            Next
            If allToggled Then
                SetToggles(CheckState.Unchecked, True, shiftKey)
            Else
                SetToggles(CheckState.Checked, True, shiftKey)
            End If
            ' The toggle state is saved to tags through SaveMpdFieldToTags before each item's
            ' toggle flag is set to the new value.
            SaveMpdFieldToTags(FieldNumber.ToggleState, True, False)
            For Each lvi As ListViewItem In lvQueue.SelectedItems
                CType(lvi.Tag, MP4Data).toggle = Not allToggled
            Next
        Else
            ' A single item simply inverts its own flag. The tooltip changes to describe the
            ' opposite action.
            Dim isToggled As Boolean = CType(lvQueue.SelectedItems(0).Tag, MP4Data).toggle
            isToggled = Not isToggled
            CType(lvQueue.SelectedItems(0).Tag, MP4Data).toggle = isToggled
            If isToggled Then
                tsbToggle.ToolTipText = LA_String98
            Else
                tsbToggle.ToolTipText = LA_String92
            End If
            If isToggled Then
                SetToggles(CheckState.Checked, True, shiftKey)
            Else
                SetToggles(CheckState.Unchecked, True, shiftKey)
            End If
            ' Image 0 marks the row in the queue. The write loop treats rows with image 0 as ones
            ' to write.
            If lvQueue.SelectedItems.Count = 1 Then lvQueue.SelectedItems(0).ImageIndex = 0
        End If
        tbTitle.Focus()
    End Sub

    ''' <summary>
    ''' Writes the queue to files. Ctrl+Alt switches to the mode that strips tags instead. In
    ''' virtual-entry mode, only the movie library entry is updated.
    ''' </summary>
    Private Sub tsbWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbWrite.Click
        Dim selectedOnly As Boolean
        Dim success As Boolean
        ' A virtual entry is never written to a file. It goes to the library under the fixed name
        ' "Virtual Entry", then its toggles are cleared and it is redisplayed.
        If virtualEntries Then
            Dim flagBackup As Byte = MLFlag
            ' Bit &H10 is set in MLFlag only for the UpdateMovieLibrary call, and the previous
            ' value is restored afterwards.
            MLFlag = MLFlag Or &H10
            virtualMpd.Filename = "Virtual Entry"
            UpdateMovieLibrary(virtualMpd)
            MLFlag = flagBackup
            ClearToggles(virtualMpd)
            DecodeMPD(virtualMpd, True)
            Exit Sub
        End If
        ' The masks test each key on its own, so Ctrl+Alt still selects tag stripping when Shift
        ' is also held.
        If (Control.ModifierKeys And Keys.Alt) = Keys.Alt AndAlso (Control.ModifierKeys And Keys.Control) = Keys.Control Then
            selectedOnly = True
        End If
        ' Answering No cancels the pending shutdown for this write only; the write itself still
        ' runs.
        If shutSystemDownOnWrite Then
            If MsgBox(LA_String571, MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                shutSystemDownOnWrite = False
            End If
        End If
        ' Over maxFilesToTag (250) queue items with the memory check off, a Yes answer cancels the
        ' write.
        If lvQueue.Items.Count > maxFilesToTag AndAlso Not enableVMCheck AndAlso MsgBox(LA_String572 & LA_String573 & LA_String574 & LA_String575, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            Exit Sub
        End If
        ' killSwitch is cleared before the loops. btnCancel can set it again, and DoEvents lets
        ' that click be processed.
        killSwitch = False
        btnCancel.Enabled = True
        Application.DoEvents()
        ' Tag stripping needs a confirmation. It then walks the queue, removes tags by file
        ' extension, purges covers and replaces each Tag with an empty MP4Data.
        If selectedOnly Then
            Dim proceed As DialogResult = MyMsgBox(LA_String576, MsgBoxStyle.YesNo, "")
            If proceed = DialogResult.No Then Exit Sub
            PurgeCache()
            ClearDisplay(False)
            LockItemUpdate(True, "")
            For Each lvi As ListViewItem In lvQueue.Items
                If killSwitch Then
                    killSwitch = False
                    Exit For
                End If
                ' A failed virtual-memory check stops the whole pass and unlocks item updates
                ' first.
                If Not CheckAvailVirtualMemory() Then
                    LockItemUpdate(False, "")
                    Exit Sub
                End If
                Dim reEncode As Boolean = False
                lvQueue.EnsureVisible(lvi.Index)
                Dim mpd As MP4Data = CType(lvi.Tag, MP4Data)
                ' The extension decides which tag remover runs. Extensions not listed are left
                ' untouched, apart from the cover purge and Tag reset below.
                Dim ext As String = System.IO.Path.GetExtension(mpd.Filename)
                lvi.ImageIndex = 1
                Select Case ext
                    Case ".mp4", ".m4v"
                        If MP4V2NukeTags(mpd) Then reEncode = True
                    Case ".mkv"
                        If MKVNukeTags(mpd) Then reEncode = True
                    Case ".wmv", ".asf"
                        If WMVNukeTags(mpd) Then reEncode = True
                    Case ".avi"
                        If AVINukeTags(mpd) Then reEncode = True
                End Select
                ' A fresh MP4Data replaces the old one, so the status message below reports the
                ' new object's Filename.
                PurgeCovers(mpd)
                mpd = New MP4Data
                lvi.Tag = mpd
                ' With the memory check on, stripped items leave the queue and the group title
                ' count is updated. Otherwise they stay and are marked with image 2.
                If enableVMCheck Then
                    lvQueue.Items.Remove(lvi)
                    gbQueue.Text = "Queue (" & lvQueue.Items.Count & " items)"
                Else
                    lvi.ImageIndex = 2
                    ClearDisplay(True)
                    LogStatus(LA_String577 & mpd.Filename)
                End If
                Application.DoEvents()
            Next
            LockItemUpdate(False, "")
            Exit Sub
        Else
            ' Rows are written only when gauntlet is set and the row has a Tag. They also need
            ' image 0 or autoCheckAll.
            For Each lvi As ListViewItem In lvQueue.Items
                If gauntlet AndAlso lvi.Tag IsNot Nothing Then
                    If lvi.ImageIndex = 0 OrElse autoCheckAll Then
                        If killSwitch Then
                            killSwitch = False
                            Exit For
                        End If
                        ' success is overwritten for each written row, so the final notifications
                        ' depend only on the last write.
                        success = WriteSelectedEntry(lvi)
                        If clearQAfterWrite Then
                            lvQueue.Items.Remove(lvi)
                        End If
                    End If
                End If
            Next
        End If
        ' Cancel is disabled here in the normal write path. The strip path exits earlier.
        btnCancel.Enabled = False
        If success Then
            If mooWhenDone Then
                ' The sound stream is rewound after Play, so the next completion plays it from the
                ' start.
                Dim mooY As New Media.SoundPlayer(mooSound)
                mooY.Play()
                mooSound.Seek(0, IO.SeekOrigin.Begin)
            End If
            If appleTVSync Then SyncAppleTV()
            If shutSystemDownOnWrite Then
                ' The Windows shutdown command is run with /s and a /c message wrapped in q on
                ' both sides, then the form closes.
                Process.Start("ShutDown", "/s /c " & q & LA_String580 & q)
                Me.Close()
            End If
        ElseIf registeredUser Then
            LogStatus(LA_String581)
        Else
            LogStatus(LA_String582)
        End If
        ' shutDownOnWrite closes the form whether or not the last write succeeded.
        If shutDownOnWrite Then Me.Close()
    End Sub

    ''' <summary>
    ''' The form font is applied again after the dialog closes, so a font change made in preferences
    ''' takes effect immediately.
    ''' </summary>
    Private Sub tsbPreferences_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbPreferences.Click
        Dim preferences As New Preferences
        preferences.ShowDialog()
        SetFont(Me, formFont)
    End Sub

    Private Sub tsbHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbHelp.Click
        Dim aboutForm As New HelpAbout
        HelpAbout.ShowDialog()
    End Sub

    ''' <summary>
    ''' The menu items below reuse the toolbar handlers, passing Nothing for sender and event
    ''' arguments.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        tsbOpen_Click(Nothing, Nothing)
    End Sub

    Private Sub ToggleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToggleToolStripMenuItem.Click
        tsbToggle_Click(Nothing, Nothing)
    End Sub

    Private Sub WriteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WriteToolStripMenuItem.Click
        tsbWrite_Click(Nothing, Nothing)
    End Sub

    Private Sub PreferencesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreferencesToolStripMenuItem.Click
        tsbPreferences_Click(Nothing, Nothing)
    End Sub

    Private Sub HelpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripMenuItem.Click
        tsbHelp_Click(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' The button's text doubles as its state. While it shows SearchButtonText, a click starts a
    ''' search; any other text means a search is running, and a click stops it.
    ''' </summary>
    Friend Sub btnSearchGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearchGo.Click
        ' An empty movie name does not start a search. It still goes to StopSearchs through the
        ' Else branch.
        If btnSearchGo.Text = SearchButtonText AndAlso tbMovieName.Text <> "" Then
            ' In virtual mode, CheckKind runs on a temporary entry named after the search text to
            ' pick the kind shown in cmbKind.
            If virtualEntries Then
                Dim mpd As New MP4Data
                mpd.Filename = tbMovieName.Text
                thisDefaultFileType = defaultFileType
                Dim canceled As Boolean
                If CheckKind(mpd, canceled) Then
                    cmbKind.SelectedItem = mpd.Kind
                End If
            End If
            ' Disabled sources get their Died flag set to True, so completion checks treat them as
            ' already finished.
            If Not getTVDB AndAlso Not getTMDB AndAlso Not getiTunes AndAlso Not getTVMaze Then
                MsgBox("No search sources enabled!")
            Else
                lvResults.Items.Clear()
                SetiTunesCoverArtToQueue(Nothing)
                SetiTunesCoverArtURLToQueue("")
                killSearch = False
                ClearCaches()
                ' A single selected item with a title is listed first as a local result, built
                ' from its own title format.
                If lvQueue.SelectedItems.Count = 1 Then
                    Dim QueueMpd As MP4Data
                    QueueMpd = CType(lvQueue.SelectedItems(0).Tag, MP4Data)
                    If QueueMpd.Title <> "" Then SetLviItem(QueueMpd.NameFromFormat("Title"), QueueMpd, SearchTypes.Local, Nothing)
                End If
                If getTVDB Then
                    tTVDBSearch = New Thread(AddressOf TVDBSearch)
                    ' Each source runs on its own STA thread. The threads reach the UI only
                    ' through the Invoke-based helpers below.
                    tTVDBSearch.SetApartmentState(ApartmentState.STA)
                    tTVDBSearch.Start()
                Else
                    TVDBDied = True
                End If
                If getTMDB Then
                    tTMDBSearch = New Thread(AddressOf TMDBSearch)
                    tTMDBSearch.SetApartmentState(ApartmentState.STA)
                    tTMDBSearch.Start()
                Else
                    TMDBDied = True
                End If
                If getiTunes Then
                    tiTunesSearch = New Thread(AddressOf iTunesSearch)
                    tiTunesSearch.SetApartmentState(ApartmentState.STA)
                    tiTunesSearch.Start()
                Else
                    iTunesDied = True
                End If
                If getTVMaze Then
                    tTVMazeSearch = New Thread(AddressOf TVMazeSearch)
                    tTVMazeSearch.SetApartmentState(ApartmentState.STA)
                    tTVMazeSearch.Start()
                Else
                    TVMazeDied = True
                End If
                ' The button now shows the in-progress text until the last thread restores
                ' SearchButtonText.
                btnSearchGo.Text = LA_String129
            End If
        Else
            StopSearchs()
        End If
    End Sub

    ''' <summary>
    ''' Adds one search result row and may be called from any thread. A non-null mpd gives a row
    ''' tagged with a clone of it. Otherwise the row is tagged with the series fields from tvSeries.
    ''' </summary>
    Friend Sub SetLviItem(ByVal text As String, ByVal mpd As MP4Data, ByVal image As Integer, ByVal tvSeries As TVDBSeries)
        ' Results that arrive after a stop are dropped once killSearch is set.
        If killSearch Then Exit Sub
        ' Background threads re-enter this method on the UI thread. Invoke failures are ignored,
        ' so a late result is simply lost.
        If lvResults.InvokeRequired Then
            Dim d As New SetLVICallback(AddressOf SetLviItem)
            Try
                Me.Invoke(d, New Object() {text, mpd, image, tvSeries})
            Catch ex As Exception
            End Try
        Else
            decoding = True
            If mpd IsNot Nothing Then
                Dim y As DateTime
                ' A year is appended only when the text does not already contain it. A parseable
                ' MovieDate contributes its year; otherwise a plain numeric MovieDate is appended
                ' as it stands. Without a MovieDate, the series debut is used. For example,
                ' "Alien" with year 1979 becomes "Alien (1979)".
                If mpd.MovieDate <> Nothing Then
                    If MyDateTryParse(mpd.MovieDate, y) Then
                        If Not text.Contains(y.Year) Then text = text & " (" & y.Year & ")"
                    ElseIf IsNumeric(mpd.MovieDate) AndAlso Not text.Contains(mpd.MovieDate) Then
                        text = text & " (" & mpd.MovieDate & ")"
                    End If
                ElseIf mpd.TVSeriesDebut <> Nothing Then
                    If MyDateTryParse(mpd.TVSeriesDebut, y) Then
                        If Not text.Contains(y.Year) Then text = text & " (" & y.Year & ")"
                    End If
                End If
                ' decoding stays True while the row is added and is reset once the row is in
                ' place.
                text = NormalizeString(text, False)
                Dim lvi As ListViewItem = lvResults.Items.Add(text, image)
                lvi.Tag = mpd.Clone(True)
            Else
                ' The row's Tag keeps only the series ID, name, debut date and description.
                Dim storedSeries As TVDBSeries
                storedSeries.ID = tvSeries.ID
                storedSeries.name = tvSeries.name
                storedSeries.debutDate = tvSeries.debutDate
                storedSeries.seriesDescription = tvSeries.seriesDescription
                text = NormalizeString(text, False)
                ' Here the text is normalized before the debut year is tested and appended. The
                ' mpd branch normalizes after appending.
                If tvSeries.debutDate <> Nothing AndAlso Not text.Contains(tvSeries.debutDate.Year) Then
                    text = text & " (" & tvSeries.debutDate.Year & ")"
                End If
                Dim lvi As ListViewItem = lvResults.Items.Add(text, image)
                lvi.Tag = storedSeries
            End If
            decoding = False
        End If
    End Sub

    ''' <summary>
    ''' Sets the search button text from any thread. Errors from a closing form are ignored.
    ''' </summary>
    Private Sub SetButtonText(ByVal [text] As String)
        Try
            If Me.btnSearchGo.InvokeRequired Then
                Dim d As New SetButtonTextCallback(AddressOf SetButtonText)
                Me.Invoke(d, New Object() {[text]})
            Else
                Me.btnSearchGo.Text = [text]
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the selected kind in English no matter which language is shown in the combo box.
    ''' With no selection it returns the string "Nothing", which TMDBSearch treats as a movie
    ''' search.
    ''' </summary>
    Private Function GetKind() As String
        If cmbKind.InvokeRequired Then
            Dim d As New GetKindCallback(AddressOf GetKind)
            Return CStr(Me.Invoke(d, New Object() {}))
        Else
            ' SelectedIndex -1 means nothing is selected, and it is handled before the index
            ' lookup.
            If cmbKind.SelectedIndex = -1 Then
                Return "Nothing"
            Else
                Return KindIndexToEnglish(cmbKind.SelectedIndex)
            End If
        End If
    End Function

    ''' <summary>
    ''' Maps a combo index to its fixed English kind. For example, 3 gives "TV Show", while 5 or
    ''' higher gives "Unknown".
    ''' </summary>
    Private Function KindIndexToEnglish(ByVal idx As Integer) As String
        Dim KindArray As String() = {"Movie", "Home Video", "Music Video", "TV Show", "Audio Book"}
        If idx >= KindArray.Length Then
            Return "Unknown"
        Else
            Return KindArray(idx)
        End If
    End Function

    ''' <summary>
    ''' The getters below run on the UI thread through Invoke when called from a search thread, and
    ''' return the value directly otherwise.
    ''' </summary>
    Private Function SelectedItemCount() As Integer
        If lvQueue.InvokeRequired Then
            Dim d As New SelectedItemCountCallback(AddressOf SelectedItemCount)
            Return CInt(Me.Invoke(d, New Object() {}))
        Else
            Return lvQueue.SelectedItems.Count
        End If
    End Function

    ''' <summary>
    ''' The typed name and year are trimmed before they are used as search terms.
    ''' </summary>
    Private Function GetMovieName() As String
        If lvQueue.InvokeRequired Then
            Dim d As New GetMovieNameCallBack(AddressOf GetMovieName)
            Return CStr(Me.Invoke(d, New Object() {}))
        Else
            Return tbMovieName.Text.Trim
        End If
    End Function

    Private Function GetMovieYear() As String
        If lvQueue.InvokeRequired Then
            Dim d As New GetMovieNameCallBack(AddressOf GetMovieYear)
            Return CStr(Me.Invoke(d, New Object() {}))
        Else
            Return tbDate.Text.Trim
        End If
    End Function


    ''' <summary>
    ''' The single results column follows the list width, with 5 pixels less to leave room for the
    ''' border.
    ''' </summary>
    Private Sub lvResults_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvResults.SizeChanged
        If lvResults IsNot Nothing AndAlso lvResults.Columns.Count > 0 Then lvResults.Columns(0).Width = lvResults.Width - 5
    End Sub

    ''' <summary>
    ''' Gives a search thread the first selected queue item's Clone(True) result rather than the Tag
    ''' itself, or Nothing when nothing is selected.
    ''' </summary>
    Private Function ReturnMPD() As MP4Data
        If lvQueue.InvokeRequired Then
            Dim d As New ReturnMPDCallback(AddressOf ReturnMPD)
            Return CType(Me.Invoke(d, New Object() {}), MP4Data)
        Else
            If lvQueue.SelectedItems.Count <> 0 Then
                Return CType(lvQueue.SelectedItems(0).Tag, MP4Data).Clone(True)
            Else
                Return Nothing
            End If
        End If
    End Function

    ''' <summary>
    ''' Runs on its own thread and searches movies or TV series depending on the selected kind.
    ''' </summary>
    Friend Sub TMDBSearch()
        Dim mpd As MP4Data = Nothing
        Dim kind As String = GetKind()
        ' Kinds other than none, Movie and TV Show leave this source without searching.
        If kind <> "Nothing" AndAlso kind <> "Movie" AndAlso kind <> "TV Show" Then Exit Sub
        Try
            TMDBDied = False
            If virtualEntries Then
                mpd = New MP4Data
            Else
                mpd = ReturnMPD()
            End If
            ' Exit Sub inside Try still runs Finally, so TMDBDied is set and the button can be
            ' reset.
            If mpd Is Nothing Then Exit Sub
            ' With no kind selected, a movie search is run with the entry's date. TV Show runs a
            ' series search with the file extension and the typed year.
            If kind = "Nothing" OrElse kind = "Movie" Then
                TMDBGetMovies(GetMovieName(), mpd.MovieDate)
            Else
                TMDBGetTVSeries(GetMovieName(), System.IO.Path.GetExtension(mpd.Filename), GetMovieYear())
            End If
        Catch ex As Exception
            LogError(LA_String584 & ex.Message & ex.StackTrace)
        Finally
            ' The lock stops two finishing threads from both judging themselves the last one. The
            ' button text is restored only when no other search thread is alive.
            SyncLock lockSetButtonText
                If (tiTunesSearch Is Nothing OrElse Not tiTunesSearch.IsAlive) AndAlso
           (tTVMazeSearch Is Nothing OrElse Not tTVMazeSearch.IsAlive) AndAlso
           (tTVDBSearch Is Nothing OrElse Not tTVDBSearch.IsAlive) Then
                    SetButtonText(SearchButtonText)
                End If
                TMDBDied = True
            End SyncLock
        End Try
    End Sub

    ''' <summary>
    ''' Runs on its own thread and picks a TV show or a movie lookup from the entry's own Kind, not
    ''' from the combo box.
    ''' </summary>
    Friend Sub iTunesSearch()
        Dim mpd As New MP4Data
        Dim searchTerm As String = HttpUtility.UrlEncode(tbMovieName.Text)
        Try
            iTunesDied = False
            iTunesSearchStarted = True
            If virtualEntries Then
                mpd = New MP4Data
            Else
                mpd = ReturnMPD()
            End If
            If mpd Is Nothing Then Exit Sub
            Dim lang As String
            Dim countryCode As String
            ' Locale and country come from the search country and the default language. US with
            ' language "de" gives "de_DE" and country "de". UK always gives "en_GB" and "gb". Any
            ' other country joins the language code and the country abbreviation.
            If searchCountry.Matches("US") AndAlso TVDBDefaultLanguage.code <> "en" Then
                lang = TVDBDefaultLanguage.code & "_" & TVDBDefaultLanguage.code.ToUpper
                countryCode = TVDBDefaultLanguage.code
            ElseIf searchCountry.Matches("UK") Then
                lang = "en_GB"
                countryCode = "gb"
            Else
                lang = TVDBDefaultLanguage.code & "_" & searchCountry.countryAbbr
                countryCode = searchCountry.countryAbbr
            End If

            ' Only an entry whose Kind is exactly "TV Show" (case-insensitive) is searched as a
            ' series. Every other kind is searched as a movie with its date.
            If mpd.Kind = "TV Show" Then
                iTunesGetTVShow(tbMovieName.Text, mpd, lang, countryCode)
            Else
                iTunesGetMovie(tbMovieName.Text, mpd, lang, countryCode, mpd.MovieDate)
            End If

        Catch ex As Exception
            LogError(LA_String376 & ex.Message & ex.StackTrace)
        Finally
            ' The same last-thread check as in TMDBSearch, here testing the TVDB, TVMaze and TMDB
            ' threads.
            SyncLock lockSetButtonText
                If (tTVDBSearch Is Nothing OrElse Not tTVDBSearch.IsAlive) AndAlso
                (tTVMazeSearch Is Nothing OrElse Not tTVMazeSearch.IsAlive) AndAlso
                (tTMDBSearch Is Nothing OrElse Not tTMDBSearch.IsAlive) Then
                    SetButtonText(SearchButtonText)
                End If
                iTunesDied = True
            End SyncLock
        End Try
    End Sub

End Class
