' Handles form-wide keys (font sizing, select-all, queue delete), keeps the group boxes
' proportioned as the window width changes, moves the window to the tray on minimize, and runs
' auto-tagging as a timer-driven state machine. Each AutoTimer tick stops the timer, performs one
' step, sets autoTagState and restarts the timer, so the UI can repaint between a search and its
' results. The state flows from ProcessCmdLine to Start, Search and SelectSearch, back to Start,
' and to Completed when the queue is exhausted or killSwitch is set. When onlyUseFirstSource is
' set, the search-source flags are narrowed during a run and put back at the end. Option Compare
' Text makes every = and <> string comparison here case-insensitive, including control names and
' folder paths, but not StartsWith.
Option Compare Text

Imports System.IO
Imports AxQTOControlLib
Imports QTOControlLib
Imports System.ComponentModel
Imports System.Threading
Imports StarRateControl
Imports Newtonsoft.Json 'json.net
Imports System.Runtime

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form


#Region " Windows Form Designer generated code "

#End Region
#Region " KeyUp "

    ''' <summary>
    ''' Focused controls whose names start with tb, lv or lb get a per-control Ctrl+plus/minus
    ''' resize through ResizeFont. Any other focused control makes keypad plus or minus resize the
    ''' whole form and persist the new font.
    ''' </summary>
    Private Sub MainForm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim activeControl As Control

        activeControl = CType(sender, Form).ActiveControl
        If activeControl Is Nothing Then Exit Sub
        If activeControl.Name.StartsWith("tb") OrElse activeControl.Name.StartsWith("lv") OrElse activeControl.Name.StartsWith("lb") Then
            ResizeFont(e, activeControl)
        ElseIf activeControl.Name.StartsWith("lv") Then
            With CType(activeControl, ListView)
                .Columns(0).Width = .Width
            End With
        Else
            ' No Ctrl is needed on this branch. Shrinking is allowed only from 6 points up, so a
            ' step down never goes below 5.
            If e.KeyCode = Keys.Add Then
                ' The new Font is built from family and size only, so it has the regular style
                ' whatever the old style was.
                formFont = New Font(Font.FontFamily, Font.Size + 1)
                SetFont(Me, formFont)
                ' Stored as family and size joined by a colon, e.g. growing a 9-point Arial form
                ' saves "Arial:10".
                SaveSetting(sectionName, "formFont", formFont.FontFamily.Name & ":" & formFont.Size)
            ElseIf e.KeyCode = Keys.Subtract AndAlso Font.Size >= 6 Then
                formFont = New Font(Font.FontFamily, Font.Size - 1)
                SetFont(Me, formFont)
                SaveSetting(sectionName, "formFont", formFont.FontFamily.Name & ":" & formFont.Size)
            End If
        End If
    End Sub
#End Region
#Region " KeyDown "

    ''' <summary>
    ''' Types are matched by GetType.Name, so a class derived from TextBox or ListView has a
    ''' different name and gets no select-all. Setting e.Handled stops further processing of Ctrl+A
    ''' in the text boxes.
    ''' </summary>
    Private Sub MainForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim frm As Form
        Dim activeControl As Object
        Dim lv As ListView
        Dim lvi As ListViewItem
        Dim controlType As String

        frm = CType(sender, Form)
        activeControl = frm.ActiveControl

        If Not activeControl Is Nothing Then
            If e.Control AndAlso e.KeyCode = Keys.A Then
                controlType = activeControl.GetType.Name
                Select Case controlType
                    Case "TextBox"
                        CType(activeControl, TextBox).SelectAll()
                        e.Handled = True
                    Case "RichTextBox"
                        CType(activeControl, RichTextBox).SelectAll()
                        e.Handled = True
                    Case "ListView"
                        lv = CType(activeControl, ListView)
                        ' Select-all and Delete act only on the queue list; other list views
                        ' ignore both keys.
                        If lv.Name = "lvQueue" Then
                            ' BeginUpdate/EndUpdate hold repainting until every item is selected,
                            ' instead of redrawing once per item.
                            Me.lvQueue.BeginUpdate()
                            For Each lvi In lv.Items
                                lvi.Selected = True
                            Next
                            Me.lvQueue.EndUpdate()
                        End If
                End Select
            ElseIf e.KeyCode = Keys.Delete AndAlso activeControl.GetType.Name = "ListView" Then
                lv = CType(activeControl, ListView)
                If lv.Name = "lvQueue" Then
                    ' Reuses the queue's context-menu delete handler, passing no sender or
                    ' arguments.
                    cmnuDelete_Click(Nothing, Nothing)
                End If
            End If
        End If

    End Sub
