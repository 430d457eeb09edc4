' Validates and applies the Preferences form when OK is clicked, and keeps related options in step
' while the user edits. The OK handler checks the regex lists, conflicting checkbox pairs,
' directories, numeric fields and tag format strings. It then copies the values into shared
' [Global] fields, saves some of them through SaveSetting, calls ProcessPreferences and
' OpenStartupFile, and closes the form with an OK result. A failed check shows a message or logs
' an error and leaves the handler early; some checks also set DialogResult to None so the form
' stays open. The other handlers toggle related checkboxes, and several of them return at once
' while the form's loading flag is set. Option Compare Text makes every = and <> string comparison
' here case-insensitive.
Option Compare Text

Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Collections.Generic
Imports System.Windows.Forms

Partial Public Class Preferences
    Inherits System.Windows.Forms.Form

    'this file contains methods extracting to Preference form

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        Dim regexp As Regex
        Dim [error] As Boolean = False
        Dim flag As Integer
        Dim setFlag As Boolean = False
        Dim s As String
        Dim sb As New System.Text.StringBuilder

        ' Each pattern is compiled only to test it. The first pattern the Regex constructor
        ' rejects stops the save, and DialogResult None keeps the dialog open so the list can be
        ' corrected.
        For Each pattern As String In lbMovieRegex.Items
            Try
                regexp = New Regex(pattern)
            Catch ex As ArgumentException
                MsgBox("Movie Parsing regular expression " + pattern + " is invalid.")
                Me.DialogResult = DialogResult.None
                Exit Sub
            Catch ex As Exception
                MsgBox("Movie Parsing regular expression " + pattern + " is invalid.")
                Me.DialogResult = DialogResult.None
                Exit Sub
            End Try
        Next
        ' The same compile test for TV patterns. All movie patterns are tested first, so a bad
        ' movie pattern is reported before any bad TV pattern.
        For Each pattern As String In lbTVRegex.Items
            Try
                regexp = New Regex(pattern)
            Catch ex As ArgumentException
                MsgBox("TV Parsing regular expression " + pattern + " is invalid.")
                Me.DialogResult = DialogResult.None
                Exit Sub
            Catch ex As Exception
                MsgBox("TV Parsing regular expression " + pattern + " is invalid.")
                Me.DialogResult = DialogResult.None
                Exit Sub
            End Try
        Next

        ' These option pairs cannot both be on. Only the first conflicting pair found is reported,
        ' so fixing it may reveal the next conflict on the following click.
        If Not (Me.cbGetiTunes.Checked) AndAlso (Me.cbUseiTunesCover.Checked) Then
            MsgBox(My.Resources.LA_Strings.LA_String425)
            Me.DialogResult = DialogResult.None
            Exit Sub
        ElseIf (Me.cbSetCreation.Checked) AndAlso (Me.cbDontUpdateTimestamp.Checked) Then
            MsgBox(My.Resources.LA_Strings.LA_String426)
            Me.DialogResult = DialogResult.None
            Exit Sub
        ElseIf Me.cbLongToComment.Checked AndAlso Me.cbShortToComment.Checked Then
            MsgBox(My.Resources.LA_Strings.LA_String427)
            Me.DialogResult = DialogResult.None
            Exit Sub
        ElseIf Me.cbForceLongToSubtitle.Checked AndAlso Me.cbForceShortToSubtitle.Checked Then
            MsgBox(My.Resources.LA_Strings.LA_String428)
            Me.DialogResult = DialogResult.None
            Exit Sub
        ElseIf Me.cbLinkTitletoSortTitle.Checked AndAlso Me.cbLinkSortTitle.Checked Then
            MsgBox(My.Resources.LA_Strings.LA_String429)
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If
        ' This warning appears when year filtering is on and at least one movie regex exists. The
        ' handler does not exit after the message, so the remaining steps still run.
        If Not (Me.alreadyPostedYearWarning) Then
            If Me.cbFilterSearchOnYear.Checked AndAlso (Me.lbMovieRegex.Items.Count > 0) Then
                MsgBox(My.Resources.LA_Strings.LA_String430)
                Me.DialogResult = DialogResult.None
            End If
        End If

        ' TV patterns are joined with an underscore delimiter. For example, items a and b build
        ' a_b_, and removing the last character gives a_b. An empty list stores an empty string.
        sb = New System.Text.StringBuilder
        For Each s In Me.lbTVRegex.Items
            sb.Append(s & "_")
        Next
        If sb.Length > 0 Then
            sb.Remove(sb.Length - 1, 1) 'get rid of that pesky last regexDelimiter
            [Global].TVRegExString = sb.ToString()
        Else
            'allow no regexes - use user-defined path format to parse out fields
            [Global].TVRegExString = ""
        End If
        sb = New System.Text.StringBuilder
        For Each s In Me.lbMovieRegex.Items
            sb.Append(s & "_")
        Next
        If sb.Length > 0 Then
            sb.Remove(sb.Length - 1, 1) 'get rid of that pesky last regexDelimiter
            [Global].MovieRegExString = sb.ToString()
        Else
            [Global].MovieRegExString = "" 'user CAN have no regexes, in which case, parse dir on format path
        End If

        'save movie and TV removal strings
        [Global].TVRemovalStrings = New List(Of String)
        ' TV removal strings are copied as they are, including empty entries, while the movie loop
        ' below skips empty entries.
        For Each s In Me.lbTVRemoveStrings.Items
            [Global].TVRemovalStrings.Add(s)
        Next
        [Global].MovieRemovalStrings = New List(Of String)
        For Each s In Me.lbMovieRemoveStrings.Items
            If s <> "" Then
                [Global].MovieRemovalStrings.Add(s)
            End If
        Next

        'validate settings before preceeding!
        If Me.cbTaggedDirMovie.Checked Then
            ' An empty tagged directory stops the save with a message.
            If Me.tbTaggedMovie.Text = "" Then
                MsgBox(My.Resources.LA_Strings.LA_String431)
                Exit Sub
            Else
                [Global].taggedDirMovie = Me.tbTaggedMovie.Text
                ' A trailing backslash is appended when it is missing, so C:\Tagged becomes
                ' C:\Tagged\. The directory's existence is checked only in that case.
                If [Global].taggedDirMovie.Substring([Global].taggedDirMovie.Length - 1) <> "\" Then
                    [Global].taggedDirMovie = [Global].taggedDirMovie & "\"
                    If Not Directory.Exists([Global].taggedDirMovie) Then
                        MsgBox(My.Resources.LA_Strings.LA_String432 & [Global].taggedDirMovie & My.Resources.LA_Strings.LA_String27)
                        Exit Sub
                    End If
                End If
                ' If the source is kept but originals are set to go to the deleted folder or the
                ' recycle bin, the user must confirm. Answering No stops the save.
                If Me.cbTagAndDeleteMovie.Checked = False Then
                    If Me.cbOriginalsInDeleted.Checked OrElse Me.cbTrash.Checked Then
                        If MsgBox(My.Resources.LA_Strings.LA_String433 + My.Resources.LA_Strings.LA_String434, MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                            Exit Sub
                        End If
                    End If
                End If
            End If
        End If
        ' The same checks run for the TV tagged directory, with its own confirmation text.
        If Me.cbTaggedDirTV.Checked Then
            If Me.tbTaggedTV.Text = "" Then
                MsgBox(My.Resources.LA_Strings.LA_String431)
                Exit Sub
            Else
                [Global].taggedDirTV = Me.tbTaggedTV.Text
                If [Global].taggedDirTV.Substring([Global].taggedDirTV.Length - 1) <> "\" Then
                    [Global].taggedDirTV = [Global].taggedDirTV & "\"
                    If Not Directory.Exists([Global].taggedDirTV) Then
                        MsgBox(My.Resources.LA_Strings.LA_String432 & [Global].taggedDirTV & My.Resources.LA_Strings.LA_String27)
                        Exit Sub
                    End If
                End If
                If Me.cbTagAndDeleteTV.Checked = False Then
                    If Me.cbOriginalsInDeleted.Checked OrElse Me.cbTrash.Checked Then
                        If MsgBox(My.Resources.LA_Strings.LA_String435 + My.Resources.LA_Strings.LA_String434, MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                            Exit Sub
                        End If
                    End If
                End If
            End If
        End If


        ' The check interval must be numeric. A value over 30 shows a message and is set back to
        ' 30 in the text box, and saving continues.
        If Not IsNumeric(Me.tbCheckDays.Text) Then
            MsgBox(My.Resources.LA_Strings.LA_String436)
            Exit Sub
        ElseIf CInt(Me.tbCheckDays.Text) > 30 Then
            MsgBox(My.Resources.LA_Strings.LA_String437)
            Me.tbCheckDays.Text = "30"
        End If

        'figure out if we should save the movie library
        If Me.cbMovieLibrary.Checked Then
            ' MLFlag starts at zero. The loop below stores the bit of the single selected index
            ' among the first four, so index 2 gives MLFlag 4. A second selection among those four
            ' stops the save with a message.
            [Global].MLFlag = 0 'clear flag
            'overwriting flags for now, so only one flag 
            'is set just above
            For flag = 0 To 3 'only allow four flags
                If lbFlags.SelectedIndices.Contains(flag) Then
                    If setFlag Then
                        MsgBox(My.Resources.LA_Strings.LA_String438)
                        Exit Sub
                    End If
                    setFlag = True
                    [Global].MLFlag = 1 << flag
                End If
            Next flag
            ' ORs the bit of every selected index into MLFlag. With one selection among the first
            ' four, this leaves the value from the loop above unchanged.
            For Each flag In lbFlags.SelectedIndices
                [Global].MLFlag = [Global].MLFlag Or (1 << flag)
            Next flag
        Else

            ' With the library turned off, each of its handles that is open is closed and set to
            ' Nothing.
            If Not ([Global].MLbr Is Nothing) Then [Global].MLbr.Close() : [Global].MLbr = Nothing
            If Not ([Global].MLbw Is Nothing) Then [Global].MLbw.Close() : [Global].MLbw = Nothing
            If Not ([Global].MLIsw Is Nothing) Then [Global].MLIsw.Close() : [Global].MLIsw = Nothing
            If Not ([Global].MLfs Is Nothing) Then [Global].MLfs.Close() : [Global].MLfs = Nothing
        End If

        ' The main form's toolbar buttons follow the [Global] show flags as they stand when OK is
        ' clicked.
        MainForm.tsbArchive.Visible = [Global].showArchive
        MainForm.tsbAutoTag.Visible = [Global].showAutotag
        MainForm.tsbCopy.Visible = [Global].showCopy
        MainForm.tsbGrabber.Visible = [Global].showFrameGrabber
        MainForm.tsbIMDBBrowser.Visible = [Global].showIMDB
        MainForm.tsbOpen.Visible = [Global].showOpenFile
        MainForm.tsbPresets.Visible = [Global].showPresets
        MainForm.tsbToggle.Visible = [Global].showCheckAll
        MainForm.tsbWatch.Visible = [Global].showWatch
        MainForm.tsbWrite.Visible = [Global].showWrite
        If Not Me.alreadyWarnedAboutUIChanges Then
            ' A changed menu size only takes effect after a restart. The user is told once, and
            ' alreadyWarnedAboutUIChanges then stays True.
            If Me.startMenuItemSize <> Convert.ToInt32(Me.nudMenuSize.Value) Then
                MsgBox("You will need to exit and restart MetaX for UI changes to take effect.")
                Me.alreadyWarnedAboutUIChanges = True
            End If
        End If

        ' The directory is trimmed. Below, a non-empty value gets a trailing backslash and an
        ' empty value stays empty.
        [Global].MMDirectory = Me.tbMMDirectory.Text
        [Global].MMDirectory = [Global].MMDirectory.Trim()

        ' An empty separator falls back to a comma after a message.
        [Global].peopleSepChar = Me.tbCharSep.Text
        If [Global].peopleSepChar = "" Then
            MsgBox(My.Resources.LA_Strings.LA_String439)
            [Global].peopleSepChar = ","
        End If

        If [Global].MMDirectory <> "" Then
            If [Global].MMDirectory.Substring([Global].MMDirectory.Length - 1) <> "\" Then
                [Global].MMDirectory = [Global].MMDirectory & "\"
            End If
        End If

        ' Same trimming and trailing-backslash rule as the directory above, so logs go under a
        ' path ending in a backslash.
        [Global].logFileDirectory = Me.tbLogFile.Text
        [Global].logFileDirectory = [Global].logFileDirectory.Trim()
        If [Global].logFileDirectory <> "" Then
            If [Global].logFileDirectory.Substring([Global].logFileDirectory.Length - 1) <> "\" Then
                [Global].logFileDirectory = [Global].logFileDirectory & "\"
            End If
        End If

        [Global].dateString = Me.tbDateFormat.Text
        ' The four localText entries are copied into tagText by index.
        For flag = 0 To 3
            [Global].tagText(flag) = localText(flag)
        Next

        'check tag variables for allowed options
        If Me.cbMovies.Checked Then
            ' Every enabled format is checked instead of stopping at the first failure, so
            ' CheckTags can report each bad format before the summary message below.
            If Not CheckTags(Me.tbTagMovie.Text, "Movie") Then [error] = True
        End If

        If Me.cbTVShow.Checked Then
            If Not CheckTags(Me.tbTagTVShow.Text, My.Resources.LA_Strings.LA_String440) Then [error] = True
        End If

        If Me.cbTitleMovies.Checked Then
            If Not CheckTags(Me.tbMovieTitleTag.Text, "Movie") Then [error] = True
        End If

        If Me.cbTitleTV.Checked Then
            If Not CheckTags(Me.tbTVTitleTag.Text, My.Resources.LA_Strings.LA_String440) Then [error] = True
        End If

        If Me.cbEpisodeTitleTagging.Checked Then
            If Not CheckTags(Me.tbEpisodeTitleTag.Text, My.Resources.LA_Strings.LA_String440) Then [error] = True
        End If

        ' Any failed tag check keeps the dialog open, clears decoding, and stops before the
        ' language, search order and cover settings are saved.
        If [error] = True Then
            Me.DialogResult = DialogResult.None
            MsgBox(My.Resources.LA_Strings.LA_String442)
            [Global].decoding = False
            Exit Sub
        End If



        ' With no language selected, the first LanguageCodes entry is used. Code6292 is then
        ' filled from the name, the code is saved under defaultLanguage, and the main form's
        ' language button shows the name.
        If Me.lbLanguage.SelectedIndex = -1 Then
            [Global].TVDBDefaultLanguage = [Global].LanguageCodes(0) 'don't complain, just set to default!
        Else
            ' DirectCast requires the list items to be ISOCode instances, otherwise it throws
            ' InvalidCastException.
            [Global].TVDBDefaultLanguage = DirectCast(Me.lbLanguage.SelectedItem, [Global].ISOCode)
        End If
        [Global].TVDBDefaultLanguage.Code6292 = [Global].NameTo6292Code([Global].TVDBDefaultLanguage.name)
        [Global].SaveSetting([Global].sectionName, "defaultLanguage", [Global].TVDBDefaultLanguage.code)
        MainForm.btnLanguage.Text = [Global].TVDBDefaultLanguage.name

        Dim s1 As String
        Dim i2 As Integer
        Dim i As Integer

        ' Every slot is reset to -1 so slots left unfilled below are marked unused.
        For i = 0 To [Global].searchOrder.Length - 1
            [Global].searchOrder(i) = -1
        Next

        i = 0
        ' Each list entry is mapped to its index in searches and stored in list order. An index
        ' for which SearchOrderContains returns True is skipped, and i advances only when a slot
        ' is filled.
        For Each s1 In Me.lbSearchOrder.Items
            i2 = GetSearchIndex(s1)
            If Not [Global].SearchOrderContains(i2.ToString) Then
                [Global].searchOrder(i) = i2
                i = i + 1
                If i > [Global].searchOrder.Length Then
                    [Global].LogError(My.Resources.LA_Strings.LA_String443)
                    Exit For
                End If
            End If
        Next


        'checked values configure the cover resizing
        If Me.rbPercentage.Checked Then
            ' Percentage mode saves three settings and sets the matching [Global] fields, leaving
            ' the width and height values as they were.
            [Global].SaveSetting([Global].sectionName, "resizeCoverByPercentage", True)
            [Global].SaveSetting([Global].sectionName, "resizeCover", True)
            [Global].SaveSetting([Global].sectionName, "resizeCoverPercentage", Me.nudPercentage.Value.ToString)
            [Global].prefResizeCoverByPercentage = True
            [Global].prefResizeCoverPercentage = Convert.ToInt32(Me.nudPercentage.Value)
            [Global].prefResizeCover = True
        ElseIf Me.rbSize.Checked Then
            ' One side may be left blank only when the aspect ratio is kept.
            If (Me.tbHeight.Text = "") OrElse (Me.tbWidth.Text = "") Then
                If Not (Me.cbAspect.Checked) Then
                    [Global].LogError("If Maintain Aspect Ratio not checked, both width and height must be specified.")
                    Me.DialogResult = System.Windows.Forms.DialogResult.None
                    Exit Sub
                End If
            End If

            ' CheckHW accepts a number or a blank, so a blank side that passed the check above is
            ' allowed here too.
            If Not (CheckHW(Me.tbHeight.Text)) OrElse Not (CheckHW(Me.tbWidth.Text)) Then
                [Global].LogError("Cover resize width and height must be numeric.")
                Me.DialogResult = System.Windows.Forms.DialogResult.None
                Exit Sub
            End If
            [Global].SaveSetting([Global].sectionName, "resizeCoverByPercentage", "False")
            [Global].SaveSetting([Global].sectionName, "resizeCover", "True")
            ' A blank side is saved and stored as 0. For example, width 300 with a blank height
            ' and aspect kept stores 300 and 0.
            If Me.tbHeight.Text = "" Then
                [Global].SaveSetting([Global].sectionName, "resizeCoverHeight", "0")
                [Global].prefResizeCoverHeight = 0
            Else
                [Global].SaveSetting([Global].sectionName, "resizeCoverHeight", Me.tbHeight.Text)
                [Global].prefResizeCoverHeight = CInt(Me.tbHeight.Text)
            End If
            If Me.tbWidth.Text = "" Then
                [Global].SaveSetting([Global].sectionName, "resizeCoverWidth", "0")
                [Global].prefResizeCoverWidth = 0
            Else
                [Global].SaveSetting([Global].sectionName, "resizeCoverWidth", Me.tbWidth.Text)
                [Global].prefResizeCoverWidth = CInt(Me.tbWidth.Text)
            End If
            [Global].prefResizeCoverMaintainAspectRatio = Me.cbAspect.Checked
            [Global].SaveSetting([Global].sectionName, "resizeCoverMaintainAspectRatio", [Global].prefResizeCoverMaintainAspectRatio.ToString)
            [Global].prefResizeCoverByPercentage = False
            [Global].prefResizeCover = True
        Else
            ' With neither sizing option chosen, cover resizing is turned off.
            [Global].SaveSetting([Global].sectionName, "resizeCover", False)
            [Global].SaveSetting([Global].sectionName, "resizeCoverByPercentage", False)
            [Global].prefResizeCover = False
            [Global].prefResizeCoverByPercentage = False
        End If
        If Me.cbInvalidChars.Checked Then
            ' Replacing invalid filename characters requires a non-empty replacement, otherwise
            ' the dialog stays open.
            If Me.tbInvalidCharReplacement.Text = "" Then
                [Global].LogError("You must supply a character that will be used to replace invalid characters in the filename.")
                Me.DialogResult = Windows.Forms.DialogResult.None
                Exit Sub
            Else
                [Global].invalidFileCharReplacement = Me.tbInvalidCharReplacement.Text
            End If
        End If
        [Global].formFont = Me.localFormFont

        ' A %1 in a title format triggers a one-time warning, whose flag is saved in settings so
        ' it persists. A missing value leaves the Boolean False, and an unparsable value is logged
        ' and also left False, so in both cases the warning is shown.
        If Me.tbTVTitleTag.Text.Contains("%1") OrElse Me.tbMovieTitleTag.Text.Contains("%1") Then
            'alreadyTitleTagged
            s = [Global].GetSetting([Global].sectionName, "alreadyWarnedOnTitleTagging")
            Dim alreadyWarnedOnTitleTagging As Boolean
            If s <> "" Then
                If Not (Boolean.TryParse(s, alreadyWarnedOnTitleTagging)) Then
                    [Global].LogError("Invalid value in registry for alreadyWarnedOnTitleTagging")
                End If
            End If
            If Not (alreadyWarnedOnTitleTagging) Then
                [Global].LogError("If you use the %1 tag in TV or Movie Title tagging (it refers to the title), tagging a file that already has a title tag will create an incorrect result.")
                [Global].SaveSetting([Global].sectionName, "alreadyWarnedOnTitleTagging", True)
            End If
        End If

        ' Only after every check has passed are the preferences applied, the startup file opened,
        ' decoding cleared and the form closed with OK.
        [Global].ProcessPreferences(Me, False)
        [Global].OpenStartupFile()
        [Global].decoding = False
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns True for a numeric or whitespace-only string. For example, 250 and "" pass and abc
    ''' fails. The caller then treats blank as 0.
    ''' </summary>
    Private Function CheckHW(ByVal s As String) As Boolean

        If IsNumeric(s) OrElse (s.Trim = "") Then Return True
        Return False

    End Function

    ''' <summary>
    ''' Returns the position of s in searches. An unknown name is logged and mapped to the local
    ''' entry, SearchTypes.Local.
    ''' </summary>
    Private Function GetSearchIndex(ByVal s As String) As Integer
        Dim i As Integer

        ' Under Option Compare Text, a name that differs from an entry only in letter case still
        ' matches.
        For i = 0 To searches.Length - 1
            If searches(i) = s Then Return i
        Next i
        [Global].LogError(My.Resources.LA_Strings.LA_String444 + s)
        Return SearchTypes.Local
    End Function

    Private Function CheckTags(ByVal s As String, ByVal type As String) As Boolean

        Dim res() As String = s.Split("%"c)
        Dim i, k As Integer
        Dim j As Integer

        If res.Length = 1 Then
            'no %# variables found, format is not OK
            MsgBox(My.Resources.LA_Strings.LA_String445)
            Return False
        End If

        ' When the text does not start with %, res(0) holds the text before the first % and is
        ' skipped. When it does, res(0) is empty and the length test below skips it.
        If s.Trim.StartsWith("%") Then
            k = 0
        Else
            k = 1
        End If

        For i = k To res.Length - 1
            ' An empty piece, as between %% or after a trailing %, is skipped.
            If res(i).Length > 0 Then 'for %pi in movies
                If res(i).Substring(0, 1) <> "I" Then
                    If Not Integer.TryParse(res(i).Substring(0, 1), j) Then
                        [Global].LogError("Valid strings are % followed by a single digit.")
                        Return False
                    Else
                        If IsNumeric(res(i).Substring(0, 1)) Then
                            If type = My.Resources.LA_Strings.LA_String440 Then
                                If j < 0 OrElse j > 9 Then
                                    MsgBox(My.Resources.LA_Strings.LA_String446)
                                    Return False
                                End If
                            Else 'Movie
                                ' Any type other than the TV type name is checked against this
                                ' movie digit set.
                                If j <> 1 AndAlso j <> 2 AndAlso j <> 7 AndAlso j <> 8 AndAlso j <> 9 Then
                                    MsgBox(My.Resources.LA_Strings.LA_String447)
                                    Return False
                                End If
                            End If
                        Else
                            Return False
                        End If
                    End If
                End If
            End If
        Next i

        Return True

    End Function

    ''' <summary>
    ''' Closes with Cancel without running any of the OK handler's saving steps.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Choosing the recycle bin unticks cbOriginalsInDeleted, so the two options exclude each
    ''' other. If the bin is not active on the drive holding DBPath, the user must confirm, and No
    ''' unticks the box again. An exception during the check is logged with DBPath, and the box
    ''' stays ticked.
    ''' </summary>
    Private Sub cbTrash_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbTrash.CheckedChanged
        If loading Then Exit Sub
        If Me.cbTrash.Checked Then
            Try
                If Not RecycleBin.IsRecycleBinActive(System.IO.Path.GetPathRoot([Global].DBPath)) AndAlso MsgBox(My.Resources.LA_Strings.LA_String448 + My.Resources.LA_Strings.LA_String449, MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                    Me.cbTrash.Checked = False
                    Exit Sub
                End If
                Me.cbOriginalsInDeleted.Checked = False
            Catch ex As Exception
                [Global].LogError(My.Resources.LA_Strings.LA_String450 & [Global].DBPath)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Unticking cbTrash re-enters its handler with Checked False, which then does nothing.
    ''' </summary>
    Private Sub cbOriginalsInDeleted_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbOriginalsInDeleted.CheckedChanged
        If loading Then Exit Sub
        If Me.cbOriginalsInDeleted.Checked Then
            Me.cbTrash.Checked = False
        End If
    End Sub

    Private Sub btnClearUserGenres_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearUserGenres.Click
        ' After confirmation, deletes the user genre file if it exists, removes each user genre
        ' from the main form's genre list, and replaces userGenres with an empty collection.
        If MsgBox(My.Resources.LA_Strings.LA_String451, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            If File.Exists(UserGenreDBName) Then File.Delete(UserGenreDBName)
            Dim aStr As String
            For Each aStr In [Global].userGenres
                [Global].theForm.lbGenre.Items.Remove(aStr)
            Next
            [Global].userGenres = New Microsoft.VisualBasic.Collection
            [Global].decoding = True
            [Global].decoding = False
        End If
    End Sub

    Private Sub cbSendToITunes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSendToITunes.CheckedChanged
        ' Ticking requires the attach call to succeed when lpc is Nothing, otherwise the box is
        ' cleared with a logged error. In either case cbMovieLibrary is unticked, so the two
        ' options are not left on together.
        If Me.cbSendToITunes.Checked Then
            If [Global].lpc Is Nothing AndAlso Not ([Global].AttachToITunes()) Then
                [Global].LogError(My.Resources.LA_Strings.LA_String452)
                Me.cbSendToITunes.Checked = False
            End If
            Me.cbMovieLibrary.Checked = False
        End If

    End Sub
    Private Sub cbMovieLibrary_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbMovieLibrary.CheckedChanged
        Dim i As Integer
        ' The library database must open through GetMovieLibraryDB, otherwise the box is cleared.
        ' On success the flag list is shown and filled with the non-Nothing labels among the first
        ' four flagLabels, skipping labels already listed so repeated ticks add no duplicates.
        If Me.cbMovieLibrary.Checked Then
            If Not ([Global].GetMovieLibraryDB()) Then
                [Global].LogError(My.Resources.LA_Strings.LA_String453)
                Me.cbMovieLibrary.Checked = False
                Exit Sub
            End If
            Me.lblFlags.Visible = True
            Me.lbFlags.Visible = True
            For i = 0 To 3
                If [Global].flagLabels(i) IsNot Nothing Then
                    If Not Me.lbFlags.Items.Contains([Global].flagLabels(i)) Then
                        Me.lbFlags.Items.Add([Global].flagLabels(i))
                    End If
                End If
            Next
        Else
            Me.lblFlags.Visible = False
            Me.lbFlags.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' A non-empty format is stored in [Global] at once and ticks its enable box, so the value
    ''' changes even if the dialog is later cancelled. Clearing the text changes neither, and the
    ''' handler does nothing while loading.
    ''' </summary>
    Private Sub tbTagMovie_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbTagMovie.TextChanged
        If loading Then Exit Sub
        If Me.tbTagMovie.Text <> "" Then
            [Global].fileTagMovieFormat = Me.tbTagMovie.Text
            Me.cbMovies.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Same rule for the TV file tag format and cbTVShow.
    ''' </summary>
    Private Sub tbTagTVShow_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbTagTVShow.TextChanged
        If loading Then Exit Sub
        If Me.tbTagTVShow.Text <> "" Then
            [Global].fileTagTVShowFormat = Me.tbTagTVShow.Text
            Me.cbTVShow.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Same rule for the movie title format and cbTitleMovies.
    ''' </summary>
    Private Sub tbMovieTitleTag_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbMovieTitleTag.TextChanged
        If loading Then Exit Sub
        If Me.tbMovieTitleTag.Text <> "" Then
            [Global].titleTagMovieFormat = Me.tbMovieTitleTag.Text
            Me.cbTitleMovies.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Same rule for the TV title format and cbTitleTV.
    ''' </summary>
    Private Sub tbTVTitleTag_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbTVTitleTag.TextChanged
        If loading Then Exit Sub
        If Me.tbTVTitleTag.Text <> "" Then
            [Global].titleTagTVShowFormat = Me.tbTVTitleTag.Text
            Me.cbTitleTV.Checked = True
        End If
    End Sub

End Class
