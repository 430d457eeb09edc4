' Lets the user browse, filter, edit, delete, export, import and apply entries of the shared
' archive through a grid. Load fills the rating and genre combo columns, then FillDatagrid lists
' entries filtered by kind and title text; it runs again on search and type changes. Cell edits
' set rowChanged, and RowLeave, which also runs on closing, copies the current row back into its
' entry once the grid has had focus. Export and import move rows through a binary file of version,
' count and records. Apply hands the entry matching the current row to SaveMpdToTags and
' DecodeMPD. With Option Compare Text, every = and <> on strings here ignores case.
Option Compare Text
''' <summary>
''' Browses the saved archive in a grid. Each row holds its entry's archive key in the hidden Key
''' column, and RowLeave finds the entry by it.
''' </summary>
Public Class frmArchive
    ''' <summary>
    ''' Set by any finished cell edit and cleared only by btnApply_Click. RowLeave writes back only
    ''' while it is set and never clears it, so later row changes keep writing back.
    ''' </summary>
    Dim rowChanged As Boolean
    ''' <summary>
    ''' Stays False until the grid first gets focus; until then RowLeave and btnApply_Click return
    ''' at once.
    ''' </summary>
    Dim loaded As Boolean = False
    Dim firstTime As Boolean = True     ' Fix bug that grid stops working on first mouse click

    Private Sub frmArchive_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The ratings setting is a comma-separated list of country abbreviations. For each one, in
        ' order, every rating of each countryRatings entry with that abbreviation is appended to
        ' column 3's items, so the ratings of two listed countries appear grouped in the listed
        ' order.
        Dim ratingColumn As DataGridViewComboBoxColumn    'Need to find default ratings for user countries, then fill form with known ratings for user countries
        Dim s As String
        Dim ratingList As String()
        Dim t As [Global].CountryRating
        Dim ratingData As [Global].knownRatingsData
        [Global].SetFont(Me, formFont)

        Try
            'set up ratings for current userCountries
            s = GetSetting([Global].sectionName, "ratings")
            ratingList = s.Split(","c)
            ratingColumn = dgvArchive.Columns(3)
            ' Cleared first so only ratings of the listed countries are offered. A stored value
            ' outside the list raises a grid data error, which dgvArchive_DataError cancels.
            ratingColumn.Items.Clear()
            For Each strCountryShort As String In ratingList
                s = strCountryShort
                For Each t In countryRatings
                    If t.abbr = s Then
                        For Each ratingData In t.ratings
                            ratingColumn.Items.Add(ratingData)
                        Next
                    End If
                Next
            Next

            'set up genre list for user
            For Each s In userGenres
                ' Each user genre becomes an item of column 4, the genre column that FillDatagrid
                ' trims to one genre.
                Dim ggen As DataGridViewComboBoxColumn = dgvArchive.Columns(4)
                ggen.Items.Add(s)
            Next

            ' When this changes the index, cmbType_SelectedIndexChanged fills the grid as well;
            ' the call below fills it in any case.
            cmbType.SelectedIndex = 0

            FillDatagrid()
        Catch ex As Exception
            MsgBox(My.Resources.LA_Strings.LA_String0 & ex.Message & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid by walking the archive by 1-based position, keeping entries that pass
    ''' IsType and the search, then sorts by title.
    ''' </summary>
    Private Sub FillDatagrid()
        Dim rowValues() As String
        Dim ndx As Integer
        Dim mpd As MP4Data
        Dim noSearch As Boolean
        Dim searchText As String = Nothing

        ' String.Contains is not affected by Option Compare Text, so both the search text and each
        ' title are lowered to make the match case-insensitive. An empty box keeps every title.
        If tbSearch.Text = "" Then
            noSearch = True
        Else
            searchText = tbSearch.Text.ToLower
        End If

        dgvArchive.Rows.Clear()

        ndx = 1
        Do While ndx <= archive.Count
            mpd = archive(ndx)
            If IsType(mpd) Then
                If noSearch OrElse mpd.Title.ToLower.Contains(searchText) Then
                    rowValues = mpd.dataRow
                    If rowValues IsNot Nothing AndAlso rowValues.Length > 3 AndAlso rowValues(4) IsNot Nothing Then
                        ' A shown genre is cut at the first comma, e.g. "Drama, Comedy" becomes
                        ' "Drama", so the cell holds a single genre like the combo items.
                        If rowValues(4).Contains(",") Then rowValues(4) = rowValues(4).Substring(0, rowValues(4).IndexOf(","c))
                        dgvArchive.Rows.Add(rowValues)
                        ndx += 1
                        Continue Do
                    Else
                        ' An entry without a usable row is logged, removed, given a replacement
                        ' genre and appended. ndx stays put, so the entry that moved into position
                        ' ndx is read next, and the appended one comes up again at the end.
                        If mpd.Title IsNot Nothing Then
                            LogError(My.Resources.LA_Strings.LA_String1 & mpd.Title)
                        Else
                            LogError(My.Resources.LA_Strings.LA_String2)
                        End If
                        archive.Remove(ndx)
                        mpd.Genre = My.Resources.LA_Strings.LA_String3
                        archive.Add(mpd)
                        Continue Do
                    End If

                End If
            End If
            ndx += 1    'If we are to add this one, then we won't reach this point
        Loop

        ' Column 0 holds the title, so rows end up in title order whatever the archive order.
        If dgvArchive.ColumnCount > 0 Then dgvArchive.Sort(dgvArchive.Columns(0), ComponentModel.ListSortDirection.Ascending)
    End Sub


    Private Sub dgvArchive_GotFocus(sender As Object, e As EventArgs) Handles dgvArchive.GotFocus
        ' Once the data grid gets the focus, we just want to make sure the current mpd is highlighted.
        If Not loaded Then
            ' Runs only once: the current cell moves to the genre cell of the last row and the
            ' selection is cleared. Setting loaded then enables write-back and Apply.
            If dgvArchive.Rows.Count > 0 Then dgvArchive.CurrentCell = Me.dgvArchive(4, dgvArchive.Rows.Count - 1)
            dgvArchive.ClearSelection()
            loaded = True
        End If
    End Sub

    Private Sub dgvArchive_CellContentDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvArchive.CellContentDoubleClick
        ' Applies the clicked row's entry and closes. btnApply_Click may return without applying,
        ' but the form closes either way.
        btnApply_Click(Nothing, Nothing)
        Me.Close()
    End Sub

    Private Sub dgvArchive_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvArchive.DataError
        ' Cancelling keeps the grid from raising its own error for bad cell values, such as a
        ' rating or genre not among the combo items.
        e.Cancel = True
    End Sub

    Private Sub dgvArchive_RowLeave(sender As Object, e As DataGridViewCellEventArgs) Handles dgvArchive.RowLeave
        ' Reads CurrentRow rather than e because frmArchive_Closing calls this with Nothing
        ' arguments.
        Dim r As DataGridViewRow = dgvArchive.CurrentRow
        If loaded = False Or rowChanged = False Then Exit Sub
        Dim md As MP4Data = archive(CStr(r.Cells("Key").Value))
        ' Only a changed title removes the stored entry before AddArchive. Under Option Compare
        ' Text, a change in letter case alone does not count.
        If md.Title <> CStr(r.Cells(0).Value) Then
            archive.Remove(md)
        End If
        md.Title = CStr(r.Cells(0).Value)
        md.Actors = CStr(r.Cells(1).Value)
        md.MovieDate = CStr(r.Cells(2).Value)
        md.Rating = CStr(r.Cells(3).Value)
        md.Genre = CStr(r.Cells(4).Value)
        SetDescriptions(md, CStr(r.Cells(5).Value))
        md.Director = CStr(r.Cells(7).Value)
        md.Producer = CStr(r.Cells(8).Value)
        md.Screenwriter = CStr(r.Cells(9).Value)
        md.TVShow = CStr(r.Cells(10).Value)
        ' Season and episode are overwritten only with numeric text; a blank or non-numeric cell
        ' leaves the old number.
        If IsNumeric(r.Cells(11).Value) Then md.TVSeason = CInt(r.Cells(11).Value)
        If IsNumeric(r.Cells(13).Value) Then md.TVEpisode = CInt(r.Cells(13).Value)
        md.TVEpisodeID = CStr(r.Cells(12).Value)
        md.TVNetwork = CStr(r.Cells(14).Value)
        AddArchive(md)
        ' AddArchive stores a copy last; the row takes its key, which an edited title or date changes.
        r.Cells("Key").Value = archive(archive.Count).dataRow()(15)

    End Sub

    Private Sub dvgArchive_MouseDown(sender As Object, e As MouseEventArgs) Handles dgvArchive.MouseDown
        If firstTime Then
            firstTime = False
            If dgvArchive.CurrentRow IsNot Nothing AndAlso dgvArchive.CurrentRow.Index <> -1 Then
                Dim cellArgs As New DataGridViewCellEventArgs(0, dgvArchive.CurrentRow.Index)
            End If
        End If
    End Sub

    Private Sub dgvarchive_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgvArchive.CellEndEdit
        ' Any ended edit counts, even one that left the value as it was.
        rowChanged = True
    End Sub


    Private Sub cmnuDelete_Click(sender As Object, e As EventArgs) Handles cmnuDelete.Click
        If dgvArchive.SelectedRows.Count = 0 Then Exit Sub
        For Each r As DataGridViewRow In dgvArchive.SelectedRows
            ' Rows with an empty title cell are skipped; each other row leaves the archive by its
            ' Key cell and then leaves the grid.
            If Not r.Cells(0).Value Is Nothing Then
                archive.Remove(r.Cells("Key").Value.ToString)
                dgvArchive.Rows.Remove(r)
            End If
        Next
    End Sub

    Private Sub cmnuExport_Click(sender As Object, e As EventArgs) Handles cmnuExport.Click
        ' An open dialog with CheckFileExists off serves as the save picker, so a new file name
        ' can be typed.
        Dim ff As New OpenFileDialog()
        If dgvArchive.SelectedRows.Count = 0 Then Exit Sub
        Dim drc As DataGridViewSelectedRowCollection = dgvArchive.SelectedRows
        With ff
            .AddExtension = True
            .Multiselect = False
            .DefaultExt = "mxa"
            .CheckFileExists = False
            .InitialDirectory = DBPath
            .Filter = My.Resources.LA_Strings.LA_String4
            .Title = My.Resources.LA_Strings.LA_String5
        End With
        ' Declining to overwrite shows the dialog again. After one write attempt, whether it
        ' succeeded or was logged, Exit Do ends the loop.
        Do While ff.ShowDialog = Windows.Forms.DialogResult.OK
            Try
                Dim r As DataGridViewRow
                If IO.File.Exists(ff.FileName) Then
                    If MsgBox(ff.FileName & My.Resources.LA_Strings.LA_String6, MsgBoxStyle.YesNo) = MsgBoxResult.No Then Continue Do
                End If
                ' FileMode.Create truncates an existing file.
                Dim ios As New IO.FileStream(ff.FileName, IO.FileMode.Create)
                Dim biw As New IO.BinaryWriter(ios)

                ' File layout: Int32 version DBVersion, Int32 record count, the records, then an empty
                ' string after the last record.
                biw.Write(DBVersion)
                biw.Write(drc.Count)
                For Each r In drc
                    ' Each selected row is written through the entry RowRecord finds by title and
                    ' date. The count written above is the number of selected rows.
                    RowRecord(r).Write(biw, True, False)
                Next
                biw.Write("")
                biw.Close()
                ios.Close()
            Catch ex As Exception
                LogError(My.Resources.LA_Strings.LA_String7 & ff.FileName & My.Resources.LA_Strings.LA_String8 & ex.Message)
            End Try
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Each chosen file's records are read and appended to both the archive and the grid.
    ''' </summary>
    Private Sub cmnuImport_Click(sender As Object, e As EventArgs) Handles cmnuImport.Click
        Dim ff As New OpenFileDialog()
        With ff
            .AddExtension = True
            .Multiselect = True
            .DefaultExt = "mxa"
            .CheckFileExists = True
            .InitialDirectory = DBPath
            .Filter = My.Resources.LA_Strings.LA_String4
            .Title = My.Resources.LA_Strings.LA_String5
        End With
        If ff.ShowDialog = Windows.Forms.DialogResult.OK Then
            For Each fn As String In ff.FileNames
                Dim mpd As MP4Data
                Dim iVer As Integer
                Dim cnt As Integer
                Try
                    Dim ios As New IO.FileStream(fn, IO.FileMode.Open)
                    Dim bir As New IO.BinaryReader(ios)
                    iVer = bir.ReadInt32

                    cnt = bir.ReadInt32
                    ' A file whose version is below DBVersion, e.g. 3 against 4, brings a prompt.
                    ' Yes deletes the file, and Exit For skips the remaining chosen files; No
                    ' reads the file anyway.
                    If DBVersion > iVer Then
                        If [Global].MyMsgBox(My.Resources.LA_Strings.LA_String9 & iVer & My.Resources.LA_Strings.LA_String10 & DBVersion & My.Resources.LA_Strings.LA_String11, MsgBoxStyle.YesNo, "") = Windows.Forms.DialogResult.Yes Then
                            bir.Close()
                            ios.Close()
                            Try
                                IO.File.Delete(fn)
                            Catch ex As Exception
                                LogError(My.Resources.LA_Strings.LA_String12 & fn & My.Resources.LA_Strings.LA_String8 & ex.Message)
                            End Try
                            Exit For
                        End If

                    End If
                    mpd = New MP4Data

                    ' A fresh MP4Data is needed after each record: an added object stays in the
                    ' archive, and a declined one would hand its fields on to the next record.
                    Do While mpd.Read(bir)
                        ' An entry already in the archive is added again only if the user agrees;
                        ' otherwise it is dropped.
                        If archive.Contains(mpd) Then
                            If [Global].MyMsgBox(My.Resources.LA_Strings.LA_String13 & mpd.Title & My.Resources.LA_Strings.LA_String14, MsgBoxStyle.YesNo, "") = Windows.Forms.DialogResult.Yes Then
                                archive.Add(mpd)
                                dgvArchive.Rows.Add(mpd.dataRow)
                            End If
                        Else
                            archive.Add(mpd)
                            dgvArchive.Rows.Add(mpd.dataRow)
                        End If
                        mpd = New MP4Data
                    Loop
                    bir.Close()
                    ios.Close()

                Catch ex As Exception
                    LogError(My.Resources.LA_Strings.LA_String15 & fn & ": " & ex.Message)
                End Try
            Next
        End If
    End Sub

    Private Sub cmnuClearArchive_Click(sender As Object, e As EventArgs) Handles cmnuClearArchive.Click
        ' Replaces the shared archive with an empty collection at once, without confirmation, and
        ' empties the grid too.
        archive = New ArchiveCollection
        dgvArchive.Rows.Clear()
    End Sub

    Private Sub frmArchive_Closing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Runs the write-back for the current row, so an edit still pending at close is kept,
        ' provided loaded and rowChanged are both set.
        dgvArchive_RowLeave(Nothing, Nothing)
    End Sub

    Private Sub frmArchive_Closed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the shared flag once the form has closed.
        archiveOpen = False
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        FillDatagrid()
    End Sub

    Private Function IsType(mpd As MP4Data) As Boolean
        ' The selected type decides which entries pass. LA_String16 passes every entry,
        ' LA_String17 only kind "TV Show", LA_String19 only kind "Movie", and any other selection
        ' none. All of these comparisons ignore case.
        If cmbType.SelectedItem.ToString <> My.Resources.LA_Strings.LA_String16 Then
            If cmbType.SelectedItem.ToString = My.Resources.LA_Strings.LA_String17 AndAlso mpd.Kind = "TV Show" Then Return True
            If cmbType.SelectedItem.ToString <> My.Resources.LA_Strings.LA_String19 OrElse mpd.Kind <> "Movie" Then Return False
        End If
        Return True
    End Function

    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click

        Dim mpd As MP4Data = Nothing
        If loaded = False Then Exit Sub
        ' Nothing is applied until the grid has had focus and the main form's queue has a
        ' selection.
        If theForm.lvQueue.SelectedItems.Count = 0 Then Exit Sub
        ' With rowChanged cleared, the RowLeave that runs on closing leaves the archive unchanged
        ' unless another edit follows.
        rowChanged = False

        ' decoding stays True for the whole save and decode, and is reset afterwards.
        decoding = True
        ' With no match, nothing is applied.
        mpd = RowRecord(dgvArchive.CurrentRow)
        If mpd IsNot Nothing Then
            [Global].SaveMpdToTags(mpd)
            [Global].DecodeMPD(mpd, False)
        End If

        decoding = False

    End Sub

    ''' <summary>
    ''' The first entry matching row r's title and date, or Nothing.
    ''' </summary>
    Private Function RowRecord(r As DataGridViewRow) As MP4Data
        For Each mpd As MP4Data In archive
            ' Title and date compare without regard to case, and the Key cell is not used, so two
            ' entries sharing both resolve to the earlier one.
            If mpd.Title = CStr(r.Cells(0).Value) AndAlso mpd.MovieDate = CStr(r.Cells(2).Value) Then Return mpd
        Next
        Return Nothing
    End Function

    Private Sub cmbType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbType.SelectedIndexChanged
        ' FillDatagrid clears the rows as well.
        dgvArchive.Rows.Clear()
        FillDatagrid()
    End Sub

    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        ' Emptying the search box makes FillDatagrid keep every title of the selected type.
        tbSearch.Text = ""
        btnSearch_Click(Nothing, Nothing)
    End Sub

    Private Sub dgvArchive_RowHeaderMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvArchive.RowHeaderMouseDoubleClick
        ' Same as a content double-click: apply, then close.
        btnApply_Click(Nothing, Nothing)
        Me.Close()
    End Sub
End Class