#End Region

#Region " Resize "
    ''' <summary>
    ''' Splits any change in form width equally between the queue box and the search/results boxes,
    ''' measured against baseline sizes and positions that this handler only reads. Skipped while
    ''' formStartup is set.
    ''' </summary>
    Private Sub MainForm_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        Dim delta As Integer

        If formStartup Then Exit Sub

        delta = Me.Width - formSize
        ' Dividing with / gives a Double, and storing it back in the Integer rounds to even. A
        ' 101-pixel change gives 50, while 103 gives 52 (51.5 rounds up).
        delta = delta / 2
        ' Resizes only if both boxes stay at least 150 pixels wide. Narrower windows leave the
        ' last layout in place.
        If writeSize + delta >= 150 AndAlso searchSize + delta >= 150 Then
            Me.gbQueue.Width = writeSize + delta
            Me.gbQueue.Location = New Point(writeLeft + delta, Me.gbQueue.Location.Y)
            Me.lvQueue.Columns(0).Width = Me.lvQueue.Width - 4
            Me.gbResults.Width = searchSize + delta
            Me.gbSearch.Width = Me.gbResults.Width
            Me.tbMovieName.Width = Me.gbSearch.Width - 20
            Me.gbMain.Location = New Point(mainLeft + delta, Me.gbMain.Location.Y)
            ' The status list and label sit 10 pixels right of gbMain, so they move with it.
            Me.lbStatus.Location = New Point(Me.gbMain.Location.X + Me.gbMain.Width + 10, Me.lbStatus.Location.Y)
            Me.lbStatus.Width = Me.gbQueue.Width
            Me.lStatus.Location = New Point(Me.gbMain.Location.X + Me.gbMain.Width + 10, Me.lStatus.Location.Y)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Acts only when minimizeToTray is set. Minimizing swaps the taskbar button for the tray icon,
    ''' and restoring or maximizing swaps them back.
    ''' </summary>
    Private Sub mainForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        If Me.minimizeToTray Then
            If Me.WindowState = FormWindowState.Minimized Then
                Me.ni.Visible = True
                Me.ShowInTaskbar = False
            ElseIf Me.WindowState = FormWindowState.Normal OrElse Me.WindowState = FormWindowState.Maximized Then
                Me.ni.Visible = False
                Me.ShowInTaskbar = True
            End If
        End If
    End Sub

#Region " ni.MouseDoubleClick "

    ''' <summary>
    ''' Double-clicking the tray icon restores the window and returns it to the taskbar.
    ''' </summary>
    Private Sub ni_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ni.MouseDoubleClick
        Me.ni.Visible = False
        Me.ShowInTaskbar = True
        Me.WindowState = FormWindowState.Normal
    End Sub

#End Region
#Region " TrimIt "
    ''' <summary>
    ''' Cuts the string at its first NUL character, so "abc" followed by NUL and "def" becomes
    ''' "abc". A string without NUL comes back unchanged.
    ''' </summary>
    Private Function TrimIt(ByVal s As String) As String
        Dim ss As Char()
        Dim i As Integer

        ss = s.ToCharArray()
        For i = 0 To ss.Length - 1
            If ss(i) = ChrW(&H0) Then
                Return s.Substring(0, i)
            End If
        Next
        Return s
    End Function
#End Region

