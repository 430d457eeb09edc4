' Edits the chapter list of the MP4 items selected in lvQueue, from grid edits, dropped or
' imported chapter text, and split, merge, delete and reset buttons. The grid dgvChapters mirrors
' the item's MP4Data.Chapters array row for row: column 0 holds the number, 1 the title, 2 the
' duration and 3 the start time, and most handlers update both in step. The shared flag
' chapDecoding is set while handlers write to the grid, so that dgvChapters_CellValueChanged
' ignores those writes; each handler clears it again when done. Imported chapters go through
' DecodeChapterText or a Get* reader, then MergeChapters, then DecodeMPD to redraw the grid, and
' every change ends with ChaptersToggle and cbChapters set. Option Compare Text makes the = and <>
' string tests here, such as the type-name checks, case-insensitive.
Option Compare Text

Imports System.Text.RegularExpressions
Imports System.Environment
Imports System.Web.HttpUtility
Imports System.IO
Imports Newtonsoft.Json
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Management

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Edit chapters"

    ''' <summary>
    ''' Applies one user edit in the grid to the matching chapter and saves the data back through
    ''' SaveMpdToTags. A title edit is copied as is. A duration edit is parsed by ToDuration, and a
    ''' negative result counts as invalid. A start-time edit changes the previous chapter's duration
    ''' to fill the gap.
    ''' </summary>
    Private Sub dgvChapters_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvChapters.CellValueChanged

        ' Set while code fills or rewrites the grid, so those programmatic changes are not treated
        ' as user edits.
        If chapDecoding Then Exit Sub

        Dim prevDur As TimeSpan
        Dim myDur As TimeSpan
        Dim m As TimeSpan
        Dim mpd As MP4Data = GetMpdFromTags()

        ' The edited row is taken from the single selected row, not from e.RowIndex, so edits made
        ' with zero or several rows selected are ignored.
        If dgvChapters.SelectedRows.Count <> 1 Then Exit Sub
        If mpd Is Nothing OrElse mpd.Chapters Is Nothing Then Exit Sub

        Dim row As Integer = dgvChapters.SelectedRows.Item(0).Cells.Item(0).RowIndex

        ' A grid row with no matching array entry cannot be stored, so the edit is dropped.
        If row >= mpd.Chapters.Length Then Exit Sub
        ' The handler's own writes to the grid must not raise it again.
        chapDecoding = True

        If e.ColumnIndex = 1 Then

            mpd.Chapters(row).title = CType(dgvChapters.Rows.Item(row).Cells(1).Value, String)
            cbChapters.Checked = True
            mpd.ChaptersToggle = True
            SaveMpdToTags(mpd)

        ElseIf e.ColumnIndex = 2 Then

            ' A negative TimeSpan from ToDuration is treated as a parse failure here and in the
            ' start-time branch below.
            prevDur = ToDuration(dgvChapters.Rows.Item(row).Cells(2).Value.ToString())

            If prevDur.TotalSeconds >= 0 Then
                mpd.Chapters(row).duration = prevDur
                cbChapters.Checked = True
                mpd.ChaptersToggle = True
                SaveMpdToTags(mpd)
            Else
                LogError(My.Resources.LA_Strings.LA_String612 & """" & dgvChapters.Rows.Item(row).Cells(2).Value.ToString() & """" & My.Resources.LA_Strings.LA_String613)
                ' Puts the stored duration back into the cell; chapDecoding is still set, so this
                ' write does not re-enter the handler.
                dgvChapters.Rows.Item(row).Cells(2).Value = mpd.Chapters(row).duration.ToString()
            End If

        ElseIf e.ColumnIndex = 3 Then

            ' The first chapter must start at zero. Any other value is reset; zero needs nothing more.
            If row = 0 AndAlso ToDuration(dgvChapters.Rows.Item(row).Cells(3).Value.ToString()) <> New TimeSpan(0) Then
                LogError(My.Resources.LA_Strings.LA_String614)
                dgvChapters.Rows.Item(row).Cells(3).Value = (New TimeSpan(0)).ToString()
            ElseIf row > 0 Then
                myDur = ToDuration(dgvChapters.Rows.Item(row).Cells(3).Value.ToString())

                If myDur.TotalSeconds >= 0 Then

                    ' The previous row's start cell is cast straight to TimeSpan, so that cell
                    ' must hold a TimeSpan value and not text.
                    If myDur < CType(dgvChapters.Rows.Item(row - 1).Cells(3).Value, TimeSpan) Then
                        LogError(My.Resources.LA_Strings.LA_String615)
                        ' A start earlier than the previous chapter's start is replaced by the
                        ' previous start plus its duration. Example: previous start 00:10:00 with
                        ' duration 00:04:00 and a typed value of 00:08:00 gives 00:14:00.
                        myDur = CType(dgvChapters.Rows.Item(row - 1).Cells(3).Value, TimeSpan) + mpd.Chapters(row - 1).duration
                        dgvChapters.Rows.Item(row).Cells(3).Value = myDur
                    Else
                        ' The previous chapter now runs up to the new start. Example: previous
                        ' start 00:05:00 and new start 00:07:30 give it a duration of 00:02:30.
                        ' This row's own duration is left as it was.
                        prevDur = myDur.Subtract(CType(dgvChapters.Rows.Item(row - 1).Cells(3).Value, TimeSpan))
                        dgvChapters.Rows.Item(row - 1).Cells(2).Value = prevDur
                        mpd.Chapters(row - 1).duration = prevDur
                        dgvChapters.Rows.Item(row).Cells(3).Value = myDur
                        cbChapters.Checked = True
                        mpd.ChaptersToggle = True
                        SaveMpdToTags(mpd)
                    End If
                Else
                    LogError(My.Resources.LA_Strings.LA_String612 & """" & dgvChapters.Rows.Item(row).Cells(3).Value.ToString() & """" & My.Resources.LA_Strings.LA_String616)

                    If row = 0 Then
                        dgvChapters.Rows.Item(row).Cells(3).Value = (New TimeSpan(0)).ToString()
                    Else
                        myDur = CType(dgvChapters.Rows.Item(row - 1).Cells(3).Value, TimeSpan) + mpd.Chapters(row - 1).duration
                        dgvChapters.Rows.Item(row).Cells(3).Value = myDur
                    End If
                End If
            End If
        End If
        ' The early exits above all happen before the flag is set, so only this path has to clear
        ' it.
        chapDecoding = False
    End Sub

#Region "Drag/drop"

    ''' <summary>
    ''' Accepts dropped text as a copy only while cbChapters is not in the Checked state; anything
    ''' else is refused.
    ''' </summary>
    Private Sub dgvChapters_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dgvChapters.DragEnter
        If cbChapters.CheckState <> CheckState.Checked AndAlso e.Data.GetDataPresent(DataFormats.Text) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub dgvChapters_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dgvChapters.DragDrop
        If e.Data.GetDataPresent(DataFormats.Text) Then

            Dim forceDuration As Boolean

            ' Bit 4 of KeyState is the Shift key, so holding Shift while dropping makes the
            ' dropped durations replace the existing ones.
            If e.KeyState And 4 Then forceDuration = True

            For Each q As ListViewItem In lvQueue.SelectedItems

                Dim mpd As MP4Data = CType(q.Tag, MP4Data)
                ' The text is decoded again for each item, so each item gets its own array;
                ' MergeChapters may adopt the passed array as the item's Chapters.
                Dim newch() As chapterData = DecodeChapterText(CType(e.Data.GetData(DataFormats.Text), String))

                If newch IsNot Nothing Then
                    MergeChapters(mpd.Chapters, newch, forceDuration)
                    mpd.ChaptersToggle = True
                End If
            Next

            ' The grid shows only one item, so it is redrawn only when exactly one item is
            ' selected.
            If lvQueue.SelectedItems.Count = 1 Then DecodeMPD(CType(lvQueue.SelectedItems.Item(0).Tag, MP4Data), False)

            cbChapters.Checked = True

        Else
            LogStatus(My.Resources.LA_Strings.LA_String617)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Parses lines such as "3. Intro [00:01:30]" into chapterData entries, starting at the first
    ''' "1. " in the text. A line needs a numeric part before its first '.' to count as a chapter.
    ''' Returns Nothing for null text, for text with no "1. ", for any non-blank line with no '.' at
    ''' all, and when no chapters are found.
    ''' </summary>
    Friend Function DecodeChapterText(ByVal s As String) As chapterData()

        Dim newch() As chapterData = Nothing
        Dim chapnum As Integer
        Dim strnum As String
        Dim intnum As Integer
        Dim startIdx As Integer
        Dim hhmmss As TimeSpan
        Dim endIdx As Integer
        Dim line As String

        If s Is Nothing Then Return Nothing

        ' Change string into chapterData object

        startIdx = s.IndexOf("1. ")

        If startIdx <> -1 Then
            s = s.Substring(startIdx)
        Else
            LogError(My.Resources.LA_Strings.LA_String618)
            Return Nothing
        End If

        ' Lines are split on Environment.NewLine. A stray LF left at a line's start is trimmed
        ' below.
        Dim sArr() As String = Regex.Split(s, Environment.NewLine)

        ' Drops a last line of fewer than two non-blank characters, such as the empty piece after
        ' a final newline. The first piece starts with "1. ", so it is never dropped this way.
        If sArr(sArr.Length - 1).Trim.Length < 2 Then ReDim Preserve sArr(sArr.Length - 2)
        ' Sized for one chapter per line at most, then cut down to the count found after the loop.
        ReDim Preserve newch(sArr.Length - 1)

        For Each chapter As String In sArr

            line = chapter

            If line <> vbLf AndAlso line <> "" Then

                ' Skip a potential newline at the start of text
                line = line.TrimStart(vbLf)

                ' Skip a potential comment symbol at the start of text
                line = line.TrimStart("#"c)

                ' Chapter number:
                intnum = line.IndexOf(".")
                If intnum <> -1 Then
                    strnum = line.Substring(0, intnum)
                    ' A line whose part before the '.' is not numeric is skipped and does not use
                    ' a slot.
                    If IsNumeric(strnum) Then
                        line = line.Substring(intnum + 1)
                        newch(chapnum).number = strnum

                        ' Chapter title:
                        intnum = line.IndexOf("[") + 1
                        If intnum = 0 Then
                            newch(chapnum).title = NormalizeString(line, False)
                        Else

                            endIdx = line.IndexOf("]")

                            ' With no ']', or with two or fewer characters between the brackets,
                            ' the whole rest of the line becomes the title and no duration is set.
                            If endIdx = -1 OrElse endIdx <= intnum + 2 Then
                                LogStatus(My.Resources.LA_Strings.LA_String619)
                                newch(chapnum).title = NormalizeString(line, False)
                            Else
                                ' Example: for " Intro [00:01:30]" the '[' is at index 7, so
                                ' intnum is 8 and ']' is at 16. That gives "00:01:30" as the
                                ' duration, and the title is the trimmed text before the bracket,
                                ' "Intro".
                                strnum = line.Substring(intnum, endIdx - intnum)
                                hhmmss = ToDuration(strnum)

                                If hhmmss.TotalSeconds >= 0 Then
                                    newch(chapnum).title = NormalizeString(line.Substring(0, intnum - 1).Trim(), False)
                                    newch(chapnum).duration = hhmmss
                                Else
                                    LogStatus(My.Resources.LA_Strings.LA_String620 & strnum & ".")
                                End If
                            End If
                        End If
                        ' The chapter is counted even when its bracketed duration failed to parse.
                        ' In that case it keeps its number but gets no title or duration.
                        chapnum += 1

                    End If
                Else
                    MsgBox(My.Resources.LA_Strings.LA_String621 & My.Resources.LA_Strings.LA_String622, MsgBoxStyle.OkOnly)
                    Return Nothing
                End If
            End If
        Next

        ' With no chapters found this leaves a zero-length array, and the check below returns
        ' Nothing.
        If chapnum <> newch.Length Then ReDim Preserve newch(chapnum - 1)

        If chapnum = 0 Then
            LogStatus(My.Resources.LA_Strings.LA_String623)
            Return Nothing
        End If

        Return newch
    End Function

    ' Merge new chapters into old chapters, updating or replacing as necessary
    Private Sub MergeChapters(ByRef mpdChap() As chapterData, ByVal newChap() As chapterData, ByVal forceDuration As Boolean)

        Dim mpdDur As Boolean
        Dim newDur As Boolean
        Dim i As Integer

        ' With no existing chapters, the new array itself becomes the item's chapter list.
        If mpdChap Is Nothing Then
            mpdChap = newChap
            Exit Sub
        End If

        If newChap Is Nothing Then Exit Sub

        If forceDuration = False Then

            For i = 0 To newChap.Length - 1
                ' TotalSeconds compared with Nothing means compared with 0, so the loop stops at
                ' the first chapter with a nonzero duration. newDur ends True only if such a
                ' chapter exists.
                If newChap(i).duration.TotalSeconds <> Nothing Then Exit For
            Next
            If i <> newChap.Length Then newDur = True

            For i = 0 To mpdChap.Length - 1
                If mpdChap(i).duration.TotalSeconds <> Nothing Then Exit For
            Next
            If i <> mpdChap.Length Then mpdDur = True

        Else
            ' Forcing skips both scans, so new durations always overwrite the old ones.
            mpdDur = False
            newDur = True
        End If


        Array.Sort(mpdChap)
        Array.Sort(newChap)

        If mpdChap.Length <> newChap.Length Then

            ' During automatic tagging, a count mismatch leaves the existing chapters untouched
            ' and asks nothing.
            If inAutoTag Then Exit Sub

            ' The confirmation is asked only when at most one queue item is selected. With several
            ' items selected, mismatched lists are replaced without asking.
            If lvQueue.SelectedItems.Count <= 1 Then

                If MyMsgBox( _
                    My.Resources.LA_Strings.LA_String624 & CStr(mpdChap.Length) & My.Resources.LA_Strings.LA_String625 & _
                    CStr(newChap.Length) & My.Resources.LA_Strings.LA_String626, _
                    MsgBoxStyle.YesNo, "") <> Windows.Forms.DialogResult.Yes Then

                    Exit Sub
                End If
            End If

            ' Once the counts differ, existing durations no longer line up, so new durations are
            ' taken whenever the new list has any.
            mpdDur = False

            If newChap.Length > mpdChap.Length Then

                ' The grown slots start empty and are filled by the loop. If the new list has no
                ' durations, they keep a zero duration.
                ReDim Preserve mpdChap(newChap.Length - 1)

                For i = 0 To mpdChap.Length - 1
                    mpdChap(i).number = newChap(i).number
                    mpdChap(i).title = newChap(i).title
                    If newDur AndAlso mpdDur = False Then mpdChap(i).duration = newChap(i).duration
                Next
            Else

                For i = 0 To newChap.Length - 1
                    mpdChap(i).number = newChap(i).number
                    mpdChap(i).title = newChap(i).title
                    If newDur AndAlso mpdDur = False Then mpdChap(i).duration = newChap(i).duration
                Next

                ReDim Preserve mpdChap(newChap.Length - 1)
            End If
        Else
            ' With equal counts, numbers are kept and only titles, plus durations when allowed,
            ' are taken from the new list.
            For i = 0 To mpdChap.Length - 1
                mpdChap(i).title = newChap(i).title
                If newDur AndAlso mpdDur = False Then mpdChap(i).duration = newChap(i).duration
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads each grid row's title cell as a start time. It builds chapters whose titles are those
    ''' times and whose durations are the gaps between them, then merges them with forced durations.
    ''' Example: "00:00:00", "00:05:00", "00:12:00" in a 00:20:00 file give durations of 5, 7 and 8
    ''' minutes.
    ''' </summary>
    Private Sub btnChapTitles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChapTitles.Click
        Dim newch() As chapterData = Nothing
        Dim i As Integer
        Dim prevDur As New TimeSpan
        Dim myDur As TimeSpan

        If dgvChapters.Rows.Count = 0 Then Exit Sub

        ReDim Preserve newch(dgvChapters.Rows.Count - 1)

        Dim mpd As MP4Data = CType(lvQueue.SelectedItems.Item(0).Tag, MP4Data)

        For i = 0 To dgvChapters.Rows.Count - 1
            ' A single title that is not a time aborts the whole conversion before anything is
            ' merged.
            If TimeSpan.TryParse(CType(dgvChapters.Rows.Item(i).Cells(1).Value, String), myDur) Then

                newch(i).title = CType(dgvChapters.Rows.Item(i).Cells(1).Value, String)
                newch(i).number = i + 1

                If i > 0 Then
                    ' prevDur starts at zero and is not updated for the first row, so the first
                    ' chapter's duration is measured from zero.
                    newch(i - 1).duration = myDur.Subtract(prevDur)
                    prevDur = myDur
                End If
            Else
                LogError(My.Resources.LA_Strings.LA_String627 & dgvChapters.Rows.Item(i).Cells(1).Value)
                Exit Sub
            End If
        Next

        ' After the loop i equals the row count, so this is the last chapter. It runs to the end
        ' of the file.
        newch(i - 1).duration = mpd.duration.Subtract(prevDur)

        If newch IsNot Nothing Then
            MergeChapters(mpd.Chapters, newch, True)
            mpd.ChaptersToggle = True
            DecodeMPD(mpd, False)
            cbChapters.Checked = True
            ' Set again after DecodeMPD and the checkbox change, so it ends True whatever those
            ' calls do with it.
            mpd.ChaptersToggle = True
        Else
            LogStatus(My.Resources.LA_Strings.LA_String628)
        End If

    End Sub

    ''' <summary>
    ''' Splits the selected chapter in two. The Splitter dialog receives the chapter's start and
    ''' duration and returns origdur, the length kept by the original, and newdur, the length of the
    ''' added chapter. The added chapter is inserted into both the array and the grid right after
    ''' it, and every later chapter's number goes up by one.
    ''' </summary>
    Private Sub btnChapSplit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChapSplit.Click

        Dim prevDur As TimeSpan
        Dim myDur As TimeSpan
        Dim frmSplitter As Splitter
        Dim chapnum As Integer
        Dim row As DataGridViewRow
        Dim chapterNumber As Integer
        Dim i As Integer

        If lvQueue.SelectedItems.Count <> 1 Then Exit Sub

        Dim mpd As MP4Data = CType(lvQueue.SelectedItems.Item(0).Tag, MP4Data)

        If dgvChapters.SelectedRows.Count = 0 Then Exit Sub
        chapDecoding = True

        row = dgvChapters.SelectedRows.Item(0)

        ' Cells may hold either a TimeSpan or its text, depending on how the row was filled, so
        ' both forms are accepted.
        If row.Cells(2).Value.GetType().Name = "TimeSpan" Then
            prevDur = CType(row.Cells(2).Value, TimeSpan)
        ElseIf row.Cells(2).Value.GetType().Name = "String" Then
            prevDur = TimeSpan.Parse(CType(row.Cells(2).Value, String))
        Else
            prevDur = TimeSpan.Zero
        End If

        If row.Cells(3).Value.GetType().Name = "TimeSpan" Then
            myDur = CType(row.Cells(3).Value, TimeSpan)
        ElseIf row.Cells(3).Value.GetType().Name = "String" Then
            myDur = TimeSpan.Parse(CType(row.Cells(3).Value, String))
        Else
            myDur = TimeSpan.Zero
        End If

        frmSplitter = New Splitter(myDur, prevDur)

        ' Cancelling must clear chapDecoding here, because the flag was set before the dialog
        ' opened.
        If frmSplitter.ShowDialog = Windows.Forms.DialogResult.Cancel Then
            chapDecoding = False
            Exit Sub
        End If

        chapnum = row.Cells(0).RowIndex

        ' Grows the array by one slot. The loop then shifts entries from the selected one onward
        ' down by one, leaving a copy of the selected chapter at chapnum + 1 to be overwritten.
        ReDim Preserve mpd.Chapters(mpd.Chapters.Length)

        For i = mpd.Chapters.Length - 2 To chapnum Step -1
            mpd.Chapters(i + 1) = mpd.Chapters(i)
        Next

        ' The UID is cleared on the shortened original. The inserted copy keeps the UID it was
        ' copied with.
        mpd.Chapters(chapnum).UID = Nothing
        mpd.Chapters(chapnum).duration = frmSplitter.origdur
        row.Cells(2).Value = frmSplitter.origdur

        If row.Cells(3).Value.GetType().Name = "TimeSpan" Then
            prevDur = CType(row.Cells(3).Value, TimeSpan)
        ElseIf row.Cells(3).Value.GetType().Name = "String" Then
            prevDur = TimeSpan.Parse(CType(row.Cells(3).Value, String))
        Else
            prevDur = TimeSpan.Zero
        End If

        chapterNumber = CType(row.Cells(0).Value, Integer)

        ' The new row starts where the shortened chapter ends. Example: start 00:10:00 with
        ' origdur 00:02:00 puts the new chapter at 00:12:00 with length newdur.
        dgvChapters.Rows.Insert(chapnum + 1, chapterNumber + 1, My.Resources.LA_Strings.LA_String629, frmSplitter.newdur, prevDur.Add(frmSplitter.origdur))

        mpd.Chapters(chapnum + 1).number = chapterNumber + 1
        mpd.Chapters(chapnum + 1).title = My.Resources.LA_Strings.LA_String629
        mpd.Chapters(chapnum + 1).duration = frmSplitter.newdur

        chapnum += 2

        ' Grid rows and array entries share indexes here, so each later chapter is renumbered in
        ' the grid and copied into the array in one pass.
        While chapnum < dgvChapters.Rows.Count
            i = CType(dgvChapters.Rows.Item(chapnum).Cells(0).Value, Integer)
            i += 1
            dgvChapters.Rows.Item(chapnum).Cells(0).Value = i
            mpd.Chapters(chapnum).number = CType(dgvChapters.Rows.Item(chapnum).Cells(0).Value, Integer)
            chapnum += 1
        End While

        chapDecoding = False
        mpd.ChaptersToggle = True
        cbChapters.Checked = True

        ' The title column is 196 wide below MinRowsForSB (21) chapters and 180 otherwise. Merge,
        ' reset and delete use the same rule.
        If mpd.Chapters.Length < MinRowsForSB Then
            theForm.dgvChapters.Columns(1).Width = 196
        Else
            theForm.dgvChapters.Columns(1).Width = 180
        End If

        dgvChapters_RowEnter(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Joins the selected chapter with the one after it. The durations are added, the next row is
    ''' removed, later entries move up one slot and are renumbered down by one, and the array
    ''' shrinks by one. The selected chapter's title and number are kept.
    ''' </summary>
    Private Sub btnChapMerge_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChapMerge.Click

        Dim prevDur As TimeSpan
        Dim myDur As TimeSpan
        Dim row As DataGridViewRow
        Dim chapterNumber As Integer

        If dgvChapters.SelectedRows.Count = 0 Then Exit Sub

        If dgvChapters.Rows.Count < 2 Then Exit Sub

        ' The last row has no following chapter to merge with.
        If dgvChapters.SelectedCells.Item(0).RowIndex = dgvChapters.Rows.Count - 1 Then Exit Sub

        If lvQueue.SelectedItems.Count <> 1 Then Exit Sub

        Dim mpd As MP4Data = CType(lvQueue.SelectedItems.Item(0).Tag, MP4Data)

        chapDecoding = True

        row = dgvChapters.SelectedRows.Item(0)

        Dim nextRow As Integer = row.Cells(0).RowIndex

        If nextRow <> dgvChapters.Rows.Count Then

            Dim nrow As DataGridViewRow = dgvChapters.Rows.Item(nextRow + 1)

            If row.Cells(2).Value.GetType().Name <> "TimeSpan" Then
                prevDur = ToDuration(CType(row.Cells(2).Value, String))
            Else
                prevDur = CType(row.Cells(2).Value, TimeSpan)
            End If

            If nrow.Cells(2).Value.GetType().Name <> "TimeSpan" Then
                myDur = ToDuration(CType(nrow.Cells(2).Value, String))
            Else
                myDur = CType(nrow.Cells(2).Value, TimeSpan)
            End If

            ' Example: 00:03:00 plus a next chapter of 00:04:30 gives a merged duration of
            ' 00:07:30.
            row.Cells(2).Value = prevDur.Add(myDur)
            mpd.Chapters(nextRow).duration = CType(row.Cells(2).Value, TimeSpan)

            nextRow += 1
            dgvChapters.Rows.Remove(dgvChapters.Rows.Item(nextRow))

            While nextRow < dgvChapters.Rows.Count
                chapterNumber = CType(dgvChapters.Rows.Item(nextRow).Cells(0).Value, Integer)
                chapterNumber -= 1
                dgvChapters.Rows.Item(nextRow).Cells(0).Value = chapterNumber
                ' The grid row is already removed, so grid index nextRow lines up with array index
                ' nextRow + 1 until the loop ends.
                mpd.Chapters(nextRow) = mpd.Chapters(nextRow + 1)
                mpd.Chapters(nextRow).number = CType(dgvChapters.Rows.Item(nextRow).Cells(0).Value, Integer)
                nextRow += 1
            End While

            ' The last array slot now duplicates its neighbour after the shift, so it is dropped.
            ReDim Preserve mpd.Chapters(mpd.Chapters.Length - 2)
        End If

        If mpd.Chapters.Length < MinRowsForSB Then
            theForm.dgvChapters.Columns(1).Width = 196
        Else
            theForm.dgvChapters.Columns(1).Width = 180
        End If

        mpd.ChaptersToggle = True
        cbChapters.Checked = True
        chapDecoding = False
        dgvChapters_RowEnter(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Throws away all edits. It restores the chapters read from the file, rebuilds the grid and
    ''' clears both the checkbox and ChaptersToggle. If origChapters is Nothing, the grid is left
    ''' empty and Chapters is not changed.
    ''' </summary>
    Private Sub btnChapReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChapReset.Click
        Dim prevDur As New TimeSpan
        Dim mpd As MP4Data

        If lvQueue.SelectedItems.Count <> 1 Then Exit Sub
        mpd = CType(lvQueue.SelectedItems.Item(0).Tag, MP4Data)

        chapDecoding = True
        dgvChapters.Rows.Clear()
        cbChapters.Checked = False
        mpd.ChaptersToggle = False

        If mpd.origChapters IsNot Nothing Then

            ReDim Preserve mpd.Chapters(mpd.origChapters.Length - 1)
            ' Clone gives Chapters its own array, so resizing or replacing its entries later
            ' leaves origChapters' array as it was.
            mpd.Chapters = CType(mpd.origChapters.Clone(), chapterData())

            For Each ch As chapterData In mpd.Chapters
                ' Start times are the running total of the durations before each chapter. Example:
                ' durations of 2, 3 and 4 minutes give starts of 0, 2 and 5 minutes.
                dgvChapters.Rows.Add(ch.number, ch.title, ch.duration, prevDur)
                prevDur = prevDur.Add(ch.duration)
            Next

            If mpd.Chapters.Length < MinRowsForSB Then
                theForm.dgvChapters.Columns(1).Width = 196
            Else
                theForm.dgvChapters.Columns(1).Width = 180
            End If
        End If

        chapDecoding = False

        dgvChapters_RowEnter(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Removes the selected chapter from the array and rebuilds the whole grid from what is left,
    ''' so start times are recomputed. The remaining chapters keep their stored numbers.
    ''' </summary>
    Private Sub btnChapDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChapDelete.Click

        Dim prevDur As New TimeSpan
        Dim mpd As MP4Data

        If dgvChapters.SelectedRows.Count = 0 Then Exit Sub

        If lvQueue.SelectedItems.Count <> 1 Then Exit Sub
        mpd = CType(lvQueue.SelectedItems.Item(0).Tag, MP4Data)

        If mpd Is Nothing Then Exit Sub

        chapDecoding = True

        Dim row As DataGridViewRow = dgvChapters.SelectedRows.Item(0)
        Dim chapnum As Integer = row.Cells(0).RowIndex

        If chapnum <> dgvChapters.Rows.Count Then

            dgvChapters.Rows.Remove(dgvChapters.Rows.Item(chapnum))

            ' Moves each later entry up one slot. The last slot is then a duplicate and is cut off
            ' by the ReDim.
            While chapnum < mpd.Chapters.Length - 1
                mpd.Chapters(chapnum) = mpd.Chapters(chapnum + 1)
                chapnum += 1
            End While

            ReDim Preserve mpd.Chapters(mpd.Chapters.Length - 2)
        End If

        dgvChapters.Rows.Clear()

        For Each ch As chapterData In mpd.Chapters
            theForm.dgvChapters.Rows.Add(ch.number, ch.title, ch.duration, prevDur)
            prevDur = prevDur.Add(ch.duration)
        Next

        If mpd.Chapters.Length < MinRowsForSB Then
            theForm.dgvChapters.Columns(1).Width = 196
        Else
            theForm.dgvChapters.Columns(1).Width = 180
        End If

        mpd.ChaptersToggle = True
        cbChapters.Checked = True
        chapDecoding = False
        dgvChapters_RowEnter(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Looks up chapters by the movie name box and the first selected item's duration, then merges
    ''' them with forced durations. Nothing changes when the lookup returns Nothing.
    ''' </summary>
    Private Sub btnChapterDB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChapterDB.Click

        Dim newch() As chapterData

        If lvQueue.SelectedItems.Count <= 0 Then
            LogStatus(My.Resources.LA_Strings.LA_String630)
            Exit Sub
        End If

        Dim mpd As MP4Data = CType(lvQueue.SelectedItems.Item(0).Tag, MP4Data)

        newch = GetChapDBChapterInfo(tbMovieName.Text, mpd.duration)

        If newch IsNot Nothing Then
            MergeChapters(mpd.Chapters, newch, True)
            mpd.ChaptersToggle = True
            DecodeMPD(mpd, False)
            cbChapters.Checked = True
            mpd.ChaptersToggle = True
        End If
    End Sub

    ''' <summary>
    ''' Imports chapters from XML for the first selected item. Holding Shift when clicking appends
    ''' them after the existing chapters instead of merging them in.
    ''' </summary>
    Private Sub btnChapterXML_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChapterXML.Click

        If lvQueue.SelectedItems.Count <= 0 Then
            LogStatus(My.Resources.LA_Strings.LA_String630)
            Exit Sub
        End If

        Dim mpd As MP4Data = DirectCast(lvQueue.SelectedItems.Item(0).Tag, MP4Data)
        Dim newch() As chapterData = GetXMLChapterInfo(mpd)

        If newch IsNot Nothing Then

            If Control.ModifierKeys = Keys.Shift Then
                'Append chapters to the end of existing list
                Dim ch As chapterData
                ' New chapters are numbered after the existing count. Example: 5 existing and 3
                ' imported give numbers 6, 7 and 8 at indexes 5 to 7.
                Dim chCount = If(mpd.Chapters Is Nothing, 0, mpd.Chapters.Length)
                For i As Integer = 0 To newch.Length - 1
                    ' Each entry is read into ch, changed and written back, which updates the
                    ' array element even when chapterData is a structure.
                    ch = newch(i)
                    ch.number = chCount + i + 1
                    newch(i) = ch
                Next
                ReDim Preserve mpd.Chapters(chCount + newch.Length - 1)
                Array.Copy(newch, 0, mpd.Chapters, chCount, newch.Length)
            Else
                'Merge chapters into the list
                MergeChapters(mpd.Chapters, newch, True)
            End If

            mpd.ChaptersToggle = True
            DecodeMPD(mpd, False)
            cbChapters.Checked = True
            mpd.ChaptersToggle = True
        Else
            LogStatus(My.Resources.LA_Strings.LA_String628)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the XML import, with chapters from GetXMLChapterGrabber: Shift appends after
    ''' the existing list, otherwise MergeChapters pairs them by index.
    ''' </summary>
    Private Sub btnCG_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCG.Click

        If lvQueue.SelectedItems.Count <= 0 Then
            LogStatus(My.Resources.LA_Strings.LA_String630)
            Exit Sub
        End If

        Dim mpd As MP4Data = DirectCast(lvQueue.SelectedItems.Item(0).Tag, MP4Data)
        Dim newch() As chapterData = GetXMLChapterGrabber(mpd)

        If newch IsNot Nothing Then

            If Control.ModifierKeys = Keys.Shift Then
                'Append chapters to the end of existing list
                Dim ch As chapterData
                Dim chCount = If(mpd.Chapters Is Nothing, 0, mpd.Chapters.Length)
                For i As Integer = 0 To newch.Length - 1
                    ch = newch(i)
                    ch.number = chCount + i + 1
                    newch(i) = ch
                Next
                ReDim Preserve mpd.Chapters(chCount + newch.Length - 1)
                Array.Copy(newch, 0, mpd.Chapters, chCount, newch.Length)
            Else
                'Merge chapters into the list
                MergeChapters(mpd.Chapters, newch, True)
            End If

            mpd.ChaptersToggle = True
            DecodeMPD(mpd, False)
            cbChapters.Checked = True
            mpd.ChaptersToggle = True
        Else
            LogStatus(My.Resources.LA_Strings.LA_String628)
        End If
    End Sub

    ''' <summary>
    ''' Imports OGG-style chapter text for every selected item, appending when Shift is held and
    ''' merging otherwise. With one item, GetOGGChapterInfo supplies the text. With several, each
    ''' file must have a text file beside it.
    ''' </summary>
    Private Sub btnOGG_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOGG.Click

        If lvQueue.SelectedItems.Count <= 0 Then
            LogStatus(My.Resources.LA_Strings.LA_String630)
            Exit Sub
        End If

        For Each lvItem As ListViewItem In lvQueue.SelectedItems

            Dim mpd As MP4Data = DirectCast(lvItem.Tag, MP4Data)
            Dim newch() As chapterData

            If lvQueue.SelectedItems.Count > 1 Then

                Dim ogg As String = mpd.Filename
                Dim period As Integer = ogg.LastIndexOf(".")
                ' The sibling file name replaces the last extension, so "movie.m4v" looks for
                ' "movie.ogg.txt".
                ogg = ogg.Substring(0, period) & ".ogg.txt"

                If Not File.Exists(ogg) Then
                    LogError("If more than one file selected, there must be an ogg file with the same name for each file.")
                    ' A missing sibling file stops the loop, and items handled before it keep
                    ' their imported chapters.
                    Exit Sub
                End If

                newch = GetOGGChapterInfoWithFilename(mpd, ogg)

            Else

                newch = GetOGGChapterInfo(mpd)
            End If

            If newch IsNot Nothing Then
                If Control.ModifierKeys = Keys.Shift Then
                    'Append chapters to the end of existing list
                    Dim ch As chapterData
                    Dim chCount = If(mpd.Chapters Is Nothing, 0, mpd.Chapters.Length)
                    For i As Integer = 0 To newch.Length - 1
                        ch = newch(i)
                        ch.number = chCount + i + 1
                        newch(i) = ch
                    Next
                    ReDim Preserve mpd.Chapters(chCount + newch.Length - 1)
                    Array.Copy(newch, 0, mpd.Chapters, chCount, newch.Length)
                Else
                    'Merge chapters into the list
                    MergeChapters(mpd.Chapters, newch, True)
                End If

                mpd.ChaptersToggle = True
                DecodeMPD(mpd, False)
                cbChapters.Checked = True
                mpd.ChaptersToggle = True

            Else
                LogStatus(My.Resources.LA_Strings.LA_String628)
            End If

        Next
    End Sub

#End Region

End Class
