' Event handlers for the preferences form that keep related controls in step as the user edits
' them, and that write the tagging choices straight into shared [Global] settings. Most handlers
' return at once while loading is True, so filling the controls from code raises no prompts, list
' edits or writes. Several controls drive each other: a checkbox fills its text box from [Global],
' typing ticks a checkbox, and the two naming checkboxes clear each other. The list boxes for
' search order, ratings, regex patterns and strings to remove are edited in place by handlers that
' take an item out and put it back in by index. Option Compare Text makes the string `=` tests in
' this file ignore case.
Option Compare Text

Imports System.Text.RegularExpressions
Imports System.IO

Partial Public Class Preferences
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Pairs a code with a display name, so the same value can be shown to the user and still carry
    ''' its code.
    ''' </summary>
    Public Structure countryInfo
        ''' <summary>
        ''' Friend fields, so only code in this assembly can read or set them.
        ''' </summary>
        Friend code, name As String

        Public Sub New(ByVal c As String, ByVal n As String)
            code = c
            name = n
        End Sub

        ''' <summary>
        ''' List and combo boxes show an item's ToString, so this makes them display the name rather
        ''' than the type name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return name
        End Function
    End Structure

    ''' <summary>
    ''' The text is stored in [Global] before the checkbox is ticked. Ticking it runs
    ''' cbEpisodeTitleTagging_CheckedChanged, which copies [Global].episodeTagTVShowFormat back into
    ''' this box, and that value already matches the typed text. Clearing the box leaves both the
    ''' stored format and the checkbox as they are.
    ''' </summary>
    Private Sub tbEpisodeTitleTag_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbEpisodeTitleTag.TextChanged
        If loading Then Exit Sub
        If Not tbEpisodeTitleTag.Text = "" Then
            [Global].episodeTagTVShowFormat = tbEpisodeTitleTag.Text
            cbEpisodeTitleTagging.Checked = True
        End If
    End Sub

    Private Sub cbMovies_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbMovies.CheckedChanged
        If loading Then Exit Sub
        ' Checking fills the box from the stored format. Unchecking only blanks the box and clears
        ' the flag, so the format in [Global] survives and comes back on the next check.
        If cbMovies.Checked Then
            tbTagMovie.Text = [Global].fileTagMovieFormat
            [Global].fileTagMovie = True
        Else
            tbTagMovie.Text = ""
            [Global].fileTagMovie = False
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as cbMovies_CheckedChanged: the stored TV file format is shown when checked and
    ''' hidden, but kept, when unchecked.
    ''' </summary>
    Private Sub cbTVShow_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbTVShow.CheckedChanged
        If loading Then Exit Sub
        If cbTVShow.Checked Then
            [Global].fileTagTVShow = True
            tbTagTVShow.Text = [Global].fileTagTVShowFormat
        Else
            tbTagTVShow.Text = ""
            [Global].fileTagTVShow = False
        End If
    End Sub

    ''' <summary>
    ''' The stored movie title format is shown or hidden with the checkbox, and the titleTagMovie
    ''' flag follows the check state.
    ''' </summary>
    Private Sub cbTitleMovies_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbTitleMovies.CheckedChanged
        If loading Then Exit Sub
        If cbTitleMovies.Checked Then
            tbMovieTitleTag.Text = [Global].titleTagMovieFormat
            [Global].titleTagMovie = True
        Else
            tbMovieTitleTag.Text = ""
            [Global].titleTagMovie = False
        End If
    End Sub

    ''' <summary>
    ''' Mirror of cbTitleMovies_CheckedChanged, for the TV title format and its flag.
    ''' </summary>
    Private Sub cbTitleTV_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbTitleTV.CheckedChanged
        If loading Then Exit Sub
        If cbTitleTV.Checked Then
            [Global].titleTagTVShow = True
            tbTVTitleTag.Text = [Global].titleTagTVShowFormat
        Else
            tbTVTitleTag.Text = ""
            [Global].titleTagTVShow = False
        End If
    End Sub

    ''' <summary>
    ''' This is the handler that tbEpisodeTitleTag_TextChanged triggers when typing ticks the box.
    ''' </summary>
    Private Sub cbEpisodeTitleTagging_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbEpisodeTitleTagging.CheckedChanged
        If loading Then Exit Sub
        If cbEpisodeTitleTagging.Checked Then
            [Global].episodeTagTVShow = True
            tbEpisodeTitleTag.Text = [Global].episodeTagTVShowFormat
        Else
            tbEpisodeTitleTag.Text = ""
            [Global].episodeTagTVShow = False
        End If
    End Sub

    ''' <summary>
    ''' Non-empty text ticks the movie directory option and enables tag-and-delete. Emptying the
    ''' text changes neither control.
    ''' </summary>
    Private Sub tbTagged_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbTaggedMovie.TextChanged
        If loading Then Exit Sub
        If Not tbTaggedMovie.Text = "" Then
            cbTaggedDirMovie.Checked = True
            cbTagAndDeleteMovie.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Tag-and-delete is unchecked before it is disabled, so it can never stay checked while greyed
    ''' out.
    ''' </summary>
    Private Sub cbTaggedDirMovie_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbTaggedDirMovie.CheckedChanged
        If loading Then Exit Sub
        If cbTaggedDirMovie.Checked Then
            tbTaggedMovie.Text = [Global].taggedDirMovie
            cbTagAndDeleteMovie.Enabled = True
        Else
            cbTagAndDeleteMovie.Checked = False
            cbTagAndDeleteMovie.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' TV counterpart of cbTaggedDirMovie_CheckedChanged, using [Global].taggedDirTV and
    ''' cbTagAndDeleteTV.
    ''' </summary>
    Private Sub cbTaggedDirTV_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbTaggedDirTV.CheckedChanged
        If loading Then Exit Sub
        If cbTaggedDirTV.Checked Then
            tbTaggedTV.Text = [Global].taggedDirTV
            cbTagAndDeleteTV.Enabled = True
        Else
            cbTagAndDeleteTV.Checked = False
            cbTagAndDeleteTV.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The message is shown before the entry is added. Checking appends the name at the end of the
    ''' search order, so a source that is turned off and on again drops to last place.
    ''' </summary>
    Private Sub cbTMDB_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbTMDB.CheckedChanged
        If loading Then Exit Sub
        If (cbTMDB.Checked) Then
            MsgBox(My.Resources.LA_Strings.LA_String454)
            lbSearchOrder.Items.Add("TMDB")
        Else
            lbSearchOrder.Items.Remove("TMDB")
        End If
    End Sub

    ''' <summary>
    ''' Same as cbTMDB_CheckedChanged: a message, then the entry is appended to, or removed from,
    ''' lbSearchOrder.
    ''' </summary>
    Private Sub cbTVDB_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbTVDB.CheckedChanged
        If loading Then Exit Sub
        If (cbTVDB.Checked) Then
            MsgBox(My.Resources.LA_Strings.LA_String455)
            lbSearchOrder.Items.Add("TVDB")
        Else
            lbSearchOrder.Items.Remove("TVDB")
        End If
    End Sub

    ''' <summary>
    ''' Adds or removes the entry with no prompt.
    ''' </summary>
    Private Sub cbGetiTunes_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbGetiTunes.CheckedChanged
        If loading Then Exit Sub
        If (cbGetiTunes.Checked) Then
            lbSearchOrder.Items.Add("iTunes")
        Else
            lbSearchOrder.Items.Remove("iTunes")
        End If
    End Sub

    ''' <summary>
    ''' Adds or removes the entry with no prompt, like cbGetiTunes_CheckedChanged.
    ''' </summary>
    Private Sub cbTVMaze_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbTVMaze.CheckedChanged
        If loading Then Exit Sub
        If (cbTVMaze.Checked) Then
            lbSearchOrder.Items.Add("TVMaze")
        Else
            lbSearchOrder.Items.Remove("TVMaze")
        End If
    End Sub


    ''' <summary>
    ''' Nothing happens with no selection (-1) or with the top item selected (0).
    ''' </summary>
    Private Sub btnSearchUp_Click(sender As System.Object, e As System.EventArgs) Handles btnSearchUp.Click
        If lbSearchOrder.SelectedIndex = -1 Then Exit Sub
        If lbSearchOrder.SelectedIndex = 0 Then Exit Sub
        ' Moves by removing and reinserting, then reselects so repeated clicks keep moving the
        ' same item. With [A,B,C] and B at 1: removing gives [A,C], inserting at 0 gives [B,A,C],
        ' and index 0 is selected.
        Dim value As String = lbSearchOrder.SelectedItem
        Dim pos As Integer = lbSearchOrder.SelectedIndex
        lbSearchOrder.Items.Remove(value)
        lbSearchOrder.Items.Insert(pos - 1, value)
        lbSearchOrder.SelectedIndex = pos - 1
    End Sub

    Private Sub btnSearchDown_Click(sender As System.Object, e As System.EventArgs) Handles btnSearchDown.Click
        If lbSearchOrder.SelectedIndex = -1 Then Exit Sub
        ' The last index is Count - 1, so with three items a selection at 2 stays put.
        If lbSearchOrder.SelectedIndex = lbSearchOrder.Items.Count - 1 Then Exit Sub
        Dim value As String = lbSearchOrder.SelectedItem
        Dim pos As Integer = lbSearchOrder.SelectedIndex
        lbSearchOrder.Items.Remove(value)
        ' After the removal, pos + 1 is still a valid index. With [A,B,C] and A at 0: removing
        ' gives [B,C], inserting at 1 gives [B,A,C].
        lbSearchOrder.Items.Insert(pos + 1, value)
        lbSearchOrder.SelectedIndex = pos + 1
    End Sub

    ''' <summary>
    ''' This handler is guarded by streamingValue rather than loading. Answering No unchecks the
    ''' box, which raises this handler again, but it then does nothing because Checked is False.
    ''' </summary>
    Private Sub cbNetworkStream_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbNetworkStream.CheckedChanged
        If Not streamingValue Then
            If cbNetworkStream.Checked Then
                If MsgBox(My.Resources.LA_Strings.LA_String456 & My.Resources.LA_Strings.LA_String457, MsgBoxStyle.YesNo) = MsgBoxResult.No Then cbNetworkStream.Checked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' The target index is worked out before the removal. With [A,B,C] and B at 1, p = 2; removing
    ''' gives [A,C], and inserting at 2 appends, giving [A,C,B].
    ''' </summary>
    Private Sub btnDown_Click(sender As System.Object, e As System.EventArgs) Handles btnDown.Click
        If lbChosenRatings.SelectedItems.Count = 0 Then Exit Sub
        If lbChosenRatings.SelectedIndex = lbChosenRatings.Items.Count - 1 Then Exit Sub
        Dim p As Integer = lbChosenRatings.SelectedIndex + 1
        Dim value As [Global].CountryRating = lbChosenRatings.SelectedItem
        lbChosenRatings.Items.Remove(value)
        lbChosenRatings.Items.Insert(p, value)
        lbChosenRatings.SelectedIndex = p
    End Sub

    ''' <summary>
    ''' With [A,B,C] and C at 2, p = 1; removing gives [A,B], and inserting at 1 gives [A,C,B].
    ''' </summary>
    Private Sub btnUp_Click(sender As System.Object, e As System.EventArgs) Handles btnUp.Click
        If lbChosenRatings.SelectedItems.Count = 0 Then Exit Sub
        If lbChosenRatings.SelectedIndex = 0 Then Exit Sub
        Dim p As Integer = lbChosenRatings.SelectedIndex - 1
        Dim value As [Global].CountryRating = lbChosenRatings.SelectedItem
        lbChosenRatings.Items.Remove(value)
        lbChosenRatings.Items.Insert(p, value)
        lbChosenRatings.SelectedIndex = p
    End Sub

    ''' <summary>
    ''' Moves the selected rating from the available list to the end of the chosen list, so each
    ''' rating sits in only one of the two boxes.
    ''' </summary>
    Private Sub btnAdd_Click(sender As System.Object, e As System.EventArgs) Handles btnAdd.Click
        If lbRatings.SelectedItems.Count = 0 Then Exit Sub
        Dim value As [Global].CountryRating = lbRatings.SelectedItem
        lbRatings.Items.Remove(value)
        lbChosenRatings.Items.Add(value)
    End Sub

    ''' <summary>
    ''' The rating goes back to the end of lbRatings, not to the place it first held.
    ''' </summary>
    Private Sub btnDel_Click(sender As System.Object, e As System.EventArgs) Handles btnDel.Click
        If lbChosenRatings.SelectedItems.Count = 0 Then Exit Sub
        Dim value As [Global].CountryRating = lbChosenRatings.SelectedItem
        lbRatings.Items.Add(value)
        lbChosenRatings.Items.Remove(value)
    End Sub

    ''' <summary>
    ''' ShowDialog blocks, so the rebuild runs only after the editor closes, whatever its result.
    ''' lbRatings is then refilled with every entry of [Global].countryRatings.
    ''' </summary>
    Private Sub btnCustomRatings_Click(sender As System.Object, e As System.EventArgs) Handles btnCustomRatings.Click
        Dim editF As New EditCustomRatings
        editF.ShowDialog()
        lbRatings.Items.Clear()
        For Each rat As [Global].CountryRating In [Global].countryRatings
            lbRatings.Items.Add(rat)
        Next
    End Sub

    ''' <summary>
    ''' The current local font is the dialog's starting choice, and FontMustExist makes the dialog
    ''' accept only installed fonts.
    ''' </summary>
    Private Sub btnSelectFont_Click(sender As System.Object, e As System.EventArgs) Handles btnSelectFont.Click
        Dim fd As New FontDialog
        fd.FontMustExist = True
        fd.Font = localFormFont
        fd.ShowEffects = False
        Dim result As DialogResult = fd.ShowDialog
        If result = DialogResult.OK Then
            ' Only OK applies the font, through [Global].SetFont on this form.
            localFormFont = fd.Font
            [Global].SetFont(Me, localFormFont)
        ElseIf result = DialogResult.Cancel Then
            If MsgBox("Revert to default fonts?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                localFormFont = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Under Option Compare Text this test ignores case, so "YYYY-MM-DD" also passes. Any other
    ''' value logs an error, but the text is left as typed.
    ''' </summary>
    Private Sub tbDateFormat_Leave(sender As System.Object, e As System.EventArgs) Handles tbDateFormat.Leave
        If Not tbDateFormat.Text = "yyyy-MM-dd" Then
            [Global].LogError(My.Resources.LA_Strings.LA_String458)
        End If
    End Sub

    ''' <summary>
    ''' The new pattern passes two checks before it is added: it must not already be in the list,
    ''' and it must compile as a Regex.
    ''' </summary>
    Private Sub btnTVAdd_Click(sender As System.Object, e As System.EventArgs) Handles btnTVAdd.Click
        Dim ap As New AddPreset
        ap.Text = My.Resources.LA_Strings.LA_String459
        If ap.ShowDialog = DialogResult.OK Then
            ' Items.Contains compares items with Equals, so Option Compare Text does not apply
            ' here and "abc" and "ABC" count as different patterns.
            If (lbTVRegex.Items.Contains(ap.tbPresetName.Text)) Then
                MsgBox(My.Resources.LA_Strings.LA_String460 & ap.tbPresetName.Text)
            Else
                Try
                    ' The Regex is built only so that a bad pattern throws, for example "(" with
                    ' no closing bracket. The object itself is then discarded.
                    Dim c As New Regex(ap.tbPresetName.Text)
                Catch ex As Exception
                    MsgBox(ap.tbPresetName.Text & " is not a valid regular expression.")
                    ' Returns without adding anything to the list.
                    Exit Sub
                End Try
                lbTVRegex.Items.Add(ap.tbPresetName.Text)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Removes by item, not by index, so with duplicate entries the first matching one goes.
    ''' </summary>
    Private Sub btnTVDelete_Click(sender As System.Object, e As System.EventArgs) Handles btnTVDelete.Click
        If lbTVRegex.SelectedIndex <> -1 Then
            lbTVRegex.Items.Remove(lbTVRegex.SelectedItem)
        End If
    End Sub

    ''' <summary>
    ''' Same checks as btnTVAdd_Click (duplicate, then compiling the Regex), applied to
    ''' lbMovieRegex.
    ''' </summary>
    Private Sub btnMovieAdd_Click(sender As System.Object, e As System.EventArgs) Handles btnMovieAdd.Click
        Dim ap As New AddPreset
        ap.Text = My.Resources.LA_Strings.LA_String461
        If ap.ShowDialog = DialogResult.OK Then
            If lbMovieRegex.Items.Contains(ap.tbPresetName.Text) Then
                MsgBox(My.Resources.LA_Strings.LA_String462 & ap.tbPresetName.Text)
            Else
                Try
                    Dim c As New Regex(ap.tbPresetName.Text)
                Catch ex As Exception
                    MsgBox(ap.tbPresetName.Text & " is not a valid regular expression.")
                    Exit Sub
                End Try
                lbMovieRegex.Items.Add(ap.tbPresetName.Text)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Does nothing when no pattern is selected.
    ''' </summary>
    Private Sub btnMovieDelete_Click(sender As System.Object, e As System.EventArgs) Handles btnMovieDelete.Click
        If lbMovieRegex.SelectedIndex <> -1 Then
            lbMovieRegex.Items.Remove(lbMovieRegex.SelectedItem)
        End If
    End Sub

    ''' <summary>
    ''' The same move as btnSearchUp_Click, except that the selection is not set again afterwards.
    ''' </summary>
    Private Sub btnTVUp_Click(sender As System.Object, e As System.EventArgs) Handles btnTVUp.Click
        If lbTVRegex.SelectedIndex = -1 Then Exit Sub
        If lbTVRegex.SelectedIndex = 0 Then Exit Sub
        Dim value As String = lbTVRegex.SelectedItem
        Dim pos As Integer = lbTVRegex.SelectedIndex
        lbTVRegex.Items.Remove(value)
        lbTVRegex.Items.Insert(pos - 1, value)
    End Sub

    ''' <summary>
    ''' The last item (Count - 1) cannot move down.
    ''' </summary>
    Private Sub btnTVDown_Click(sender As System.Object, e As System.EventArgs) Handles btnTVDown.Click
        If lbTVRegex.SelectedIndex = -1 Then Exit Sub
        If lbTVRegex.SelectedIndex = lbTVRegex.Items.Count - 1 Then Exit Sub
        Dim value As String = lbTVRegex.SelectedItem
        Dim pos As Integer = lbTVRegex.SelectedIndex
        lbTVRegex.Items.Remove(value)
        lbTVRegex.Items.Insert(pos + 1, value)
    End Sub

    ''' <summary>
    ''' The top item (index 0) and the no-selection case (-1) leave the list unchanged.
    ''' </summary>
    Private Sub btnMovieUp_Click(sender As System.Object, e As System.EventArgs) Handles btnMovieUp.Click
        If lbMovieRegex.SelectedIndex = -1 Then Exit Sub
        If lbMovieRegex.SelectedIndex = 0 Then Exit Sub
        Dim value As String = lbMovieRegex.SelectedItem
        Dim pos As Integer = lbMovieRegex.SelectedIndex
        lbMovieRegex.Items.Remove(value)
        lbMovieRegex.Items.Insert(pos - 1, value)
    End Sub

    ''' <summary>
    ''' Moves the selected pattern one place down by removing it and reinserting it at pos + 1.
    ''' </summary>
    Private Sub btnMovieDown_Click(sender As System.Object, e As System.EventArgs) Handles btnMovieDown.Click
        If lbMovieRegex.SelectedIndex = -1 Then Exit Sub
        If lbMovieRegex.SelectedIndex = lbMovieRegex.Items.Count - 1 Then Exit Sub
        Dim value As String = lbMovieRegex.SelectedItem
        Dim pos As Integer = lbMovieRegex.SelectedIndex
        lbMovieRegex.Items.Remove(value)
        lbMovieRegex.Items.Insert(pos + 1, value)
    End Sub

    ''' <summary>
    ''' The selected text is loaded into the dialog, and its index is kept so the edited value
    ''' returns to the same place. With [A,B,C] and B edited to X: removing gives [A,C], inserting
    ''' at 1 gives [A,X,C]. Cancel leaves the list untouched.
    ''' </summary>
    Private Sub btnTVEdit_Click(sender As System.Object, e As System.EventArgs) Handles btnTVEdit.Click
        Dim ap As New AddPreset
        If lbTVRegex.SelectedIndex = -1 Then Exit Sub
        Dim value As String = lbTVRegex.SelectedItem
        Dim pos As Integer = lbTVRegex.SelectedIndex
        ap.tbPresetName.Text = value
        ' Unlike the add handlers, the edited text is not checked for duplicates or Regex validity
        ' before it goes back into the list.
        If ap.ShowDialog() = DialogResult.OK Then
            lbTVRegex.Items.Remove(lbTVRegex.SelectedItem)
            lbTVRegex.Items.Insert(pos, ap.tbPresetName.Text)
        End If
    End Sub

    ''' <summary>
    ''' Movie counterpart of btnTVEdit_Click: the item is replaced in place at its original index,
    ''' and only when the dialog returns OK.
    ''' </summary>
    Private Sub btnMovieEdit_Click(sender As System.Object, e As System.EventArgs) Handles btnMovieEdit.Click
        Dim ap As New AddPreset
        If lbMovieRegex.SelectedIndex = -1 Then Exit Sub
        Dim value As String = lbMovieRegex.SelectedItem
        Dim pos As Integer = lbMovieRegex.SelectedIndex
        ap.tbPresetName.Text = value
        If ap.ShowDialog() = DialogResult.OK Then
            lbMovieRegex.Items.Remove(lbMovieRegex.SelectedItem)
            lbMovieRegex.Items.Insert(pos, ap.tbPresetName.Text)
        End If
    End Sub

    ''' <summary>
    ''' Edits a string to remove by replacing it at the same index, as btnTVEdit_Click does.
    ''' </summary>
    Private Sub btnTVEditString_Click(sender As System.Object, e As System.EventArgs) Handles btnTVEditString.Click
        Dim ap As New AddPreset
        If lbTVRemoveStrings.SelectedIndex = -1 Then Exit Sub
        Dim value As String = lbTVRemoveStrings.SelectedItem
        Dim pos As Integer = lbTVRemoveStrings.SelectedIndex
        ap.tbPresetName.Text = value
        If ap.ShowDialog() = DialogResult.OK Then
            lbTVRemoveStrings.Items.Remove(lbTVRemoveStrings.SelectedItem)
            lbTVRemoveStrings.Items.Insert(pos, ap.tbPresetName.Text)
        End If
    End Sub

    ''' <summary>
    ''' Appends whatever text the dialog returns on OK, with no duplicate or format check.
    ''' </summary>
    Private Sub btnTVAddString_Click(sender As System.Object, e As System.EventArgs) Handles btnTVAddString.Click
        Dim ap As New AddPreset
        ap.Text = My.Resources.LA_Strings.LA_String463
        If ap.ShowDialog() = DialogResult.OK Then
            lbTVRemoveStrings.Items.Add(ap.tbPresetName.Text)
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected string if one is selected.
    ''' </summary>
    Private Sub btnTVDeleteString_Click(sender As System.Object, e As System.EventArgs) Handles btnTVDeleteString.Click
        If lbTVRemoveStrings.SelectedIndex <> -1 Then
            lbTVRemoveStrings.Items.Remove(lbTVRemoveStrings.SelectedItem)
        End If
    End Sub

    ''' <summary>
    ''' Appends the dialog text to the movie strings to remove when the dialog returns OK.
    ''' </summary>
    Private Sub btnMovieAddString_Click(sender As System.Object, e As System.EventArgs) Handles btnMovieAddString.Click
        Dim ap As New AddPreset
        ap.Text = My.Resources.LA_Strings.LA_String464
        If ap.ShowDialog() = DialogResult.OK Then
            lbMovieRemoveStrings.Items.Add(ap.tbPresetName.Text)
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected movie string if one is selected.
    ''' </summary>
    Private Sub btnMovieDeleteString_Click(sender As System.Object, e As System.EventArgs) Handles btnMovieDeleteString.Click
        If lbMovieRemoveStrings.SelectedIndex <> -1 Then
            lbMovieRemoveStrings.Items.Remove(lbMovieRemoveStrings.SelectedItem)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the selected movie string in place, keeping its index.
    ''' </summary>
    Private Sub btnMovieEditString_Click(sender As System.Object, e As System.EventArgs) Handles btnMovieEditString.Click
        Dim ap As New AddPreset
        If lbMovieRemoveStrings.SelectedIndex = -1 Then Exit Sub
        Dim value As String = lbMovieRemoveStrings.SelectedItem
        Dim pos As Integer = lbMovieRemoveStrings.SelectedIndex
        ap.tbPresetName.Text = value
        If ap.ShowDialog() = DialogResult.OK Then
            lbMovieRemoveStrings.Items.Remove(lbMovieRemoveStrings.SelectedItem)
            lbMovieRemoveStrings.Items.Insert(pos, ap.tbPresetName.Text)
        End If
    End Sub

    ''' <summary>
    ''' The two naming options exclude each other. syncingNameOptions stops the cleared box's own
    ''' handler from clearing this one back. Any change here, uncheck included, leaves the other box
    ''' unchecked.
    ''' </summary>
    Private Sub cbKodiFilename_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbKodiFilename.CheckedChanged
        If syncingNameOptions Then Exit Sub
        syncingNameOptions = True
        cbUseGenericNames.Checked = False
        syncingNameOptions = False
    End Sub

    ''' <summary>
    ''' Mirror of cbKodiFilename_CheckedChanged, sharing the same syncingNameOptions guard.
    ''' </summary>
    Private Sub cbUseGenericNames_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbUseGenericNames.CheckedChanged
        If syncingNameOptions Then Exit Sub
        syncingNameOptions = True
        cbKodiFilename.Checked = False
        syncingNameOptions = False
    End Sub

    ''' <summary>
    ''' Checking the box with both height and width filled is refused and the box is unchecked
    ''' again. That raises this handler once more, which then does nothing because Checked is False.
    ''' </summary>
    Private Sub cbAspect_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbAspect.CheckedChanged
        If cbAspect.Checked Then
            If Not tbHeight.Text = "" AndAlso Not tbWidth.Text = "" Then
                MsgBox("If Maintain Aspect Ratio checked, only one of height and width can be entered.")
                cbAspect.Checked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' The order matters: clearing the radio buttons runs their handlers, which set
    ''' btnDontResize.Enabled to True. Disabling the button after them is what leaves it disabled.
    ''' </summary>
    Private Sub btnDontResize_Click(sender As System.Object, e As System.EventArgs) Handles btnDontResize.Click
        rbPercentage.Checked = False
        rbSize.Checked = False
        btnDontResize.Enabled = False
        tbHeight.Text = ""
        tbWidth.Text = ""
        ' Done last, after the size fields are emptied.
        cbAspect.Checked = False
    End Sub

    ''' <summary>
    ''' Runs both when the option is checked and when it is unchecked. It enables the percentage
    ''' input and disables the explicit size inputs.
    ''' </summary>
    Private Sub rbPercentage_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbPercentage.CheckedChanged
        btnDontResize.Enabled = True
        nudPercentage.Enabled = True
        tbHeight.Enabled = False
        tbWidth.Enabled = False
        cbAspect.Enabled = False
    End Sub

    ''' <summary>
    ''' The opposite of rbPercentage_CheckedChanged: it enables height, width and the aspect option
    ''' and disables the percentage.
    ''' </summary>
    Private Sub rbSize_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbSize.CheckedChanged
        btnDontResize.Enabled = True
        nudPercentage.Enabled = False
        cbAspect.Enabled = True
        tbHeight.Enabled = True
        tbWidth.Enabled = True
    End Sub

    ''' <summary>
    ''' With the aspect box checked, a width typed while a height is present is cleared, so at most
    ''' one of the two dimensions holds a value.
    ''' </summary>
    Private Sub tbWidth_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbWidth.TextChanged
        If cbAspect.Checked Then
            If Not tbHeight.Text = "" Then
                MsgBox("If Maintain Aspect Ratio checked, only one of height and width can be entered.")
                tbWidth.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of tbWidth_TextChanged: a height typed while a width is present is cleared.
    ''' </summary>
    Private Sub tbHeight_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbHeight.TextChanged
        If cbAspect.Checked Then
            If Not tbWidth.Text = "" Then
                MsgBox("If Maintain Aspect Ratio checked, only one of height and width can be entered.")
                tbHeight.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the first character is tested. For example "a?" passes because 'a' is valid, while "?"
    ''' alone is rejected, because '?' is among the characters Path.GetInvalidFileNameChars returns
    ''' on Windows.
    ''' </summary>
    Private Sub tbInvalidCharReplacement_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbInvalidCharReplacement.TextChanged
        If tbInvalidCharReplacement.Text = "" Then Exit Sub
        Dim invalidChars As Char() = Path.GetInvalidFileNameChars
        Dim thechar As Char = tbInvalidCharReplacement.Text(0)
        For Each ic As Char In invalidChars
            If ic = thechar Then
                MsgBox(thechar & " is not a valid character for use in a filename.")
                ' Setting the text to empty raises this handler again, and it then returns at the
                ' empty check.
                tbInvalidCharReplacement.Text = ""
            End If
        Next
    End Sub

    ''' <summary>
    ''' The clear-queue option is only enabled while write-after-autotag is checked, and it is
    ''' unchecked whenever it becomes disabled.
    ''' </summary>
    Private Sub cbWriteAfterAutoTag_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbWriteAfterAutoTag.CheckedChanged
        cbClearQAfterAutotagWrite.Enabled = cbWriteAfterAutoTag.Checked
        If Not cbClearQAfterAutotagWrite.Enabled Then cbClearQAfterAutotagWrite.Checked = False
    End Sub

    ''' <summary>
    ''' One handler for all the toolbar-visibility checkboxes and the menu-size control, and it uses
    ''' Click rather than CheckedChanged. After the first warning sets alreadyWarnedAboutUIChanges,
    ''' later clicks are silent.
    ''' </summary>
    Private Sub cbShow_Click(sender As System.Object, e As System.EventArgs) Handles cbShowArchive.Click, cbShowAutotag.Click, cbShowCheckAll.Click, cbShowCopy.Click, cbShowFrameGrabber.Click, cbShowIMDB.Click, cbShowOpenFile.Click, cbShowPresets.Click, cbShowWatch.Click, cbShowWrite.Click, nudMenuSize.Click
        If loading Then Exit Sub
        If alreadyWarnedAboutUIChanges Then Exit Sub
        MsgBox("You will need to exit and restart MetaX for UI changes to take effect.")
        alreadyWarnedAboutUIChanges = True
    End Sub

    ''' <summary>
    ''' Empty text is allowed. Anything else must parse as an integer, or it is logged and cleared.
    ''' TryParse accepts "-5" and surrounding spaces, but rejects "12a" and "1.5".
    ''' </summary>
    Private Sub tbFrameWidth720p_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbFrameWidth720p.TextChanged
        Dim test As Integer
        If Not tbFrameWidth720p.Text = "" Then
            If Not Integer.TryParse(tbFrameWidth720p.Text, test) Then
                [Global].LogError("Frame width must be an integer")
                tbFrameWidth720p.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same check as tbFrameWidth720p_TextChanged. Clearing the box raises TextChanged again, and
    ''' the empty-text test ends that second call.
    ''' </summary>
    Private Sub tbFrameWidth1280p_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbFrameWidth1280p.TextChanged
        Dim test As Integer
        If Not tbFrameWidth1280p.Text = "" Then
            If Not Integer.TryParse(tbFrameWidth1280p.Text, test) Then
                [Global].LogError("Frame width must be an integer")
                tbFrameWidth1280p.Text = ""
            End If
        End If
    End Sub
End Class
