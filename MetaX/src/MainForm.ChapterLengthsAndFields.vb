' Handles the chapter buttons on the batch tab and the edit events of the metadata text boxes,
' working on the MP4Data objects held in the Tag of the selected lvQueue items. The chapter
' handlers rebuild or extend each file's Chapters array, set ChaptersToggle, and then refresh the
' GUI or write the chapters out as text. Most field handlers return while the shared decoding flag
' is set, so filling the form from code records no edits. Otherwise they tick the matching
' checkbox and pass the value to SaveMpdFieldToTags. The changingActors and changingCast flags
' stop the actors, cast and show boxes from endlessly rewriting one another. Option Compare Text
' makes the string comparisons here, such as Kind = "TV Show", case-insensitive.
Option Compare Text

Imports System.IO
Imports iTunesLib
Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.Web
Imports System.Management

Imports HtmlAgilityPack

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Batch Fix Chapters Tab"

    ''' <summary>
    ''' Works on the first selected queue item only. It fetches chapters from GetMetaXChapterInfo,
    ''' then either appends them (Shift held) or hands them to MergeChapters.
    ''' </summary>
    Private Sub btnMetaX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMetaX.Click
        Dim myFile As MP4Data
        Dim addedChaps() As chapterData
        If lvQueue.SelectedItems.Count > 0 Then
            myFile = DirectCast(lvQueue.SelectedItems(0).Tag, MP4Data)
            addedChaps = GetMetaXChapterInfo(myFile)
            If addedChaps IsNot Nothing Then
                'append new chapters to existing if shift is held down
                If Control.ModifierKeys = Keys.Shift Then
                    Dim newChapNum As Integer
                    Dim thisChap As chapterData
                    ' New chapters are numbered after the existing ones. For example, with 3
                    ' existing and 2 added chapters, the added ones become 4 and 5, the array
                    ' grows to 5 entries, and they are copied in starting at index 3.
                    newChapNum = If(myFile.Chapters Is Nothing, 0, myFile.Chapters.Length)
                    For i = 0 To addedChaps.Length - 1
                        ' Each element is copied out, renumbered and written back into the array
                        ' before the array copy below.
                        thisChap = addedChaps(i)
                        thisChap.number = newChapNum + i + 1
                        addedChaps(i) = thisChap
                    Next
                    ' ReDim Preserve keeps the existing chapters and leaves room at the end. When
                    ' Chapters is Nothing, it creates a fresh array of the added length.
                    ReDim Preserve myFile.Chapters(newChapNum + addedChaps.Length - 1)
                    Array.Copy(addedChaps, 0, myFile.Chapters, newChapNum, addedChaps.Length)
                Else
                    MergeChapters(myFile.Chapters, addedChaps, True)
                End If
                ' The flag is set both before and after the GUI refresh and the checkbox change,
                ' so it is True on exit whatever those calls do.
                myFile.ChaptersToggle = True
                'update chapter infomation in the GUI
                DecodeMPD(myFile, False)
                cbChapters.Checked = True
                myFile.ChaptersToggle = True
            Else
                LogStatus(My.Resources.LA_Strings.LA_String628)
            End If
        Else
            LogStatus(My.Resources.LA_Strings.LA_String630)
        End If
    End Sub


    ''' <summary>
    ''' Splits every selected file into chapters of the length typed in tbChapFixedLen, with the
    ''' last chapter taking whatever time remains.
    ''' </summary>
    Private Sub btnChapFixedLen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChapFixedLen.Click

        Dim theFile As MP4Data
        Dim theTime As TimeSpan
        Dim chaplen As String
        Dim fixedTotal As TimeSpan, chapterCount As Integer

        If tbChapFixedLen.Text = "" Then
            MsgBox(My.Resources.LA_Strings.LA_String631)
            Exit Sub
        End If

        ' Input with at most one colon is treated as minutes:seconds. "5:30" has no colon after
        ' its first one, so it becomes "0:5:30", which parses as 5 min 30 s rather than 5 h 30
        ' min. "1:05:30" is left unchanged.
        If tbChapFixedLen.Text.Substring(tbChapFixedLen.Text.IndexOf(":") + 1).IndexOf(":") = -1 Then
            chaplen = "0:" & tbChapFixedLen.Text
        Else
            chaplen = tbChapFixedLen.Text
        End If

        ' A zero length is rejected because theTime.Ticks is the divisor in the chapter count
        ' below.
        If TimeSpan.TryParse(chaplen, theTime) = False OrElse theTime.Ticks = 0 Then
            MsgBox(My.Resources.LA_Strings.LA_String631)
            Exit Sub
        End If
        If lvQueue.SelectedItems.Count = 0 Then Exit Sub

        chapDecoding = True
        For i = 0 To lvQueue.SelectedItems.Count - 1
            theFile = DirectCast(lvQueue.SelectedItems(i).Tag, MP4Data)
            fixedTotal = New TimeSpan(0)
            ' Count = whole chapters + 1. A 95-minute file cut into 10-minute chapters gives
            ' floor(9.5) + 1 = 10 chapters: nine of 10 minutes and a last one of 5. An exact
            ' multiple such as 90 minutes also gives 10, the last with zero duration.
            chapterCount = Math.Floor(theFile.duration.Ticks / theTime.Ticks) + 1
            ' ReDim Preserve keeps the titles of chapters that still fit and drops any beyond the
            ' new count. Added entries start with empty titles and get the default name below.
            ReDim Preserve theFile.Chapters(chapterCount - 1)
            For j = 0 To theFile.Chapters.Length - 2
                ' Only empty titles are replaced, using the resource prefix plus the 1-based
                ' number, so titles the user has typed survive re-chaptering.
                If theFile.Chapters(j).title = "" Then theFile.Chapters(j).title = My.Resources.LA_Strings.LA_String293 & (j + 1).ToString
                theFile.Chapters(j).number = j + 1
                theFile.Chapters(j).duration = theTime

                fixedTotal = fixedTotal + theTime
            Next
            If theFile.Chapters(theFile.Chapters.Length - 1).title = "" Then theFile.Chapters(theFile.Chapters.Length - 1).title = My.Resources.LA_Strings.LA_String293 & theFile.Chapters.Length
            theFile.Chapters(theFile.Chapters.Length - 1).number = theFile.Chapters.Length
            ' The last chapter takes the file duration minus the fixed chapters, so the durations
            ' add up to the whole file.
            theFile.Chapters(theFile.Chapters.Length - 1).duration = theFile.duration.Subtract(fixedTotal)
            theFile.ChaptersToggle = True
        Next
        chapDecoding = False
        cbChapters.Checked = True

        ' The chapter grid is only reloaded when exactly one file is selected, because only then
        ' does it show that file.
        If lvQueue.SelectedItems.Count = 1 Then
            lvQueue_SelectedIndexChanged(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Divides the selected file's duration by the current number of chapter grid rows, writes the
    ''' result into the fixed-length box as M:SS, and reuses the fixed-length handler. A 50-minute
    ''' file with 3 rows gives 16:40. Fractions of a second are lost in the text.
    ''' </summary>
    Private Sub btnChapEvenLen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChapEvenLen.Click
        Dim theFile As MP4Data
        Dim chapLen As TimeSpan

        If lvQueue.SelectedItems.Count <> 1 Then Exit Sub

        theFile = DirectCast(lvQueue.SelectedItems(0).Tag, MP4Data)
        chapLen = New TimeSpan(theFile.duration.Ticks / dgvChapters.Rows.Count)
        tbChapFixedLen.Text = chapLen.Minutes.ToString & ":" & chapLen.Seconds.ToString("D2")

        btnChapFixedLen_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' For each selected file, asks for a target path and writes one line per chapter. The open
    ''' dialog, with CheckFileExists off, also lets the user type a new name. One dialog instance is
    ''' reused for every file.
    ''' </summary>
    Private Sub btnChapterExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChapterExport.Click
        Dim newFile As StreamWriter
        Dim theFile As MP4Data
        Dim ofd As New OpenFileDialog

        If lvQueue.SelectedItems.Count = 0 Then Exit Sub
        For j = 0 To lvQueue.SelectedItems.Count - 1
            theFile = DirectCast(lvQueue.SelectedItems(j).Tag, MP4Data)
            ' A file without chapters stops the whole export, so later selected files are not
            ' exported either.
            If theFile.Chapters.Length = 0 Then
                LogStatus(My.Resources.LA_Strings.LA_String632)
                Exit Sub
            End If

            ofd.Title = My.Resources.LA_Strings.LA_String633
            ofd.DefaultExt = "txt"
            ofd.CheckFileExists = False
            ofd.Multiselect = False
            ofd.InitialDirectory = Path.GetDirectoryName(theFile.Filename)

            If ofd.ShowDialog = DialogResult.OK Then
                If File.Exists(ofd.FileName) Then
                    ' Declining the overwrite ends the export for all remaining files. A failed
                    ' delete logs an error and leaves the loop.
                    If MyMsgBox((ofd.FileName & My.Resources.LA_Strings.LA_String634), MsgBoxStyle.YesNo, "") = DialogResult.No Then Exit Sub
                    Try
                        File.Delete(ofd.FileName)
                    Catch ex As Exception
                        LogError(My.Resources.LA_Strings.LA_String12 & ofd.FileName)
                        Exit For
                    End Try
                End If

                newFile = New StreamWriter(ofd.FileName)
                For Each c As chapterData In theFile.Chapters
                    ' Chapters of zero duration are written as "3. Title". Otherwise the TimeSpan
                    ' is appended, as in "3. Title [00:05:00]".
                    If c.duration.TotalSeconds = 0 Then
                        newFile.WriteLine(c.number & ". " & c.title)
                    Else
                        newFile.WriteLine(c.number & ". " & c.title & " [" & c.duration.ToString & "]")
                    End If
                Next
                newFile.Close()
            End If
        Next
    End Sub

#End Region

#Region "Text field events"


    ''' <summary>
    ''' Besides saving the title, mirrors it into the sort name when forceTitleToSortTitle is set.
    ''' </summary>
    Private Sub tbTitle_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbTitle.TextChanged
        If decoding Then Exit Sub

        cbTitle.Checked = True
        SaveMpdFieldToTags(FieldNumber.Title, tbTitle.Text, True)
        If forceTitleToSortTitle Then
            SaveMpdFieldToTags(FieldNumber.SortName, tbTitle.Text, True)
        End If
    End Sub

    ''' <summary>
    ''' Enter is suppressed on key-down so it adds no newline or beep; the search itself runs on
    ''' key-up.
    ''' </summary>
    Private Sub tbMovieName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbMovieName.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub tbMovieName_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbMovieName.KeyUp
        If e.KeyCode = Keys.Enter Then
            ' When the search button does not show SearchButtonText, btnSearchGo_Click runs once
            ' in that other state before the call that starts the search.
            If btnSearchGo.Text <> SearchButtonText Then
                btnSearchGo_Click(Nothing, Nothing)
            End If
            btnSearchGo_Click(Nothing, Nothing)
        Else
            ' Ctrl+period fills the search box from the current tags. TV shows use the show name,
            ' or the search term when the name is empty. Otherwise the title is used, and failing
            ' that the box is cleared.
            If e.Control AndAlso e.KeyCode = Keys.OemPeriod Then
                Dim tags As MP4Data = GetMpdFromTags()
                If tags.Kind = "TV Show" AndAlso tags.TVShow <> "" Then
                    theForm.tbMovieName.Text = tags.TVShow
                ElseIf (tags.Kind = "TV Show" AndAlso tags.searchTerm <> "") Then
                    theForm.tbMovieName.Text = tags.searchTerm
                ElseIf tags.Title IsNot Nothing Then
                    theForm.tbMovieName.Text = tags.Title
                Else
                    theForm.tbMovieName.Text = ""
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Ctrl plus the keypad plus key reuses the AddPreset dialog to ask for one name. The name is
    ''' appended with ", " to the Actors of every selected item. The tbActors box itself is not
    ''' updated, and the dialog appears even when nothing is selected.
    ''' </summary>
    Private Sub tbActors_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbActors.KeyUp
        If e.Control AndAlso e.KeyCode = Keys.Add Then
            Dim tmd As MP4Data
            Dim addPresetForm As New AddPreset()

            addPresetForm.Text = "Add additional actor"

            If addPresetForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                If lvQueue.SelectedItems.Count <= 0 Then Exit Sub

                For i = 0 To lvQueue.SelectedItems.Count - 1
                    tmd = DirectCast(lvQueue.SelectedItems(i).Tag, MP4Data)

                    If tmd.Actors IsNot Nothing AndAlso tmd.Actors.Length > 0 Then
                        tmd.Actors &= ", " & addPresetForm.tbPresetName.Text
                    Else
                        tmd.Actors = addPresetForm.tbPresetName.Text
                    End If
                Next

            End If
        End If
    End Sub

    ''' <summary>
    ''' changingActors is raised first and lowered on every exit path. While it is set,
    ''' tbCast_TextChanged, fired by the tbCast assignment below, returns early for movies. Any new
    ''' early exit must also lower it.
    ''' </summary>
    Private Sub tbActors_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbActors.TextChanged
        changingActors = True

        Dim tags As MP4Data = GetMpdFromTags()
        If tags Is Nothing Then
            changingActors = False
            Exit Sub
        End If

        If decoding Then
            changingActors = False
            Exit Sub
        End If

        ' tbCast_TextChanged sets changingCast before writing tbActors, so this handler stops here
        ' instead of writing the cast back again.
        If changingCast Then
            changingActors = False
            Exit Sub
        End If

        cbActors.Checked = True
        SaveMpdFieldToTags(FieldNumber.Actors, tbActors.Text, True)

        If forceArtistsActors Then
            tbCast.Text = tbActors.Text
            SaveMpdFieldToTags(FieldNumber.Cast, tbActors.Text, True)
        End If

        ' The tag-artist box always follows the actors text, whether or not the actors were saved.
        tbTagArtist.Text = tbActors.Text

        changingActors = False
    End Sub


    Private Sub tbDate_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbDate.TextChanged
        If decoding Then Exit Sub

        cbDate.Checked = True
        SaveMpdFieldToTags(FieldNumber.MovieDate, tbDate.Text, True)
    End Sub

    ''' <summary>
    ''' An invalid non-empty date keeps the focus in the box until DecodeDate accepts it; an empty
    ''' box may be left.
    ''' </summary>
    Private Sub tbDate_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbDate.Leave
        Dim day As Integer, month As Integer, year As Integer

        If tbDate.Text <> "" AndAlso DecodeDate(tbDate.Text, year, month, day) = False Then
            MsgBox(My.Resources.LA_Strings.LA_String635)
            tbDate.Focus()
        End If
    End Sub


    ''' <summary>
    ''' The copy happens only on leaving the box, so typing does not bounce text between the two
    ''' description boxes. The assignment fires the long box's TextChanged, which saves it.
    ''' </summary>
    Private Sub tbShortDescription_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbShortDescription.Leave
        If linkShortToLong Then
            tbLongDescription.Text = tbShortDescription.Text
        End If
    End Sub

    Private Sub tbShortDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbShortDescription.TextChanged
        Dim tags As MP4Data = GetMpdFromTags()
        If tags Is Nothing Then Exit Sub

        If decoding Then Exit Sub

        cbShortDescription.Checked = True

        ' The label reads restoreText only while lShortDescription_Click swaps the text. In that
        ' state the save and the counter update are skipped.
        If lShortDescription.Text <> restoreText Then

            SaveMpdFieldToTags(FieldNumber.ShortDescription, tbShortDescription.Text, True)
            tags.ShortDescription = tbShortDescription.Text

            ' Over maxShortDescLength, the label shows the length and the limit, worded by the
            ' ellipsize setting, and the text turns blue. Otherwise the plain counter is shown in
            ' black.
            If tags.ShortDescription IsNot Nothing AndAlso tags.ShortDescription.Length > maxShortDescLength Then
                If ellipsize Then
                    lShortDescription.Text = My.Resources.LA_Strings.LA_String99 & (tbShortDescription.Text.Length) & My.Resources.LA_Strings.LA_String636 & maxShortDescLength & My.Resources.LA_Strings.LA_String637
                Else
                    lShortDescription.Text = My.Resources.LA_Strings.LA_String99 & (tbShortDescription.Text.Length) & My.Resources.LA_Strings.LA_String638 & maxShortDescLength
                End If
                tbShortDescription.ForeColor = Color.Blue
            Else
                lShortDescription.Text = My.Resources.LA_Strings.LA_String99 & (tbShortDescription.Text.Length) & My.Resources.LA_Strings.LA_String102
                tbShortDescription.ForeColor = Color.Green
                tbShortDescription.ForeColor = Color.Black
            End If
        End If

        ' These mirrors run even while the restore swap skips the save above.
        If forceShortToComment Then
            tbComment.Text = tbShortDescription.Text
        End If

        If forceShortToTVSeriesDesc Then
            tbSeriesDescription.Text = tbShortDescription.Text
        End If
    End Sub

    Private Sub tbLongDescription_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbLongDescription.Leave
        If linkShortToLong Then
            tbShortDescription.Text = tbLongDescription.Text
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the short description, checked against maxLongDescLength.
    ''' </summary>
    Private Sub tbLongDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbLongDescription.TextChanged
        Dim tags As MP4Data = GetMpdFromTags()
        If tags Is Nothing Then Exit Sub

        If decoding Then Exit Sub

        cbLongDescription.Checked = True

        If lLongDescription.Text <> restoreText Then
            SaveMpdFieldToTags(FieldNumber.LongDescription, tbLongDescription.Text, True)
            tags.LongDescription = tbLongDescription.Text

            If tags.LongDescription IsNot Nothing AndAlso tags.LongDescription.Length > maxLongDescLength Then
                If ellipsize Then
                    lLongDescription.Text = My.Resources.LA_Strings.LA_String103 & (tbLongDescription.Text.Length) & My.Resources.LA_Strings.LA_String636 & maxLongDescLength & My.Resources.LA_Strings.LA_String637
                Else
                    lLongDescription.Text = My.Resources.LA_Strings.LA_String103 & (tbLongDescription.Text.Length) & My.Resources.LA_Strings.LA_String638 & maxLongDescLength
                End If
                tbLongDescription.ForeColor = Color.Blue
            Else
                lLongDescription.Text = My.Resources.LA_Strings.LA_String103 & (tbLongDescription.Text.Length) & My.Resources.LA_Strings.LA_String102
                tbLongDescription.ForeColor = Color.Black
            End If
        End If

        If forceLongToComment Then
            tbComment.Text = tbLongDescription.Text
        End If

        If forceLongToShort Then
            tbShortDescription.Text = tbLongDescription.Text
        End If
    End Sub

    ''' <summary>
    ''' A label holding the LA_String494 marker trims the text to its first 251 characters plus "
    ''' ..." (255 in total); the text must have at least 251 characters. A label reading restoreText
    ''' puts back the full ShortDescription held by the first selected item.
    ''' </summary>
    Private Sub lShortDescription_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lShortDescription.Click
        If lShortDescription.Text.Contains(My.Resources.LA_Strings.LA_String494) Then
            ' restoreText is set before the text changes, so tbShortDescription_TextChanged skips
            ' its save and label update for the trimmed text.
            lShortDescription.Text = restoreText
            tbShortDescription.Text = tbShortDescription.Text.Substring(0, 251) & " ..."
            lShortDescription.Text = restoreText
        ElseIf lShortDescription.Text = restoreText Then
            Dim orig As String = DirectCast(lvQueue.SelectedItems(0).Tag, MP4Data).ShortDescription
            lShortDescription.Text = My.Resources.LA_Strings.LA_String99 & (orig.Length) & My.Resources.LA_Strings.LA_String100 & maxShortDescLength & My.Resources.LA_Strings.LA_String495
            tbShortDescription.Text = orig
            tbShortDescription.ForeColor = Color.Blue
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the short-description toggle. Trimming keeps 618 characters plus " ..." (622 in
    ''' total), and restoring reads the item's LongDescription.
    ''' </summary>
    Private Sub lLongDescription_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lLongDescription.Click
        If lLongDescription.Text.Contains(My.Resources.LA_Strings.LA_String494) Then
            lLongDescription.Text = restoreText
            tbLongDescription.Text = tbLongDescription.Text.Substring(0, 618) & " ..."
            lLongDescription.Text = restoreText
        ElseIf lLongDescription.Text = restoreText Then
            Dim orig As String
            orig = DirectCast(lvQueue.SelectedItems(0).Tag, MP4Data).LongDescription
            lLongDescription.Text = My.Resources.LA_Strings.LA_String103 & (orig.Length) & My.Resources.LA_Strings.LA_String100 & maxLongDescLength & My.Resources.LA_Strings.LA_String495
            tbLongDescription.Text = orig
            tbLongDescription.ForeColor = Color.Blue
        End If
    End Sub

    ''' <summary>
    ''' Shared by both description boxes. For a text drop, the box's whole current content is
    ''' selected.
    ''' </summary>
    Private Sub tbDescriptions_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tbLongDescription.DragDrop, tbShortDescription.DragDrop
        Dim thebox As RichTextBox

        thebox = DirectCast(sender, RichTextBox)

        If (e.Data.GetDataPresent(DataFormats.Text)) Then
            thebox.SelectionStart = 0
            thebox.SelectionLength = thebox.TextLength
        End If
    End Sub


    ''' <summary>
    ''' Only text drags are accepted, as a copy. Anything else is logged and refused.
    ''' </summary>
    Private Sub tbDescriptions_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tbLongDescription.DragEnter, tbShortDescription.DragEnter
        If (e.Data.GetDataPresent(DataFormats.Text)) Then
            e.Effect = DragDropEffects.Copy
        Else
            LogStatus("The data in the clipboard is not text, it is " & e.Data.ToString)
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub tbDirector_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbDirector.TextChanged
        If decoding Then Exit Sub

        cbDirector.Checked = True
        SaveMpdFieldToTags(FieldNumber.Director, tbDirector.Text, True)
    End Sub


    Private Sub tbProducer_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbProducer.TextChanged
        If decoding Then Exit Sub

        cbProducer.Checked = True
        SaveMpdFieldToTags(FieldNumber.Producer, tbProducer.Text, True)
    End Sub

    ''' <summary>
    ''' Returns when Kind is unset. For movies it also returns while tbActors_TextChanged is writing
    ''' the cast, which ends the actors/cast loop.
    ''' </summary>
    Private Sub tbCast_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbCast.TextChanged
        Dim tags As MP4Data = GetMpdFromTags()
        If tags Is Nothing OrElse decoding Then Exit Sub
        If tags.Kind Is Nothing Then Exit Sub

        If tags.Kind = "Movie" AndAlso changingActors Then
            Exit Sub
        End If

        ' changingCast makes tbActors_TextChanged return when tbActors is set below.
        changingCast = True
        cbCast.Checked = True

        tbTagArtist.Text = tbActors.Text
        SaveMpdFieldToTags(FieldNumber.Cast, tbCast.Text, True)

        ' TV shows keep cast and actors separate even when forceArtistsActors is set.
        If forceArtistsActors AndAlso tags.Kind <> "TV Show" Then
            SaveMpdFieldToTags(FieldNumber.Actors, tbCast.Text, True)
            tbActors.Text = tbCast.Text
        End If

        changingCast = False
    End Sub

    Private Sub tbScreenWriter_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbScreenWriter.TextChanged
        If decoding Then Exit Sub

        cbScreenWriter.Checked = True
        SaveMpdFieldToTags(FieldNumber.Screenwriter, tbScreenWriter.Text, True)
    End Sub

    ''' <summary>
    ''' Editing the show name also forces Kind to "TV Show" in the combo, the checkbox and the tags.
    ''' For TV shows it returns while changingActors is set.
    ''' </summary>
    Private Sub tbShow_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbShow.TextChanged
        Dim tags As MP4Data = GetMpdFromTags()
        If tags Is Nothing OrElse decoding Then Exit Sub
        If tags.Kind = "TV Show" AndAlso changingActors Then Exit Sub

        cbShow.Checked = True

        tbTagShow.Text = tbShow.Text
        SaveMpdFieldToTags(FieldNumber.TVShow, tbShow.Text, True)

        If forceShownameToArtist Then
            tbActors.Text = tbShow.Text
        End If

        cbKind.Checked = True
        cmbKind.SelectedItem = "TV Show"
        SaveMpdFieldToTags(FieldNumber.Kind, "TV Show", True)
    End Sub

    Private Sub tbSeriesDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbSeriesDescription.TextChanged
        If decoding Then Exit Sub

        cbSeriesDescription.Checked = True
        SaveMpdFieldToTags(FieldNumber.TVSeriesDescription, tbSeriesDescription.Text, True)
    End Sub

    ''' <summary>
    ''' Numbers are saved, and an empty box saves "-1". IsNumeric also accepts forms such as "1.5".
    ''' Bad input has its last character dropped; that assignment fires this handler again, so "3a"
    ''' becomes "3" and is saved. A single bad character is cleared under decoding, so nothing is
    ''' saved and the previous season stays in the tags.
    ''' </summary>
    Private Sub tbSeason_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbSeason.TextChanged
        If decoding Then Exit Sub

        If IsNumeric(tbSeason.Text) Then
            cbSeason.Checked = True
            SaveMpdFieldToTags(FieldNumber.TVSeason, tbSeason.Text, True)
        ElseIf tbSeason.Text <> "" Then
            LogError(My.Resources.LA_Strings.LA_String639)
            If tbSeason.Text.Length > 1 Then
                tbSeason.Text = tbSeason.Text.Substring(0, tbSeason.Text.Length - 1)
                tbSeason.SelectionStart = tbSeason.Text.Length
            Else
                decoding = True
                tbSeason.Text = ""
                decoding = False
            End If
        Else
            cbSeason.Checked = True
            SaveMpdFieldToTags(FieldNumber.TVSeason, "-1", True)
        End If
        ' Runs after whichever branch, copying the box text as it stands then into the disc start.
        If forceSeasonToDisc Then
            SaveMpdFieldToTags(FieldNumber.DiskStart, tbSeason.Text, True)
        End If
    End Sub

    ''' <summary>
    ''' Unlike season, any non-numeric CNID clears the whole box under decoding, leaving the stored
    ''' value unchanged; an empty box saves "-1".
    ''' </summary>
    Private Sub tbCNID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbCNID.TextChanged
        If decoding Then Exit Sub

        If IsNumeric(tbCNID.Text) Then
            cbCNID.Checked = True
            SaveMpdFieldToTags(FieldNumber.CNID, tbCNID.Text, True)
        ElseIf tbCNID.Text <> "" Then
            LogStatus(My.Resources.LA_Strings.LA_String640)
            decoding = True
            tbCNID.Text = ""
            decoding = False
        Else
            cbCNID.Checked = True
            SaveMpdFieldToTags(FieldNumber.CNID, "-1", True)
        End If
    End Sub

    ''' <summary>
    ''' Clearing a value not starting with "tt" fires TextChanged, which saves the empty ID.
    ''' </summary>
    Private Sub tbIMDBID_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbIMDBID.Leave
        If tbIMDBID.Text <> "" AndAlso tbIMDBID.Text.StartsWith("tt") = False Then
            LogError("IMDB ID must start with tt")
            tbIMDBID.Text = ""
        End If
    End Sub

    Private Sub tbIMDBID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbIMDBID.TextChanged
        If decoding Then Exit Sub

        cbIMDBID.Checked = True
        SaveMpdFieldToTags(FieldNumber.IMDB, tbIMDBID.Text, True)
    End Sub

    ''' <summary>
    ''' Each click flips the label between its two captions.
    ''' </summary>
    Private Sub lblCategory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblCategory.Click
        If lblCategory.Text = My.Resources.LA_Strings.LA_String641 Then
            lblCategory.Text = My.Resources.LA_Strings.LA_String642
        Else
            lblCategory.Text = My.Resources.LA_Strings.LA_String641
        End If
    End Sub

    Private Sub tbEpisodeID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbEpisodeID.TextChanged
        If decoding Then Exit Sub

        cbEpisodeID.Checked = True
        SaveMpdFieldToTags(FieldNumber.TVEpisodeID, tbEpisodeID.Text, True)
    End Sub

    ''' <summary>
    ''' Same validation as season. A valid episode number can also be copied to the track start;
    ''' setting tbTrackStart fires its own handler, which saves the track start too.
    ''' </summary>
    Private Sub tbEpisode_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbEpisode.TextChanged
        If decoding Then Exit Sub

        If IsNumeric(tbEpisode.Text) Then
            cbEpisode.Checked = True
            SaveMpdFieldToTags(FieldNumber.TVEpisode, tbEpisode.Text, True)

            If forceEpisodeTrack Then
                tbTrackStart.Text = tbEpisode.Text
                SaveMpdFieldToTags(FieldNumber.TrackStart, tbTrackStart.Text, True)
                cbTrack.Checked = True
            End If

        ElseIf tbEpisode.Text <> "" Then
            LogError(My.Resources.LA_Strings.LA_String643)
            If tbEpisode.Text.Length > 1 Then
                tbEpisode.Text = tbEpisode.Text.Substring(0, tbEpisode.Text.Length - 1)
                tbEpisode.SelectionStart = tbEpisode.Text.Length
            Else
                decoding = True
                tbEpisode.Text = ""
                decoding = False
            End If
        Else
            cbEpisode.Checked = True
            SaveMpdFieldToTags(FieldNumber.TVEpisode, "-1", True)
        End If

    End Sub


    Private Sub tbTVNetwork_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbTVNetwork.TextChanged
        If decoding Then Exit Sub

        cbTVNetwork.Checked = True
        SaveMpdFieldToTags(FieldNumber.TVNetwork, tbTVNetwork.Text, True)
    End Sub

    Private Sub tbCategory_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbCategory.TextChanged
        If decoding Then Exit Sub

        cbCategory.Checked = True
        SaveMpdFieldToTags(FieldNumber.Category, tbCategory.Text, True)
    End Sub

    Private Sub tbKeyword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbKeyword.TextChanged
        If decoding Then Exit Sub

        cbKeyword.Checked = True
        SaveMpdFieldToTags(FieldNumber.Keyword, tbKeyword.Text, True)
    End Sub

    Private Sub tbCopyright_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If decoding Then Exit Sub

        cbCopyright.Checked = True
        SaveMpdFieldToTags(FieldNumber.Copyright, tbCopyright.Text, True)
    End Sub

    ''' <summary>
    ''' SafeStringToShort turns the text into a number before saving, and an empty box saves -1.
    ''' Track start and track end share the single cbTrack checkbox.
    ''' </summary>
    Private Sub tbTrackStart_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbTrackStart.TextChanged
        Dim newTrackStart As Integer

        If decoding Then Exit Sub

        If IsNumeric(tbTrackStart.Text) Then
            newTrackStart = SafeStringToShort(tbTrackStart.Text)
            SaveMpdFieldToTags(FieldNumber.TrackStart, newTrackStart, True)
            cbTrack.Checked = True
        ElseIf tbTrackStart.Text <> "" Then
            LogStatus(My.Resources.LA_Strings.LA_String644)
            decoding = True
            tbTrackStart.Text = ""
            decoding = False
        Else
            cbTrack.Checked = True
            newTrackStart = -1
            SaveMpdFieldToTags(FieldNumber.TrackStart, newTrackStart, True)
        End If
    End Sub

    ''' <summary>
    ''' Same rules as track start, writing the TrackEnd field.
    ''' </summary>
    Private Sub tbTrackEnd_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbTrackEnd.TextChanged
        Dim newTrackEnd As Integer
        If decoding Then Exit Sub

        If IsNumeric(tbTrackEnd.Text) Then
            cbTrack.Checked = True
            newTrackEnd = SafeStringToShort(tbTrackEnd.Text)
            SaveMpdFieldToTags(FieldNumber.TrackEnd, newTrackEnd, True)
        ElseIf tbTrackEnd.Text <> "" Then
            LogStatus(My.Resources.LA_Strings.LA_String644)
            decoding = True
            tbTrackEnd.Text = ""
            decoding = False
        Else
            cbTrack.Checked = True
            newTrackEnd = -1
            SaveMpdFieldToTags(FieldNumber.TrackEnd, newTrackEnd, True)
        End If
    End Sub

#End Region

End Class
