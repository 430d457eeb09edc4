' Runs the TVDB and TVMaze searches that fill the results list, and handles the cover-art buttons
' of the main form: loading a cover from disk, enlarging it, saving covers as JPEG files, paging
' through alternate cover URLs, deleting and resizing covers, and clearing, cancelling and sorting
' the queue. Each search method ends in a Finally block that runs under lockSetButtonText. There
' it sets its own finished flag and restores the search button text only when the iTunes, TMDB and
' other TV search threads are no longer alive, so the last search to finish resets the button.
' Option Compare Text makes every string comparison here case-insensitive, including the kind
' checks and the character tests in RemoveSpans.
Option Compare Text

Imports System.Configuration
Imports System.IO
Imports System.Management
Imports System.Threading
Imports Newtonsoft.Json
Imports System.Web

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "DB Helper Functions"

    ''' <summary>
    ''' Searches TVDB for the current name. For a TV show, or when no kind is set, it adds each
    ''' returned series to the results. For any other kind, it hands the name and a year taken from
    ''' the date box to TVDBGetMovie.
    ''' </summary>
    Friend Sub TVDBSearch()
        Dim parsedDate As Date
        Dim firstTVDB As Boolean
        Dim movieName As String = GetMovieName()
        Dim movieYear As String = GetMovieYear()
        Dim kind As String = GetKind()

        Try
            ' If its a tv show......
            If kind = "Nothing" OrElse kind = "TV Show" Then

                ' Normalises the year. "2011" is kept as it is, a full date such as "3/14/2011"
                ' becomes "2011", and any other text becomes empty.
                Dim year As String
                If IsNumeric(movieYear) Then
                    year = movieYear
                ElseIf DateTime.TryParse(movieYear, parsedDate) Then
                    year = CStr(parsedDate.Year)
                Else
                    year = ""
                End If

                Dim sl As List(Of TVDBSeries) = TVDBGetSeries(movieName, year)

                ' If the TVDB search returns nothing then don't run the search (s-l)
                If sl Is Nothing Then Exit Sub
                ' Exit Sub here and in the loop still runs the Finally block, so the button text
                ' is reset whether the search returns nothing, stops early or completes.
                For Each ser As TVDBSeries In sl
                    ' Entries whose name is exactly this marker are skipped. The match ignores
                    ' case because of Option Compare Text.
                    If ser.name <> "** 403: Series Not Permitted **" Then
                        SetLviItem(ser.name, Nothing, SearchTypes.TVDB, ser)

                        ' During auto-tag with onlyUseFirstSource, a series is added before the
                        ' check runs. If TVDB is first in searchOrder, the first series sets
                        ' firstTVDB, and the second series is added, sets moreThanOnePrimary and
                        ' stops the loop. So with three results, two are added. If TVDB is not the
                        ' primary source, the loop stops after the first series.
                        If inAutoTag And onlyUseFirstSource Then
                            If searchOrder(0) = SearchTypes.TVDB Then
                                If firstTVDB Then
                                    moreThanOnePrimary = True
                                    Exit Sub
                                Else
                                    firstTVDB = True
                                End If
                            Else
                                Exit Sub
                            End If
                        End If
                    End If
                Next ' Each ser In sl
            Else

                ' For movies, the year comes from the date box. It is tried first as a full date,
                ' then as an integer, and otherwise left empty.
                Dim year As String = GetTbDateText()
                Dim intyear As Integer

                If DateTime.TryParse(year, parsedDate) Then
                    year = parsedDate.Year.ToString()
                ElseIf Int32.TryParse(year, intyear) Then
                    year = intyear.ToString
                Else
                    year = ""
                End If

                TVDBGetMovie(movieName, year)
            End If

        Catch ex As Exception
            ' Exceptions are logged rather than rethrown, so the Finally block always resets the
            ' search state.
            LogError(My.Resources.LA_Strings.LA_String588 + ex.Message)
        Finally
            ' SyncLock so we dont trigger the thread end event before setting the final text
            SyncLock lockSetButtonText
                ' Setting the flag and checking the other threads happen inside one lock. Without
                ' it, two searches finishing together could each see the other as still alive, and
                ' neither would restore the button text.
                TVDBDied = True
                If tiTunesSearch Is Nothing OrElse tiTunesSearch.IsAlive = False Then
                    If tTVMazeSearch Is Nothing OrElse tTVMazeSearch.IsAlive = False Then
                        If tTMDBSearch Is Nothing OrElse tTMDBSearch.IsAlive = False Then
                            SetButtonText(SearchButtonText)
                        End If
                    End If
                End If
            End SyncLock
        End Try
    End Sub

    ''' <summary>
    ''' Searches TVMaze for TV shows, or when no kind is set, and adds each returned series to the
    ''' results. Other kinds are not searched here.
    ''' </summary>
    Friend Sub TVMazeSearch()
        Dim firstTVMaze As Boolean
        Dim movieName As String = GetMovieName()
        Dim kind As String = GetKind()

        Try

            ' If its a tv show......
            If kind = "Nothing" OrElse kind = "TV Show" Then
                Dim sl As List(Of TVDBSeries) = TVMazeGetSeries(movieName)

                For Each ser As TVDBSeries In sl
                    SetLviItem(ser.name, Nothing, SearchTypes.TVMaze, ser)

                    ' Changed from onlyUseFirstSource to just using the primary source.
                    '   it will still search other sources if the primary is not found
                    ' BUT, I check to make sure the primary has not already been searched -- which is possible
                    '   since onlyUseFirstSource is not enforced.
                    If inAutoTag Then
                        ' Same primary-source rule as the TVDB search, but applied on inAutoTag
                        ' alone. If TVMaze is the primary source, the second series sets
                        ' moreThanOnePrimary and ends the loop. Otherwise the loop ends after the
                        ' first series.
                        If searchOrder(0) = SearchTypes.TVMaze Then
                            If firstTVMaze Then
                                moreThanOnePrimary = True
                                Exit Sub
                            Else
                                firstTVMaze = True
                            End If
                        Else
                            Exit Sub
                        End If
                    End If
                Next ' Each ser In sl
            End If

        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String588 + ex.Message)
        Finally
            ' SyncLock so we dont trigger the thread end event before setting the final text
            SyncLock lockSetButtonText
                ' The other threads checked here are the iTunes, TVDB and TMDB threads.
                TVMazeDied = True
                If tiTunesSearch Is Nothing OrElse tiTunesSearch.IsAlive = False Then
                    If tTVDBSearch Is Nothing OrElse tTVDBSearch.IsAlive = False Then
                        If tTMDBSearch Is Nothing OrElse tTMDBSearch.IsAlive = False Then
                            SetButtonText(SearchButtonText)
                        End If
                    End If
                End If
            End SyncLock
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Strips HTML-encoded span tags, both opening "&amp;lt;span...&amp;gt;" and closing
    ''' "&amp;lt;/span&amp;gt;", from s and copies every other character. The output buffer is sized
    ''' to the input because removal can only shorten it. If a tag is never closed, the error is
    ''' logged and an empty string is returned.
    ''' </summary>
    Friend Function RemoveSpans(ByVal s As String) As String
        Dim ary() As Char
        Dim ary2() As Char = Nothing
        Dim outLen As Integer

        If s = "" Then Return s
        ary = s.ToCharArray()
        ReDim Preserve ary2(ary.Length - 1)

        Dim j As Integer
        For i As Integer = 0 To (ary.Length - 1)
            ' A "&" within the last eight characters cannot start a tag of full length. It is
            ' copied as is, and this guard also keeps the index reads below it in range.
            If ary(i) = "&"c AndAlso i + 8 < ary.Length Then
                ' This test fails to detect that there are no text/ under the lgst tag and returns the whole text back...cool by me
                If ary(i + 1) = "l" AndAlso ary(i + 2) = "t" AndAlso ary(i + 3) = ";" AndAlso ary(i + 4) = "s" AndAlso ary(i + 5) = "p" AndAlso ary(i + 6) = "a" AndAlso ary(i + 7) = "n" Then
                    ' Scan forward to the encoded "&gt;" and set i to its ";", so the outer Next
                    ' resumes just after the tag. For example, "a&lt;span x&gt;b&lt;/span&gt;"
                    ' becomes "ab".
                    For j = i To ary.Length - 1
                        If ary(j) = "&"c AndAlso j + 3 < ary.Length AndAlso ary(j + 1) = "g" AndAlso ary(j + 2) = "t" AndAlso ary(j + 3) = ";" Then
                            i = j + 3
                            Exit For
                        End If
                    Next

                    ' After a For loop runs to the end, j equals ary.Length, which means no "&gt;"
                    ' closed the tag.
                    If j = ary.Length Then
                        LogError(My.Resources.LA_Strings.LA_String589)
                        Return ""
                    End If
                ElseIf ary(i + 1) = "l" AndAlso ary(i + 2) = "t" AndAlso ary(i + 3) = ";" AndAlso ary(i + 4) = "/" AndAlso ary(i + 5) = "s" AndAlso ary(i + 6) = "p" AndAlso ary(i + 7) = "a" AndAlso ary(i + 8) = "n" Then
                    ' Same scan as for the opening tag. It moves i onto the ";" of the first
                    ' "&gt;" at or after this point.
                    For j = i To ary.Length - 1
                        If ary(j) = "&"c AndAlso j + 3 < ary.Length AndAlso ary(j + 1) = "g" AndAlso ary(j + 2) = "t" AndAlso ary(j + 3) = ";" Then
                            i = j + 3
                            Exit For
                        End If
                    Next

                    ' Reaching the end without a "&gt;" means the closing tag was unterminated.
                    If j = ary.Length Then
                        LogError(My.Resources.LA_Strings.LA_String590)
                        Return ""
                    End If
                Else
                    ' A "&" that starts neither tag, such as "&amp;", is copied unchanged.
                    ary2(outLen) = ary(i)
                    outLen = outLen + 1
                End If
            Else
                ary2(outLen) = ary(i)
                outLen = outLen + 1
            End If
        Next

        ' Trims the buffer to the characters kept. If the whole input was tags, as in
        ' "&lt;span&gt;", outLen is 0, the array becomes empty and "" is returned.
        ReDim Preserve ary2(outLen - 1)

        Return New String(ary2)
    End Function

    ''' <summary>
    ''' Lets the user pick an image file and loads it as the cover. The file's folder is remembered
    ''' in ArtPath so the next dialog opens there.
    ''' </summary>
    Private Sub btnOpenArt_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnOpenArt.Click
        Dim i As Integer
        Dim ofd As New OpenFileDialog

        ofd.AddExtension = True
        ofd.Multiselect = False
        ofd.DefaultExt = "jpg"
        ofd.CheckFileExists = True
        ofd.Filter = My.Resources.LA_Strings.LA_String591
        ofd.Title = My.Resources.LA_Strings.LA_String592
        If ArtPath = "" Then
            ofd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
        Else
            ofd.InitialDirectory = ArtPath
        End If
        If ofd.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        If ofd.FileNames.Length = 0 Then Exit Sub
        Dim tPath As String = ofd.FileNames(0)
        ' The folder is the text before the last backslash, so "C:\Pics\a.jpg" gives "C:\Pics". If
        ' the name has no backslash, the stored path is left unchanged.
        i = tPath.LastIndexOf("\"c)
        If i <> -1 Then
            tPath = tPath.Substring(0, i)
            SaveSetting("Preferences", "ArtPath", tPath)
            ArtPath = tPath
        End If

        GetCoverFromFile(ofd.FileName)
        If GetPathname(ofd.FileName) <> ofd.InitialDirectory Then
            SaveSetting(sectionName, "ArtPath", GetPathname(ofd.FileName))
        End If

        tbCoverSize.Text = pbCover.Image.Size.Width & " x " & pbCover.Image.Size.Height
        ' With checkForSquareCover on, a cover that is not square, such as 600 x 900, triggers an
        ' informational message. The cover is still kept.
        If checkForSquareCover AndAlso pbCover.Image IsNot Nothing Then
            If pbCover.Image.Height <> pbCover.Image.Width Then
                MyMsgBox(My.Resources.LA_Strings.LA_String97, MsgBoxStyle.Information, "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the current cover in the EditCover dialog. If a selected item's cover is changed
    ''' there, the dialog's origCover is written into each selected item and shown on the form.
    ''' </summary>
    Private Sub btnEnlarge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnlarge.Click
        Dim mpd As MP4Data
        Dim EC As New EditCover(True)

        If pbCover.Image Is Nothing OrElse pbCover.Image Is defaultCover Then Exit Sub
        Dim origCover As Image = pbCover.Image

        ' Caps the displayed height at 75% of the primary screen. On a screen 1080 pixels high, a
        ' cover 1200 pixels tall is passed to resizeImage with a height of 810.
        If pbCover.Image.Height > Screen.PrimaryScreen.Bounds.Height * 0.75 Then
            origCover = resizeImage(pbCover.Image, CInt(Screen.PrimaryScreen.Bounds.Height * 0.75), 0)
        End If

        ' The dialog keeps the full-size image in origCover, while its picture box shows the
        ' possibly reduced copy.
        EC.origCover = pbCover.Image
        EC.Height = origCover.Height + btnCancel.Height + 80
        EC.Width = origCover.Width + 40
        EC.pbCover.Height = origCover.Height
        EC.pbCover.Width = origCover.Width
        EC.pbCover.Image = origCover
        ' The ratio is width over height as a Decimal, so a 600 x 900 image gives about 0.6667.
        EC.origRatio = CDec(EC.pbCover.Image.Width / EC.pbCover.Image.Height)
        ' Centres the OK button horizontally, 20 pixels below the picture.
        EC.btnOK.Location = New Point(CInt((EC.Width - EC.btnOK.Width) / 2), EC.pbCover.Height + 20)
        If EC.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' Change is detected by reference: the write-back runs only when the dialog's picture
            ' box no longer holds the display copy passed in.
            If origCover IsNot EC.pbCover.Image Then
                For i As Integer = 0 To lvQueue.SelectedItems.Count - 1
                    mpd = CType(lvQueue.SelectedItems(i).Tag, MP4Data)
                    If mpd Is Nothing Then Continue For
                    mpd.Cover = BitmapToByteArray(EC.origCover)
                    tbCoverSize.Text = EC.origCover.Width & " x " & EC.origCover.Height
                    lvQueue.SelectedItems(i).Tag = mpd
                Next

                pbCover.Image = EC.origCover
            End If
        End If
    End Sub

    ''' <summary>
    ''' For each selected queue item that has cover bytes, writes the cover as a JPEG beside the
    ''' media file. An existing file is replaced only after the user answers Yes.
    ''' </summary>
    Private Sub btnSaveCoverAsFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSaveCoverAsFile.Click
        Dim mp As MP4Data
        Dim coverPath As String

        If pbCover.Image IsNot Nothing AndAlso lvQueue.SelectedIndices.Count <> 0 Then
            For Each lvi As ListViewItem In lvQueue.SelectedItems
                mp = CType(lvi.Tag, MP4Data)
                If mp.Cover IsNot Nothing Then
                    Dim cover2 As System.Drawing.Bitmap = ByteArrayToBitmap(mp.Cover)
                    Dim cover3 As New Bitmap(cover2)

                    ' The name comes from the item's "File" format with its extension removed. If
                    ' that format gives "Show - 01.m4v" and the media file is in "D:\TV", the
                    ' cover goes to "D:\TV\Show - 01.jpg".
                    coverPath = Path.GetFileNameWithoutExtension(mp.NameFromFormat("File"))
                    coverPath = Path.Combine(Path.GetDirectoryName(mp.Filename), coverPath & ".jpg")
                    If File.Exists(coverPath) Then
                        If MyMsgBox(coverPath & My.Resources.LA_Strings.LA_String248, MsgBoxStyle.YesNo, "") = System.Windows.Forms.DialogResult.Yes Then
                            File.Delete(coverPath)
                            cover3.Save(coverPath, System.Drawing.Imaging.ImageFormat.Jpeg)
                        End If
                    Else
                        cover3.Save(coverPath, System.Drawing.Imaging.ImageFormat.Jpeg)
                    End If

                    ' Both bitmaps are disposed whether or not the file was written.
                    cover3.Dispose()
                    cover3 = Nothing

                    cover2.Dispose()
                    cover2 = Nothing
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Gathers alternate cover URLs for the single selected item from the TVDB season poster cache,
    ''' the TVDB alternate covers for its CNID, the TVMaze season posters and the TMDB covers keyed
    ''' by its CNID. It then shows them in MoviePosters, twelve per page.
    ''' </summary>
    Private Sub btnAlternateCovers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAlternateCovers.Click
        Dim mp As New MoviePosters
        Dim per As Integer ' Per allows the dummy covers to be properly displayed per page
        Dim slt As List(Of String)
        Dim over As DialogResult
        Dim pageSize As Integer
        Dim page As Integer
        Dim mpd As MP4Data
        Dim seriesID As Integer
        Dim upperBound As Integer

        pageSize = 12 ' 12 hardcoded for now. Control array numbering for pb# controls starts from 1
        If lvQueue.SelectedItems.Count > 1 Then
            MsgBox(My.Resources.LA_Strings.LA_String593)
            Exit Sub
        End If

        If lvQueue.SelectedItems.Count = 0 Then Exit Sub
        mpd = CType(lvQueue.SelectedItems(0).Tag, MP4Data)

        ' The URL collection is rebuilt on each click so covers from an earlier item do not carry
        ' over. A VB Collection is 1-based, which the paging below relies on.
        CoverArtURLCache = New Collection

        Dim c2 As TVDBCachedPoster
        For Each obj As Object In TVDBSeasonPosterCache
            c2 = CType(obj, TVDBCachedPoster)
            If c2.Url <> "" Then CoverArtURLCache.Add(c2.Url)
        Next

        ' The loop variable is the seriesID declared above. Only the entry whose key equals the
        ' item's CNID adds its URLs.
        For Each seriesID In TVDBCachedPosters.Keys
            If mpd.CNID = seriesID Then
                Dim sac As TVDBSeasonAltCovers = TVDBCachedPosters.Item(seriesID)
                For Each url As String In sac.altCovers
                    CoverArtURLCache.Add(url)
                Next
            End If
        Next

        Dim sc As TVDBSeasonCover
        For Each obj As Object In TVMazeSeasonPosterCache
            sc = CType(obj, TVDBSeasonCover)
            If sc.coverURL <> "" Then CoverArtURLCache.Add(sc.coverURL)
        Next

        If TMDBSeriesCovers.ContainsKey(CStr(mpd.CNID)) Then
            slt = TMDBSeriesCovers.Item(CStr(mpd.CNID))

            For Each url As String In slt
                CoverArtURLCache.Add(url)
            Next
        End If

        page = 1 ' Displaying what page we are showing

        If CoverArtURLCache.Count > pageSize Then
            ' With more than one page, the covers array holds exactly one page of twelve URLs.
            ReDim Preserve mp.covers(pageSize - 1)
            per = 1 ' Allows the dummy controls to be properly displayed
            mp.btnPrev.Enabled = False ' Cant go back from page 1
            Do
                mp.titleText = mpd.Title + ": " + CStr(CoverArtURLCache.Count) + " covers available (page " + CStr(page) + ")."

                Dim i As Integer = 0
                ' Disposes the previous page's images before the new page is loaded.
                ClearAlternateCovers(mp)

                ' Check if the next button shouldnt be visible depending on the current page
                If per + pageSize - 1 < CoverArtURLCache.Count Then
                    upperBound = per + pageSize - 1
                Else
                    upperBound = CoverArtURLCache.Count
                End If

                If upperBound >= CoverArtURLCache.Count Then
                    mp.btnNext.Enabled = False
                Else
                    mp.btnNext.Enabled = True
                End If

                If per = 1 Then
                    mp.btnPrev.Enabled = False
                Else
                    mp.btnPrev.Enabled = True
                End If

                For per = per To upperBound
                    ' per indexes the 1-based collection directly, while i fills the 0-based
                    ' covers array. After the loop, per is one past the last URL shown.
                    mp.covers(i) = CStr(CoverArtURLCache.Item(per))
                    i = i + 1
                Next

                ' In the dialog, Retry means next page and No means previous page. Any other
                ' result leaves the loop.
                over = mp.ShowDialog()
                If over = Windows.Forms.DialogResult.Retry Then
                    mp.btnPrev.Enabled = True
                    page = page + 1
                ElseIf over = Windows.Forms.DialogResult.No Then

                    ' Going back must undo the page just shown as well as the one before it. With
                    ' 30 URLs, after page 2, per is 25, and 25 Mod 12 = 1, so per becomes 1. After
                    ' the partial page 3, per is 31, and 31 Mod 12 = 7, so per becomes 31 - 12 - 7
                    ' + 1 = 13, which shows URLs 13 to 24 again.
                    If (per Mod pageSize = 1) Then
                        per = per - (pageSize * 2)
                        page = page - 1
                    Else
                        per = per - pageSize - (per Mod pageSize) + 1 ' Else, go back only one page
                        page = page - 1
                    End If

                    If per < 1 Then per = 1
                Else
                    Exit Do
                End If
            Loop
        ElseIf CoverArtURLCache.Count = 0 Then
            MsgBox(My.Resources.LA_Strings.LA_String596)
        Else
            ' Twelve URLs or fewer fit on one page. The array is sized to the count and both
            ' navigation buttons are disabled.
            ReDim Preserve mp.covers(CoverArtURLCache.Count - 1)
            Dim i As Integer

            For Each s As String In CoverArtURLCache
                mp.covers(i) = s
                i = i + 1
            Next

            mp.btnPrev.Enabled = False
            mp.btnNext.Enabled = False

            mp.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Disposes and clears the images of PictureBoxes whose names start with "pb" and are exactly
    ''' four characters long. It also blanks the cover URLs from index 1 upward, since index 0 is
    ''' always refilled when the next page loads.
    ''' </summary>
    Private Sub ClearAlternateCovers(ByVal mp As MoviePosters)
        Dim pb As System.Windows.Forms.PictureBox

        For Each c As System.Windows.Forms.Control In mp.Controls
            If (TypeOf (c) Is System.Windows.Forms.PictureBox) Then
                pb = CType(c, System.Windows.Forms.PictureBox)
                If pb.Name.StartsWith("pb") AndAlso pb.Name.Length = 4 Then
                    If pb.Image IsNot Nothing Then
                        pb.Image.Dispose()
                    End If
                    pb.Image = Nothing
                End If
            End If
        Next

        For i As Integer = 1 To mp.covers.Length - 1
            mp.covers(i) = ""
        Next
    End Sub

    ''' <summary>
    ''' Replaces the cover with defaultCover through SaveMpdFieldToTags, shows the default image,
    ''' clears the size text and checks cbCover.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        SaveMpdFieldToTags(FieldNumber.Cover, defaultCover, True)
        pbCover.Image = defaultCover
        tbCoverSize.Text = ""
        cbCover.Checked = True
    End Sub

    ''' <summary>
    ''' Resizes covers through the resize dialog. It is refused while either global cover-resize
    ''' preference is on. With one selection, the dialog is prefilled with the current size.
    ''' </summary>
    Private Sub btnResize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResize.Click
        Dim rszCover As New resize
        Dim newSize As Size

        If prefResizeCoverByPercentage OrElse prefResizeCover Then
            LogError("You can not use the by item resize when the global resize is set.")
            Exit Sub
        End If

        If lvQueue.SelectedItems.Count = 0 Then Exit Sub
        If lvQueue.SelectedItems.Count = 1 Then
            rszCover.imgHeight = pbCover.Image.Height
            rszCover.imgWidth = pbCover.Image.Width
        End If

        If rszCover.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' The resize is applied to every item in the queue, not only the selected ones.
            For Each lvi As ListViewItem In lvQueue.Items
                newSize = ResizeMPDCover(CType(lvi.Tag, MP4Data), rszCover.resizeCoverByPercentage, rszCover.resizeCoverMaintainAspectRatio, rszCover.resizeCoverPercentage, rszCover.resizeCoverWidth, rszCover.resizeCoverHeight)
            Next
            ' With a single queue item, its tags are decoded again so the form shows the new
            ' cover. Otherwise the size text is cleared.
            If lvQueue.Items.Count = 1 Then
                DecodeMPD(CType(lvQueue.Items(0).Tag, MP4Data), False)
            Else
                tbCoverSize.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the item's cover from its stored bytes, or downloads it from CoverArtURL, then redraws
    ''' it at the requested size and stores the result back in mpd.Cover. Returns the new size. On
    ''' any failure it returns a Size whose Height is Integer.MaxValue and whose Width is 0.
    ''' </summary>
    Friend Function ResizeMPDCover(ByVal mpd As MP4Data, ByVal bypercentage As Boolean, ByVal maintainAspect As Boolean, ByVal percentage As Integer, ByVal covWidth As Integer, ByVal covHeight As Integer) As Size
        Dim cov As Bitmap
        Dim dst As Bitmap
        Dim gfx As Graphics
        Dim newHt As Integer
        Dim newSize As New Size
        Dim newWd As Integer
        newSize.Height = Integer.MaxValue

        ' Get the cover from the MPD
        If mpd.Cover Is Nothing Then
            If mpd.CoverArtURL <> "" Then
                cov = ByteArrayToBitmap(GetCoverArt(mpd.CoverArtURL))
            Else
                LogError("No cover art available")
                Return newSize
            End If
        Else
            cov = ByteArrayToBitmap(mpd.Cover)
        End If

        If cov Is Nothing Then
            Return newSize
        End If

        ' Get the target height and width
        If bypercentage Then
            newWd = CInt(cov.Width * percentage / 100)
            newHt = CInt(cov.Height * percentage / 100)
        ElseIf maintainAspect Then
            If covWidth > 0 Then
                newWd = covWidth
                newHt = CInt(cov.Height * (covWidth / cov.Width))
            ElseIf covHeight > 0 Then
                newHt = covHeight
                newWd = CInt(cov.Width * (covHeight / cov.Height))
            Else
                LogStatus("Don't know how I got here.")
            End If
        Else
            newWd = covWidth
            newHt = covHeight
        End If

        ' A zero dimension ends the resize. This happens when both sizes are 0 under
        ' maintainAspect, or when CInt rounds a tiny result down, such as 1% of 40, which is 0.4
        ' and becomes 0.
        If newWd = 0 OrElse newHt = 0 Then
            LogError("Don't know how I got here.")
            Return newSize
        End If

        ' Create the new cover
        dst = New Bitmap(newWd, newHt)
        gfx = Graphics.FromImage(dst)
        gfx.DrawImage(cov, 0, 0, dst.Width + 1, dst.Height + 1)
        gfx.Dispose()
        cov.Dispose()

        ' Make a copy so it is writable, then write it to the MPD
        cov = CType(dst.Clone(), Bitmap)
        mpd.Cover = BitmapToByteArray(cov)
        cov.Dispose()

        ' The size is read before dst is disposed.
        newSize = dst.Size
        dst.Dispose()
        Return newSize
    End Function

    Private Sub btnClearDisplay_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnClearDisplay.Click
        ClearDisplay(False)
    End Sub

    ''' <summary>
    ''' Clears the queue. If any item does not have ImageIndex 2, the user is asked once. Answering
    ''' No removes only the items with ImageIndex 2 and leaves the rest, with the results, chapters
    ''' and tab left unchanged.
    ''' </summary>
    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        Dim rslt As System.Windows.Forms.DialogResult
        Dim saveIt As Boolean = True

        For Each lvi As ListViewItem In lvQueue.Items
            If lvi.ImageIndex <> 2 Then
                rslt = MyMsgBox(My.Resources.LA_Strings.LA_String597, MsgBoxStyle.YesNo, "")
                If rslt = System.Windows.Forms.DialogResult.No Then
                    saveIt = False
                End If
                Exit For
            End If
        Next

        If saveIt Then
            lvQueue.Items.Clear()
            lvResults.Items.Clear()
            dgvChapters.Rows.Clear()

            tabControl.SelectedIndex = 0
        Else
            For Each lvi As ListViewItem In lvQueue.Items
                If lvi.ImageIndex = 2 Then
                    lvi.Remove()
                End If
            Next
        End If

        ClearDisplay(True)
        ' A single remaining item is selected automatically. An empty queue turns the file-open
        ' menus off through FileOpenMenus(False).
        If lvQueue.Items.Count = 1 Then
            lvQueue.Items(0).Selected = True
        ElseIf lvQueue.Items.Count = 0 Then
            FileOpenMenus(False)
        End If

        If lvQueue.Items.Count = 0 Then
            gbQueue.Text = "Queue"
        Else
            gbQueue.Text = "Queue (" & lvQueue.Items.Count & " items)"
        End If
    End Sub

    ''' <summary>
    ''' Always sets killSwitch. During auto-tag, it also stops the timer, restores noConfirms from
    ''' noConfirm, marks the state Completed and re-enables both lists and the auto-tag button.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        killSwitch = True
        If inAutoTag Then
            AutoTimer.Stop()
            inAutoTag = False
            tsbAutoTag.Enabled = True
            noConfirms = noConfirm
            btnCancel.Enabled = False

            autoTagState = atState.Completed
            lvQueue.Enabled = True
            lvResults.Enabled = True
        End If
    End Sub

    Private Sub btnSort_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSort.Click
        ' Sorts once in ascending order, then sets Sorting to None so items added later are not
        ' placed in sorted order automatically.
        lvQueue.Sorting = Windows.Forms.SortOrder.Ascending
        lvQueue.Sort()
        lvQueue.Sorting = Windows.Forms.SortOrder.None
    End Sub

End Class
