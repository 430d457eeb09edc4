' Pushes edits made in the form's metadata controls into the current tags through
' SaveMpdFieldToTags, and runs the queue's context-menu commands: delete, status icons, rename,
' imports from side files and episode renumbering. Most handlers return at once while the shared
' decoding flag is True, so that filling or resetting controls from code is not written back as a
' user edit; handlers that change a control themselves set the flag around that change. Each queue
' row keeps its MP4Data in ListViewItem.Tag; import commands update those objects, then call
' ClearDisplay(False) and, when exactly one row is selected, DecodeMPD to show it again. Option
' Compare Text makes every string comparison here case-insensitive, so a Kind of "tv show" equals
' "TV Show".
Option Compare Text

Imports System.IO

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Three outcomes: numeric text such as "3" ticks the disk checkbox and saves 3; non-numeric
    ''' text such as "x" logs a status message and blanks the box; an empty box saves -1 for the
    ''' disk start.
    ''' </summary>
    Private Sub tbDiskStart_TextChanged(sender As Object, e As System.EventArgs) Handles tbDiskStart.TextChanged
        If decoding Then Return
        Dim diskStart As Integer

        If IsNumeric(tbDiskStart.Text) Then
            cbDisk.Checked = True
            ' The value goes through SafeStringToShort and is then widened to Integer before it is
            ' saved.
            diskStart = SafeStringToShort(tbDiskStart.Text)
            SaveMpdFieldToTags(FieldNumber.DiskStart, diskStart, True)
        ElseIf tbDiskStart.Text <> "" Then
            LogStatus(My.Resources.LA_Strings.LA_String645)
            ' Blanking the box raises TextChanged again; with decoding set, that nested call
            ' returns at the guard instead of taking the empty branch and saving -1.
            decoding = True
            tbDiskStart.Text = ""
            decoding = False
        Else
            cbDisk.Checked = True
            ' An empty box is stored as -1 rather than being skipped, so deleting the text also
            ' changes the saved value.
            diskStart = -1
            SaveMpdFieldToTags(FieldNumber.DiskStart, diskStart, True)
        End If
    End Sub

    ''' <summary>
    ''' Same three-way handling as the disk start box, applied to the disk end field: a number is
    ''' saved, junk text is logged and blanked under the decoding guard, and empty saves -1.
    ''' </summary>
    Private Sub tbDiskEnd_TextChanged(sender As Object, e As System.EventArgs) Handles tbDiskEnd.TextChanged
        If decoding Then Return
        Dim diskEnd As Integer

        If IsNumeric(tbDiskEnd.Text) Then
            cbDisk.Checked = True
            diskEnd = SafeStringToShort(tbDiskEnd.Text)
            SaveMpdFieldToTags(FieldNumber.DiskEnd, diskEnd, True)
        ElseIf tbDiskEnd.Text <> "" Then
            LogStatus(My.Resources.LA_Strings.LA_String645)
            decoding = True
            tbDiskEnd.Text = ""
            decoding = False
        Else
            cbDisk.Checked = True
            diskEnd = -1
            SaveMpdFieldToTags(FieldNumber.DiskEnd, diskEnd, True)
        End If
    End Sub

    ''' <summary>
    ''' Free-text handlers from here on share one pattern: tick the field's checkbox, then save the
    ''' raw text, including an empty string, so clearing a box also saves.
    ''' </summary>
    Private Sub tbGrouping_TextChanged(sender As Object, e As System.EventArgs) Handles tbGrouping.TextChanged
        If decoding Then Return
        cbGrouping.Checked = True
        SaveMpdFieldToTags(FieldNumber.Grouping, tbGrouping.Text, True)
    End Sub

    Private Sub tbEncoding_TextChanged(sender As Object, e As System.EventArgs) Handles tbEncoding.TextChanged
        If decoding Then Return
        cbEncoding.Checked = True
        SaveMpdFieldToTags(FieldNumber.EncodingTool, tbEncoding.Text, True)
    End Sub

    Private Sub tbEncodedBy_TextChanged(sender As Object, e As System.EventArgs) Handles tbEncodedBy.TextChanged
        If decoding Then Return
        cbEncodedBy.Checked = True
        SaveMpdFieldToTags(FieldNumber.EncodedBy, tbEncodedBy.Text, True)
    End Sub

    Private Sub tbComment_TextChanged(sender As Object, e As System.EventArgs) Handles tbComment.TextChanged
        If decoding Then Return
        cbComment.Checked = True
        SaveMpdFieldToTags(FieldNumber.Comment, tbComment.Text, True)
    End Sub

    Private Sub tbAlbum_TextChanged(sender As Object, e As System.EventArgs) Handles tbAlbum.TextChanged
        If decoding Then Return
        cbAlbum.Checked = True
        SaveMpdFieldToTags(FieldNumber.Album, tbAlbum.Text, True)
    End Sub

    Private Sub tbAlbumArtist_TextChanged(sender As Object, e As System.EventArgs) Handles tbAlbumArtist.TextChanged
        If decoding Then Return
        cbAlbumArtist.Checked = True
        SaveMpdFieldToTags(FieldNumber.AlbumArtist, tbAlbumArtist.Text, True)
    End Sub

    Private Sub tbTagSortName_TextChanged(sender As Object, e As System.EventArgs) Handles tbTagSortName.TextChanged
        If decoding Then Return
        cbTagSortName.Checked = True
        SaveMpdFieldToTags(FieldNumber.SortName, tbTagSortName.Text, True)
    End Sub

    Private Sub tbTagSortArtist_TextChanged(sender As Object, e As System.EventArgs) Handles tbTagSortArtist.TextChanged
        If decoding Then Return
        cbTagSortArtist.Checked = True
        SaveMpdFieldToTags(FieldNumber.SortArtist, tbTagSortArtist.Text, True)
    End Sub

    Private Sub tbTagSortAlbumArtist_TextChanged(sender As Object, e As System.EventArgs) Handles tbTagSortAlbumArtist.TextChanged
        If decoding Then Return
        cbTagSortAlbumArtist.Checked = True
        SaveMpdFieldToTags(FieldNumber.SortAlbumArtist, tbTagSortAlbumArtist.Text, True)
    End Sub

    Private Sub tbTagSortAlbum_TextChanged(sender As Object, e As System.EventArgs) Handles tbTagSortAlbum.TextChanged
        If decoding Then Return
        cbTagSortAlbum.Checked = True
        SaveMpdFieldToTags(FieldNumber.SortAlbum, tbTagSortAlbum.Text, True)
    End Sub

    Private Sub tbTagSortShow_TextChanged(sender As Object, e As System.EventArgs) Handles tbTagSortShow.TextChanged
        If decoding Then Return
        cbTagSortShow.Checked = True
        SaveMpdFieldToTags(FieldNumber.SortShow, tbTagSortShow.Text, True)
    End Sub

    Private Sub tbStudio_TextChanged(sender As Object, e As System.EventArgs) Handles tbStudio.TextChanged
        If decoding Then Return
        cbStudio.Checked = True
        SaveMpdFieldToTags(FieldNumber.Studio, tbStudio.Text, True)
    End Sub

    Private Sub tbCopyright_TextChanged_1(sender As Object, e As System.EventArgs) Handles tbCopyright.TextChanged
        If decoding Then Return
        cbCopyright.Checked = True
        SaveMpdFieldToTags(FieldNumber.Copyright, tbCopyright.Text, True)
    End Sub

    ''' <summary>
    ''' Delete clears the rating. The guard stops SelectedIndexChanged from running, because that
    ''' handler saves nothing when no item is selected; this handler therefore saves the empty
    ''' rating and the toggle itself.
    ''' </summary>
    Private Sub cmbRating_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles cmbRating.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Delete Then
            decoding = True
            cmbRating.SelectedIndex = -1
            decoding = False
            SaveMpdFieldToTags(FieldNumber.Rating, "", True)
            SaveToggleToTags(FieldNumber.Rating, True)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' The checkbox is ticked even when no item is selected, but a value is saved only for a real
    ''' selection; clearing is handled by the KeyUp handler.
    ''' </summary>
    Private Sub cmbRating_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbRating.SelectedIndexChanged
        If decoding Then Return
        Dim rating As String

        cbRating.Checked = True
        If cmbRating.SelectedItem IsNot Nothing Then
            rating = cmbRating.SelectedItem.ToString
            SaveMpdFieldToTags(FieldNumber.Rating, rating, True)
        End If
    End Sub

    ''' <summary>
    ''' Each double-click flips the genre list's horizontal scrollbar between shown and hidden.
    ''' </summary>
    Private Sub lbGenre_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lbGenre.MouseDoubleClick
        If lbGenre.HorizontalScrollbar Then
            lbGenre.HorizontalScrollbar = False
        Else
            lbGenre.HorizontalScrollbar = True
        End If
    End Sub

    Private Sub lbGenre_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lbGenre.MouseDown
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            ' The button handler receives Nothing for both sender and e, so it must not rely on
            ' either argument.
            btnEditGenres_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub lbGenre_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles lbGenre.SelectedIndexChanged
        If decoding Then Return
        ' Setting Checked to True when it is already True raises no CheckStateChanged event, so in
        ' that case the handler is called directly; either way a genre selection change runs
        ' cbGenre_CheckStateChanged.
        If Not cbGenre.Checked Then cbGenre.Checked = True Else cbGenre_CheckStateChanged(cbGenre, Nothing)
    End Sub

    ''' <summary>
    ''' Copies every status line into a modal StatusMessages dialog. A form shown with ShowDialog is
    ''' not disposed when it closes, so it is disposed explicitly.
    ''' </summary>
    Private Sub lbStatus_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lbStatus.MouseDoubleClick
        Dim msg As String
        Dim sm As New StatusMessages

        For Each msg In lbStatus.Items
            sm.lbMessages.Items.Add(msg)
        Next msg
        sm.ShowDialog()
        sm.Dispose()
    End Sub

    ''' <summary>
    ''' Unlike the rating box, no decoding guard is set here. If an item was selected, moving to
    ''' index -1 raises SelectedIndexChanged, which saves the cleared value.
    ''' </summary>
    Private Sub cmbAdvisory_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles cmbAdvisory.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Delete Then
            cmbAdvisory.SelectedIndex = -1
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' The advisory is stored as the list position, for example 1 for the second entry, with 255
    ''' when nothing is selected.
    ''' </summary>
    Private Sub cmbAdvisory_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbAdvisory.SelectedIndexChanged
        If decoding Then Return
        Dim rating As Integer

        cbAdvisory.Checked = True
        If cmbAdvisory.SelectedIndex = -1 Then
            rating = 255
            SaveMpdFieldToTags(FieldNumber.Advisory, rating, True)
        Else
            rating = cmbAdvisory.SelectedIndex
            SaveMpdFieldToTags(FieldNumber.Advisory, rating, True)
        End If
    End Sub

    ''' <summary>
    ''' The star control reports whether the change came from the user. There is no decoding check
    ''' here; userchanged alone keeps changes made from code from being saved.
    ''' </summary>
    Private Sub srStars_ValueChanged(value As Integer, userchanged As Boolean) Handles srStars.ValueChanged
        If userchanged Then
            SaveMpdFieldToTags(FieldNumber.StarRating, value, True)
            SaveToggleToTags(FieldNumber.StarRating, True)
            cbStars.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Delete clears the selection; the resulting SelectedIndexChanged saves 255 for the podcast
    ''' field.
    ''' </summary>
    Private Sub cmbPodcast_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles cmbPodcast.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Delete Then
            cmbPodcast.SelectedIndex = -1
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Index 0 saves 0 and index 1 saves 1; any other index, including -1 after Delete, saves 255.
    ''' The gapless and compilation boxes below use the same mapping.
    ''' </summary>
    Private Sub cmbPodcast_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbPodcast.SelectedIndexChanged
        If decoding Then Return
        cbPodcast.Checked = True
        If cmbPodcast.SelectedIndex = 0 Then
            SaveMpdFieldToTags(FieldNumber.Podcast, 0, True)
        ElseIf cmbPodcast.SelectedIndex = 1 Then
            SaveMpdFieldToTags(FieldNumber.Podcast, 1, True)
        Else
            SaveMpdFieldToTags(FieldNumber.Podcast, 255, True)
        End If
    End Sub

    ''' <summary>
    ''' Delete clears the selection, and the SelectedIndexChanged handler then saves 255 for the
    ''' gapless field.
    ''' </summary>
    Private Sub cmbGapless_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles cmbGapless.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Delete Then
            cmbGapless.SelectedIndex = -1
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Same 0, 1 or 255 mapping as the podcast box, written to the gapless field.
    ''' </summary>
    Private Sub cmbGapless_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbGapless.SelectedIndexChanged
        If decoding Then Return
        cbGapless.Checked = True
        If cmbGapless.SelectedIndex = 0 Then
            SaveMpdFieldToTags(FieldNumber.Gapless, 0, True)
        ElseIf cmbGapless.SelectedIndex = 1 Then
            SaveMpdFieldToTags(FieldNumber.Gapless, 1, True)
        Else
            SaveMpdFieldToTags(FieldNumber.Gapless, 255, True)
        End If
    End Sub

    ''' <summary>
    ''' Delete clears the selection, and the SelectedIndexChanged handler then saves 255 for the
    ''' compilation field.
    ''' </summary>
    Private Sub cmbCompilation_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles cmbCompilation.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Delete Then
            cmbCompilation.SelectedIndex = -1
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Same 0, 1 or 255 mapping as the podcast box, written to the compilation field.
    ''' </summary>
    Private Sub cmbCompilation_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbCompilation.SelectedIndexChanged
        If decoding Then Return
        cbCompilation.Checked = True
        If cmbCompilation.SelectedIndex = 0 Then
            SaveMpdFieldToTags(FieldNumber.Compilation, 0, True)
        ElseIf cmbCompilation.SelectedIndex = 1 Then
            SaveMpdFieldToTags(FieldNumber.Compilation, 1, True)
        Else
            SaveMpdFieldToTags(FieldNumber.Compilation, 255, True)
        End If
    End Sub

    ''' <summary>
    ''' Delete clears the selection, and the SelectedIndexChanged handler then saves an empty kind.
    ''' </summary>
    Private Sub cmbKind_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles cmbKind.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Delete Then
            cmbKind.SelectedIndex = -1
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Kind is saved as the selected item itself, not its index, and as an empty string when
    ''' cleared. Here the checkbox is ticked after the save rather than before it.
    ''' </summary>
    Private Sub cmbKind_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbKind.SelectedIndexChanged
        If decoding Then Return
        If cmbKind.SelectedIndex = -1 Then
            SaveMpdFieldToTags(FieldNumber.Kind, "", True)
        Else
            SaveMpdFieldToTags(FieldNumber.Kind, cmbKind.SelectedItem, True)
        End If
        cbKind.Checked = True
    End Sub

    ''' <summary>
    ''' Delete clears the selection, and the SelectedIndexChanged handler then saves 255 for the HD
    ''' field.
    ''' </summary>
    Private Sub cmbHD_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles cmbHD.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Delete Then
            cmbHD.SelectedIndex = -1
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' HD uses the list index directly, so a third entry saves 2, and 255 when cleared.
    ''' </summary>
    Private Sub cmbHD_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbHD.SelectedIndexChanged
        If decoding Then Return
        If cmbHD.SelectedIndex = -1 Then
            SaveMpdFieldToTags(FieldNumber.HD, 255, True)
        Else
            SaveMpdFieldToTags(FieldNumber.HD, cmbHD.SelectedIndex, True)
        End If
        cbHD.Checked = True
    End Sub

    ''' <summary>
    ''' No decoding guard: every selection change replaces the searchCountry value with the selected
    ''' item.
    ''' </summary>
    Private Sub cmbCountry_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbCountry.SelectedIndexChanged
        searchCountry = CType(cmbCountry.SelectedItem, searchCountryStruct)
    End Sub

    ''' <summary>
    ''' The deleting flag stays True while rows are removed and is reset before ClearDisplay. The
    ''' group caption is recomputed after each removal; for example, deleting two of three rows ends
    ''' at "Queue (1 item)".
    ''' </summary>
    Private Sub cmnuDelete_Click(sender As System.Object, e As System.EventArgs) Handles cmnuDelete.Click
        Dim lvi As ListViewItem

        If lvQueue.SelectedItems.Count = 0 Then Return
        deleting = True
        For Each lvi In lvQueue.SelectedItems
            ' Tag is cleared before the row is removed, so the removed row no longer holds its
            ' MP4Data.
            lvi.Tag = Nothing
            lvQueue.Items.Remove(lvi)
            If lvQueue.Items.Count = 0 Then
                gbQueue.Text = "Queue"
            ElseIf lvQueue.Items.Count = 1 Then
                gbQueue.Text = "Queue (1 item)"
            Else
                gbQueue.Text = "Queue (" & CStr(lvQueue.Items.Count) & " items)"
            End If
        Next lvi
        deleting = False
        ' After the display is cleared, the first remaining row is selected; with an empty queue,
        ' FileOpenMenus(False) runs instead.
        ClearDisplay(True)
        If lvQueue.Items.Count > 0 Then
            lvQueue.Items.Item(0).Selected = True
        Else
            FileOpenMenus(False)
        End If
    End Sub

    ''' <summary>
    ''' Only the row icon changes; the MP4Data in each row's Tag is left as it is.
    ''' </summary>
    Private Sub cmnuQueued_Click(sender As System.Object, e As System.EventArgs) Handles cmnuQueued.Click
        Dim lvi As ListViewItem

        If lvQueue.SelectedItems.Count = 0 Then Return
        For Each lvi In lvQueue.SelectedItems
            lvi.ImageIndex = 0
        Next lvi
    End Sub

    ''' <summary>
    ''' As with the queued command, only the icon of each selected row changes, here to image 2.
    ''' </summary>
    Private Sub cmnuDone_Click(sender As System.Object, e As System.EventArgs) Handles cmnuDone.Click
        Dim lvi As ListViewItem

        If lvQueue.SelectedItems.Count = 0 Then Return
        For Each lvi In lvQueue.SelectedItems
            lvi.ImageIndex = 2
        Next lvi
    End Sub

    ''' <summary>
    ''' Label editing starts only when exactly one row is selected; any other count does nothing.
    ''' </summary>
    Private Sub cmnuRename_Click(sender As System.Object, e As System.EventArgs) Handles cmnuRename.Click
        If lvQueue.SelectedItems.Count <> 1 Then Return
        lvQueue.SelectedItems(0).BeginEdit()
    End Sub

    ''' <summary>
    ''' Only bitmap clipboard data is accepted; anything else is ignored without a message. A 600 by
    ''' 600 image shows "600 x 600" and is saved as the cover.
    ''' </summary>
    Private Sub cmnuPaste_Click(sender As System.Object, e As System.EventArgs) Handles cmnuPaste.Click
        Dim iData As IDataObject = Clipboard.GetDataObject

        If iData.GetDataPresent(DataFormats.Bitmap) Then
            pbCover.Image = CType(iData.GetData(DataFormats.Bitmap), Bitmap)
            tbCoverSize.Text = pbCover.Image.Size.Width & " x " & pbCover.Image.Size.Height
            SaveMpdFieldToTags(FieldNumber.Cover, pbCover.Image, True)
            cbCover.Checked = True
        End If
    End Sub

    Private Sub cmnuEnlarge_Click(sender As System.Object, e As System.EventArgs) Handles cmnuEnlarge.Click
        btnEnlarge_Click(Nothing, Nothing)
    End Sub

    Private Sub cmnuCoverDelete_Click(sender As System.Object, e As System.EventArgs) Handles cmnuCoverDelete.Click
        btnDelete_Click(Nothing, Nothing)
    End Sub

    Private Sub cmnuSelectFile_Click(sender As System.Object, e As System.EventArgs) Handles cmnuSelectFile.Click
        btnOpenArt_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Clipboard text replaces the whole short description. For other data, the clipboard formats
    ''' are logged, joined by " or ".
    ''' </summary>
    Private Sub cmnuShortDescPaste_Click(sender As System.Object, e As System.EventArgs) Handles cmnuShortDescPaste.Click
        Dim iData As IDataObject = Clipboard.GetDataObject
        Dim t As String()

        If iData.GetDataPresent(DataFormats.Text) Then
            tbShortDescription.SelectionStart = 0
            tbShortDescription.SelectionLength = tbLongDescription.TextLength
            tbShortDescription.Text = CStr(iData.GetData(DataFormats.Text))
        Else
            Dim x As Integer
            Dim sb As New System.Text.StringBuilder
            t = iData.GetFormats()
            For x = 0 To t.Length - 1
                sb.Append(t(x) & " or ")
            Next
            ' Removes the trailing four-character " or ", so formats A and B give "A or B". With
            ' no formats, the builder is empty and nothing is removed.
            If sb.Length > 4 Then sb.Remove(sb.Length - 4, 4)
            LogStatus("The data in the clipboard is not text.  It has a type of " & sb.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Same replace-all paste as the short description, but non-text data shows a message box
    ''' instead of a status line.
    ''' </summary>
    Private Sub cmnuLongDescPaste_Click(sender As System.Object, e As System.EventArgs) Handles cmnuLongDescPaste.Click
        Dim iData As IDataObject = Clipboard.GetDataObject


        If iData.GetDataPresent(DataFormats.Text) Then
            tbLongDescription.SelectionStart = 0
            tbLongDescription.SelectionLength = tbLongDescription.TextLength
            tbLongDescription.Text = CStr(iData.GetData(DataFormats.Text))
        Else
            MsgBox(My.Resources.LA_Strings.LA_String646)
        End If
    End Sub

    ''' <summary>
    ''' Copies the selected text to the clipboard. The text box is left unchanged.
    ''' </summary>
    Private Sub cmnuShortDescCopy_Click(sender As System.Object, e As System.EventArgs) Handles cmnuShortDescCopy.Click
        Clipboard.SetDataObject(tbShortDescription.SelectedText)
    End Sub

    Private Sub cmnuLongDescCopy_Click(sender As System.Object, e As System.EventArgs) Handles cmnuLongDescCopy.Click
        Clipboard.SetDataObject(tbLongDescription.SelectedText)
    End Sub

    ''' <summary>
    ''' Each selected row's MP4Data is passed to ReadNFOFile. Unlike the XML and profile imports,
    ''' Tag is not reassigned afterwards.
    ''' </summary>
    Private Sub cmnuImportNFO_Click(sender As System.Object, e As System.EventArgs) Handles cmnuImportNFO.Click
        Dim lvi As ListViewItem = Nothing
        Dim mpd As MP4Data

        If lvQueue.SelectedItems.Count = 0 Then Return
        For Each lvi In lvQueue.SelectedItems
            mpd = CType(lvi.Tag, MP4Data)
            ReadNFOFile(mpd)
        Next lvi
        ClearDisplay(False)
        ' After the loop, lvi still holds the last row enumerated, which is the only row when one
        ' is selected.
        If lvQueue.SelectedItems.Count = 1 Then DecodeMPD(CType(lvi.Tag, MP4Data), True)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Reads XML metadata into each selected row's data and stores the result back in Tag; mpd
    ''' keeps the last row's data for the single-row redisplay.
    ''' </summary>
    Private Sub cmnuImportXML_Click(sender As System.Object, e As System.EventArgs) Handles cmnuImportXML.Click
        Dim lvi As ListViewItem = Nothing
        Dim mpd As MP4Data = Nothing

        If lvQueue.SelectedItems.Count = 0 Then Return
        For Each lvi In lvQueue.SelectedItems
            mpd = CType(lvi.Tag, MP4Data)
            ReadXMLFile(mpd)
            lvi.Tag = mpd
        Next lvi
        ClearDisplay(False)
        If lvQueue.SelectedItems.Count = 1 Then DecodeMPD(mpd, True)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Same flow as the XML import, using ReadProfileFile as the source.
    ''' </summary>
    Private Sub cmnuImportProfile_Click(sender As System.Object, e As System.EventArgs) Handles cmnuImportProfile.Click
        Dim lvi As ListViewItem = Nothing
        Dim mpd As MP4Data = Nothing

        If lvQueue.SelectedItems.Count = 0 Then Return
        For Each lvi In lvQueue.SelectedItems
            mpd = CType(lvi.Tag, MP4Data)
            ReadProfileFile(mpd)
            lvi.Tag = mpd
        Next lvi
        ClearDisplay(False)
        If lvQueue.SelectedItems.Count = 1 Then DecodeMPD(mpd, True)
        Exit Sub
    End Sub

    Private Sub cmnuImportvsMeta_Click(sender As System.Object, e As System.EventArgs) Handles cmnuImportvsMeta.Click
        Dim lvi As ListViewItem = Nothing
        Dim mpd, vsMeta As MP4Data

        If lvQueue.SelectedItems.Count = 0 Then Return

        For Each lvi In lvQueue.SelectedItems
            mpd = CType(lvi.Tag, MP4Data)
            ' The Video Station data is read using the row's filename, its current Kind and the
            ' useEpisodeCoverArt setting, then merged into the queued data through MergeNotEmpty.
            vsMeta = VideoStation.ReadVideostationFile(mpd.Filename, mpd.Kind, useEpisodeCoverArt)
            mpd.MergeNotEmpty(vsMeta)
        Next

        ClearDisplay(False)
        If lvQueue.SelectedItems.Count = 1 Then DecodeMPD(CType(lvi.Tag, MP4Data), True)
        Exit Sub
    End Sub

    ''' <summary>
    ''' For a file such as C:\v\a.mp4, C:\v\a.jpg is tried first and C:\v\a.png only if no .jpg
    ''' exists. Rows with an empty filename, or with neither picture, keep their cover.
    ''' </summary>
    Private Sub cmnuImportJPGs_Click(sender As System.Object, e As System.EventArgs) Handles cmnuImportJPGs.Click
        Dim pictureFile As String
        Dim lvi As ListViewItem = Nothing
        Dim mpd As MP4Data

        If lvQueue.SelectedItems.Count = 0 Then Return
        For Each lvi In lvQueue.SelectedItems
            mpd = CType(lvi.Tag, MP4Data)
            If mpd.Filename <> "" Then
                pictureFile = Path.GetDirectoryName(mpd.Filename) & "\" & Path.GetFileNameWithoutExtension(mpd.Filename) & ".jpg"
                If File.Exists(pictureFile) Then
                    mpd.Cover = BitmapByteArrayFromFile(pictureFile)
                    lvi.Tag = mpd
                Else
                    pictureFile = Path.GetDirectoryName(mpd.Filename) & "\" & Path.GetFileNameWithoutExtension(mpd.Filename) & ".png"
                    If File.Exists(pictureFile) Then
                        mpd.Cover = BitmapByteArrayFromFile(pictureFile)
                        lvi.Tag = mpd
                    End If
                End If
            End If
        Next lvi
        ClearDisplay(False)
        If lvQueue.SelectedItems.Count = 1 Then DecodeMPD(CType(lvi.Tag, MP4Data), True)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Episode numbers are handed out in selection order to TV Show rows only. With start 5 and
    ''' rows TV, Movie, TV, the episodes become 5 and 6 and the movie is skipped.
    ''' </summary>
    Private Sub RenumberToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles cmnuRenumber.Click
        Dim episodeNumber As Integer
        Dim lvi As ListViewItem = Nothing
        Dim mpd As MP4Data
        Dim renumberDialog As New Renumber

        If lvQueue.SelectedItems.Count = 0 Then Return

        If renumberDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' CInt raises an exception if the start episode text can't be converted to a number.
            episodeNumber = CInt(renumberDialog.tbStartEpisode.Text)
            For Each lvi In lvQueue.SelectedItems
                mpd = CType(lvi.Tag, MP4Data)
                ' Because of Option Compare Text, any Kind that equals "TV Show" ignoring case is
                ' renumbered.
                If mpd.Kind = "TV Show" Then
                    mpd.TVEpisode = episodeNumber
                    episodeNumber += 1
                End If
            Next lvi
            ' If no TV Show entry is selected, the counter stays at the start and the
            ' display is left unchanged.
            If episodeNumber <> CInt(renumberDialog.tbStartEpisode.Text) Then
                ClearDisplay(False)
                If lvQueue.SelectedItems.Count = 1 Then DecodeMPD(CType(lvi.Tag, MP4Data), True)
            End If
        End If
    End Sub

    Public Delegate Function GetKindCallback() As String
    Public Delegate Function GetMovieNameCallBack() As String
    Public Delegate Function GetMovieYearCallBack() As String
    Friend Delegate Function ReturnMPDCallback() As MP4Data
    Public Delegate Function SelectedItemCountCallback() As Integer
    Public Delegate Sub SetButtonTextCallback(ByVal text As String)
    Friend Delegate Sub SetLVICallback(ByVal text As String, ByVal mpd As MP4Data, ByVal image As Integer, ByVal tvSeries As TVDBSeries)
    Public Delegate Sub TimerOnCB()

    Private Enum atState As Integer
        ProcessCmdLine = 0
        Start = 1
        Search = 2
        SelectSearch = 3
        Write = 4
        Completed = 5
    End Enum
End Class