#Region " Unhandled exception handler "
    ''' <summary>
    ''' Matches the AppDomain unhandled-exception signature. It shows the localized prefix, the
    ''' message and the stack trace in one message box.
    ''' </summary>
    Private Sub UnhandledExceptionHandler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Dim myException As Exception = CType(e.ExceptionObject, Exception)

        MsgBox(My.Resources.LA_Strings.LA_String492 & myException.Message & myException.StackTrace)
    End Sub
    ''' <summary>
    ''' The UI-thread counterpart, with the Application.ThreadException signature, and the same
    ''' message box.
    ''' </summary>
    Private Sub UnhandledExceptionThreadHandler(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
        Dim myException As Exception = e.Exception

        MsgBox(My.Resources.LA_Strings.LA_String492 & myException.Message & myException.StackTrace)
    End Sub
#End Region

    ''' <summary>
    ''' Collects files under dirPath through ProcessFolder and queues them. The kind comes from
    ''' which watch folder dirPath matches, case-insensitively. TV is tested first, so it wins if
    ''' both paths are equal. Returns True only when files were found; the auto-tag loop uses this
    ''' to decide whether another pass is needed.
    ''' </summary>
    Private Function OpenFilesInDirectory(ByVal dirPath As String) As Boolean
        Dim aList As New ArrayList
        Dim myString() As String

        If dirPath <> "" Then
            ProcessFolder(dirPath, aList)
            If aList.Count > 0 Then
                myString = CType(aList.ToArray(GetType(System.String)), String())
                If dirPath = watchPathTV Then
                    OpenMovieFiles(myString, "TV Show")
                ElseIf dirPath = watchPathMovie Then
                    OpenMovieFiles(myString, "Movie")
                Else
                    OpenMovieFiles(myString, "")
                End If
                ' Resets autoTagEntry so the next Start step begins from the top of the queue.
                autoTagEntry = 0
                Return True
            End If
        End If
        Return False
    End Function

    ' The user's noConfirms, taken when a run starts suppressing confirmations and restored when
    ' it ends.
    Private noConfirm As Boolean

    ''' <summary>
    ''' The timer is stopped at the start of each step so a slow step is not re-entered. Leaving the
    ''' Select without Exit Sub (Completed or killSwitch) runs the shared finishing code at the
    ''' bottom.
    ''' </summary>
    Private Sub AutoTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoTimer.Tick
        Dim result As TVDBSeries
        Dim i As Integer

        Select Case autoTagState

            Case atState.ProcessCmdLine

                SaveSearchSources()
                inAutoTag = True
                ' Keeps the user's noConfirms so the finishing code can restore it, then forces
                ' confirmations off for the run.
                noConfirm = noConfirms
                noConfirms = True
                AutoTimer.Stop()
                OpenFilesInDirectory(autoTagPath)
                OpenFilesInDirectory(watchPath)
                OpenFilesInDirectory(watchPathTV)
                OpenFilesInDirectory(watchPathMovie)
                ' The watchers stay off during the run so new files raise no events mid-run. They
                ' are re-enabled in the finishing code.
                watchAutoTag.EnableRaisingEvents = False
                watchAutoTagTV.EnableRaisingEvents = False
                watchAutoTagMovie.EnableRaisingEvents = False
                tsbAutoTag.Enabled = False
                moreThanOnePrimary = False
                autoTagState = atState.Start
                autoTagEntry = 0
                btnCancel.Enabled = True
                Application.DoEvents()
                lvQueue.SelectedItems.Clear()
                AutoTimer.Start()
                Exit Sub

            Case atState.Start
                AutoTimer.Stop()
                SaveSearchSources()
                ' Completes when autoTagEntry has reached or passed the queue length. Otherwise
                ' the entry at that index is selected and searched next.
                If autoTagEntry = lvQueue.Items.Count Then
                    autoTagState = atState.Completed
                Else
                    lvQueue.SelectedItems.Clear()
                    If lvQueue.Items.Count <= autoTagEntry Then
                        autoTagState = atState.Completed
                    Else
                        lvQueue.Items(autoTagEntry).Selected = True
                        lvQueue.EnsureVisible(autoTagEntry)
                        moreThanOnePrimary = False
                        killSwitch = False
                        autoTagState = atState.Search
                        AutoTimer.Start()
                        Exit Sub
                    End If
                End If

            Case atState.Search
                AutoTimer.Stop()
                ' The search is started here, but its results are examined on a later tick in
                ' SelectSearch.
                LockItemUpdate(True, "")
                If killSwitch Then
                    autoTagState = atState.Completed
                Else
                    autoTagState = atState.SelectSearch
                    btnSearchGo_Click(Nothing, Nothing)
                    Application.DoEvents()
                    AutoTimer.Start()
                    Exit Sub
                End If

            Case atState.SelectSearch
                AutoTimer.Stop()
                If killSwitch Then
                    autoTagState = atState.Completed
                Else
                    ' If the search button's text is still not SearchButtonText, the state stays
                    ' SelectSearch and the timer restarts. The step therefore repeats on later
                    ' ticks until the text matches.
                    If btnSearchGo.Text = SearchButtonText Then

                        ' Looks for the first non-local result whose title matches the queued
                        ' entry, ignoring case. TV Show entries compare against the show name,
                        ' others against the title. Results not tagged as MP4Data are read as
                        ' TVDBSeries and compared by series name. Exit For leaves i at the match.
                        For i = 0 To lvResults.Items.Count - 1
                            If lvResults.Items.Count <= i Then
                                autoTagState = atState.Completed
                                Exit Select
                            End If
                            If lvResults.Items(i).ImageIndex <> SearchTypes.Local Then
                                If lvResults.Items(i).Tag.GetType.Name = "MP4Data" Then
                                    Dim results As MP4Data

                                    results = CType(lvResults.Items(i).Tag, MP4Data)
                                    If CType(lvQueue.SelectedItems(0).Tag, MP4Data).Kind = "TV Show" Then
                                        If String.Compare(results.Title, CType(lvQueue.SelectedItems(0).Tag, MP4Data).TVShow, True) = 0 Then
                                            Exit For
                                        End If
                                    Else
                                        If String.Compare(results.Title, CType(lvQueue.SelectedItems(0).Tag, MP4Data).Title, True) = 0 Then
                                            Exit For
                                        End If
                                    End If

                                Else
                                    result = CType(lvResults.Items(i).Tag, TVDBSeries)
                                    If String.Compare(result.name, CType(lvQueue.SelectedItems(0).Tag, MP4Data).TVShow, True) = 0 Then
                                        Exit For
                                    End If
                                End If
                            End If
                        Next

                        ' With no match the loop ends with i equal to the count, e.g. 3 results
                        ' give i = 3, so the first result is used instead.
                        If i = lvResults.Items.Count Then
                            i = 0
                        End If
                        ' An empty result list skips straight to the next queue entry.
                        If lvResults.Items.Count = 0 Then
                            GoTo SkipCQAW
                        End If

                        lvResults.Items(i).Selected = True
                        lvResults_MouseDoubleClick(Nothing, Nothing)
                        ' When the applied result had more than one primary entry and
                        ' dontWriteOnMultiple is set, the entry is logged, deselected and has its
                        ' icon cleared without being written.
                        If moreThanOnePrimary AndAlso dontWriteOnMultiple Then
                            LogStatus(lvQueue.Items(autoTagEntry).Text & " had more than one primary entry, not written")
                            lvQueue.Items(autoTagEntry).Selected = False
                            lvQueue.Items(autoTagEntry).ImageIndex = -1
                            FileOpenMenus(True)
                        Else
                            ' Writes only when writeAfterAutoTag is set and the write succeeds.
                            ' With enableVMCheck, this decrement and the increment at SkipCQAW
                            ' leave autoTagEntry unchanged, so the next Start step selects the
                            ' same index.
                            If writeAfterAutoTag AndAlso WriteSelectedEntry(lvQueue.Items(autoTagEntry)) Then
                                If enableVMCheck Then
                                    ClearDisplay(True)
                                    autoTagEntry -= 1
                                Else
                                    ' The entry is removed if clearQAfterAutotagWrite or
                                    ' clearQAfterWrite is set, and kept otherwise. After RemoveAt
                                    ' the following item moves into this index. For example,
                                    ' removing entry 2 makes the old entry 3 the new 2, and the
                                    ' decrement keeps it next.
                                    If clearQAfterAutotagWrite AndAlso writeAfterAutoTag Then
                                        'go on and remove
                                    ElseIf Not clearQAfterWrite Then
                                        GoTo SkipCQAW
                                    End If
                                    lvQueue.Items.RemoveAt(autoTagEntry)
                                    ClearDisplay(True)
                                    autoTagEntry -= 1
                                End If
                            End If
                        End If
SkipCQAW:
                        autoTagEntry += 1
                        autoTagState = atState.Start
                    End If

                    Application.DoEvents()
                    AutoTimer.Start()
                    Exit Sub
                End If

            Case atState.Completed
                AutoTimer.Stop()

            ' An unknown state is logged and the timer is left stopped, without the finishing
            ' code.
            Case Else
                LogError(My.Resources.LA_Strings.LA_String493 & CInt(autoTagState))
                Exit Sub

        End Select

        'Go back to start if more found in queues

        RestoreSearchSources()
        ' After search sources are restored, the watch folders are rescanned. Any new files
        ' restart the loop at Start, with watchers still off and confirmations still suppressed.
        ' autoTagPath is not rescanned.
        If OpenFilesInDirectory(watchPath) Then
            autoTagState = atState.Start
            AutoTimer.Start()
            Exit Sub
        End If
        If OpenFilesInDirectory(watchPathMovie) Then
            autoTagState = atState.Start
            AutoTimer.Start()
            Exit Sub
        End If
        If OpenFilesInDirectory(watchPathTV) Then
            autoTagState = atState.Start
            AutoTimer.Start()
            Exit Sub
        End If

        'Now we've to left the timer running if watches are active

        If watchAutoTag.Path <> "" Then watchAutoTag.EnableRaisingEvents = True
        ' Each watcher is re-enabled only if it has a path.
        If watchAutoTagMovie.Path <> "" Then watchAutoTagMovie.EnableRaisingEvents = True
        If watchAutoTagTV.Path <> "" Then watchAutoTagTV.EnableRaisingEvents = True
        LogStatus("Autotag complete.")
        If watchAutoTag.EnableRaisingEvents OrElse watchAutoTagMovie.EnableRaisingEvents OrElse watchAutoTagTV.EnableRaisingEvents Then
            LogStatus("Still watching directory.")
        End If

        ' Ends the run: re-enables the auto-tag button and both lists, unlocks item updates, and
        ' restores the user's confirmation and auto-search settings.
        killSwitch = False
        tsbAutoTag.Enabled = True
        btnCancel.Enabled = False
        autoTagState = atState.Completed
        inAutoTag = False
        noConfirms = noConfirm
        autoSearch = saveAutoSearch
        lvQueue.Enabled = True
        lvResults.Enabled = True
        LockItemUpdate(False, "")
        ' Closes the form only when exitOnAutoTag is set and no watch folder is configured.
        If exitOnAutoTag AndAlso watchPath = "" AndAlso watchPathTV = "" AndAlso watchPathMovie = "" Then

            'not watching, so can quit
            Me.Close()
        End If

    End Sub
    ''' <summary>
    ''' Scans the command-line arguments after the executable path and returns True at the first one
    ''' starting with a slash whose second character is E in either case. "/e" returns True, while
    ''' "/x" moves on to the next argument. An empty argument logs an error and returns False at
    ''' once, ending the scan.
    ''' </summary>
    Private Function GetMyDocumentsFlag() As Boolean
        Dim args() As String
        Dim i As Integer
        Dim value As Char

        args = System.Environment.GetCommandLineArgs
        For i = 1 To args.Length - 1
            If args(i).Length < 1 Then
                LogError("Parameter " & args(i) & " not valid")
                Return False
            End If
            If args(i).ToCharArray()(0) = "/"c Then
                value = Char.ToUpper((args(i).ToCharArray()(1)))
                If value = "E"c OrElse value = "e"c Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    Private Sub SaveSearchSources()
        If Not onlyUseFirstSource Then Exit Sub
        saveGetiTunes = getiTunes
        saveGetTMDB = getTMDB
        saveGetTVDB = getTVDB
        saveGetTVMaze = getTVMaze
        ' Sets getiTunes to True when an even number of the other three flags are set. All three
        ' off gives True, and all three on gives False.
        getiTunes = Not ((getTMDB = getTVDB) = getTVMaze)
        ' Then forces on the first source in searchOrder. The other flags are not cleared here,
        ' and Local changes nothing.
        Select Case searchOrder(0)
            Case SearchTypes.Local
            Case SearchTypes.TVDB
                getTVDB = True
            Case SearchTypes.TMDB
                getTMDB = True
            Case SearchTypes.iTunes
                getiTunes = True
            Case SearchTypes.TVMaze
                getTVMaze = True
            Case Else
                LogError("Invalid value for search in search order: " & searchOrder(0))
        End Select
    End Sub

    ''' <summary>
    ''' Puts back the flags copied by SaveSearchSources, again only when onlyUseFirstSource is set.
    ''' </summary>
    Private Sub RestoreSearchSources()
        If Not onlyUseFirstSource Then Exit Sub
        getiTunes = saveGetiTunes
        getTMDB = saveGetTMDB
        getTVDB = saveGetTVDB
        getTVMaze = saveGetTVMaze
    End Sub

    ''' <summary>
    ''' This only acts while Ctrl is held. Either the keypad or the main-keyboard plus and minus
    ''' keys change the size by one point, and the size is only reduced from more than 1.
    ''' </summary>
    Friend Sub ResizeFont(ByVal e As System.Windows.Forms.KeyEventArgs, ByVal sender As Control)
        Dim fnt As Font

        If e.Control Then
            fnt = sender.Font
            If e.KeyCode = Keys.Add OrElse e.KeyCode = Keys.Oemplus Then
                ' The replacement Font carries only family and size, so any bold or italic style
                ' on the control is dropped.
                fnt = New Font(fnt.FontFamily, fnt.Size + 1)
                sender.Font = fnt
            ElseIf e.KeyCode = Keys.OemMinus OrElse e.KeyCode = Keys.Subtract Then
                If fnt.Size > 1 Then
                    fnt = New Font(fnt.FontFamily, fnt.Size - 1)
                    sender.Font = fnt
                End If
            End If
        End If
    End Sub
End Class
