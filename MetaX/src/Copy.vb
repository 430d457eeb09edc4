' Form that copies metadata from source video files onto same-named video files in a destination
' folder tree. Scan validates and remembers both folders, walks the source (recursing on request),
' and lists each source file that pairs with exactly one destination video. Copy then works
' through that list: it reads each source into the shared threadMPD with a reader chosen by source
' extension, points it at the destination file, and writes it with a writer chosen by destination
' extension. Scan must run first, because it sets srcDir and destDir and fills the list that Copy
' uses. Option Compare Text makes every string "=" and Select Case here case-insensitive.
Option Compare Text

Public Class Copy
    ''' <summary>
    ''' One source/destination pair; both directories end in "\" and both extensions keep their dot,
    ''' so directory + fileName + extension rebuilds each full path.
    ''' </summary>
    Public Structure fileData

        Public fileName As String
        Public srcExt As String
        Public destExt As String
        Public srcDir As String
        Public destDir As String

        ''' <summary>
        ''' The list box shows items through ToString, so each row shows the shared base name only.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.fileName
        End Function
    End Structure
    Dim files As New Collection
    ''' <summary>
    ''' Set by Scan with a trailing "\" and read by ProcessDir, ProcessFile and Copy.
    ''' </summary>
    Dim srcDir As String
    Dim destDir As String
    ''' <summary>
    ''' Set by the Cancel button and checked before each file in Copy.
    ''' </summary>
    Dim cancel As Boolean

    Private Sub Copy_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        SetFont(Me, formFont)

        Dim current As String


        ' An empty value means nothing was saved, so the designer text stays.
        current = GetSetting(sectionName, "CopySource")
        If Not (current = "") Then
            Me.tbSource.Text = current
        End If


        current = GetSetting(sectionName, "CopyDest")
        If Not (current = "") Then
            Me.tbDestination.Text = current
        End If


        ' Only a stored "True" changes the shared chapNoCopy flag; any other value leaves it
        ' unchanged.
        current = GetSetting(sectionName, "CopyNoChapters")
        If Not (current = "") Then
            If (current = "True") Then
                chapNoCopy = True
                LogStatus(My.Resources.LA_Strings.LA_String21)
            End If
        End If
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        cancel = True
    End Sub

    Private Sub btnCopy_Click(sender As System.Object, e As System.EventArgs) Handles btnCopy.Click
        cancel = False
        Me.btnCancel.Enabled = True

        ' An empty list means Scan has not run or found no pairs.
        If Me.lbItems.Items.Count = 0 Then
            LogStatus(My.Resources.LA_Strings.LA_String22)
            Exit Sub
        End If

        Dim mp4Error As Boolean
        Dim item As Copy.fileData

        For i = 0 To (Me.lbItems.Items.Count - 1)
            item = Me.lbItems.Items(i)
            Me.lbItems.SelectedIndex = i
            ' DoEvents lets a Cancel click be handled, so cancelling stops the loop before the
            ' next file and never in the middle of one.
            System.Windows.Forms.Application.DoEvents()

            If cancel Then
                Exit Sub
            End If
            'this is complex to avoid MP4V2 reading the Avi's and Div3 codec

            Dim ext As String = item.srcExt

            ' Because of Option Compare Text, ".MKV" also matches ".mkv" here.
            Select Case ext
                Case ".mkv"
                    threadMPD = ReadMKV(item.srcDir + item.fileName + item.srcExt, mp4Error)
                Case ".avi"
                    threadMPD = ReadAVI(item.srcDir + item.fileName + item.srcExt, mp4Error)
                Case ".wmv", ".asf"
                    threadMPD = ReadWMV(item.srcDir + item.fileName + item.srcExt, mp4Error)
                Case Else
                    threadMPD = ReadMP4(item.srcDir + item.fileName + item.srcExt, mp4Error)
            End Select


            ' A failed or empty read skips the item without a log entry.
            If (Not mp4Error) AndAlso (Not threadMPD Is Nothing) Then
                If (Me.cbShallow.Checked) Then
                    ' Shallow mode writes into the destination root; otherwise it uses the
                    ' directory of the target found during Scan.
                    threadMPD.Filename = destDir + item.fileName + item.destExt
                Else
                    threadMPD.Filename = item.destDir + item.fileName + item.destExt
                End If
                ' Every field is turned on so the writer copies all of them; chapters are then
                ' turned off again when the no-chapters setting is on.
                setAllToggles(threadMPD)
                If chapNoCopy Then
                    threadMPD.ChaptersToggle = False
                End If
                ' The writer follows the destination extension, not the source: a source "a.mkv"
                ' paired with "a.mp4" is read by ReadMKV and written by MP4V2Write(True).
                Dim ext2 As String = System.IO.Path.GetExtension(threadMPD.Filename)
                Select Case ext2
                    Case ".mkv"
                        MKVWrite(False)
                    Case ".avi"
                        AVIWrite(False)
                    Case ".wmv", ".asf"
                        WMVWrite(False)
                    Case Else
                        MP4V2Write(True)
                End Select
                ' threadStatus is left by the writer and decides which of two status messages is
                ' logged.
                If Not threadStatus Then
                    LogStatus(My.Resources.LA_Strings.LA_String23 + threadMPD.Filename)
                Else
                    LogStatus(threadMPD.Filename + My.Resources.LA_Strings.LA_String24)
                End If
            End If
        Next
        Me.btnCancel.Enabled = False
    End Sub

    Private Sub btnScan_Click(sender As System.Object, e As System.EventArgs) Handles btnScan.Click
        ' Both folders are needed before anything is checked on disk.
        If Me.tbDestination.Text = "" OrElse Me.tbSource.Text = "" Then
            MsgBox(My.Resources.LA_Strings.LA_String25)
            Exit Sub
        End If

        If (Not System.IO.Directory.Exists(Me.tbSource.Text)) Then
            LogStatus(My.Resources.LA_Strings.LA_String26 + Me.tbSource.Text + My.Resources.LA_Strings.LA_String27)
            Exit Sub
        End If

        If (Not System.IO.Directory.Exists(Me.tbDestination.Text)) Then
            LogStatus(My.Resources.LA_Strings.LA_String28 + Me.tbDestination.Text + My.Resources.LA_Strings.LA_String27)
            Exit Sub
        End If


        ' Paths are saved only after both directories exist, so invalid paths are never
        ' remembered.
        SaveSetting(sectionName, "CopySource", Me.tbSource.Text)
        SaveSetting(sectionName, "CopyDest", Me.tbDestination.Text)

        ' Both roots end in "\", so ProcessDir can compare them (Option Compare Text ignores case)
        ' and ProcessFile can strip the prefix. For example, "C:\Videos" becomes "C:\Videos\".
        If (Not (Me.tbSource.Text.Substring(Me.tbSource.Text.Length - 1, 1) = "\")) Then
            srcDir = Me.tbSource.Text + "\"
        Else
            srcDir = Me.tbSource.Text
        End If

        If (Not (Me.tbDestination.Text.Substring(Me.tbDestination.Text.Length - 1, 1) = "\")) Then
            destDir = Me.tbDestination.Text + "\"
        Else
            destDir = Me.tbDestination.Text
        End If

        ' The list is rebuilt from scratch on each scan, so pairs from an earlier scan are
        ' dropped.
        Me.lbItems.Items.Clear()
        ProcessDir(srcDir)
        LogStatus(Me.lbItems.Items.Count & My.Resources.LA_Strings.LA_String29)

    End Sub

    Private Sub btnSourceBrowse_Click(sender As System.Object, e As System.EventArgs) Handles btnSourceBrowse.Click
        Dim fbd As New FolderBrowserDialog
        Dim result As DialogResult = fbd.ShowDialog()

        ' A cancelled dialog leaves the text box unchanged.
        If (result = Windows.Forms.DialogResult.OK) Then
            Me.tbSource.Text = fbd.SelectedPath
        End If
    End Sub

    Private Sub btnDestBrowse_Click(sender As System.Object, e As System.EventArgs) Handles btnDestBrowse.Click
        Dim fbd As New FolderBrowserDialog
        Dim result As DialogResult = fbd.ShowDialog()

        If (result = Windows.Forms.DialogResult.OK) Then
            Me.tbDestination.Text = fbd.SelectedPath
        End If
    End Sub

    Private Sub ProcessDir(ByVal dirName As String)
        Dim file As String
        Dim files As ArrayList

        ' GetFiles already keeps only video extensions; the IsVideoFile check below repeats that
        ' filter.
        files = GetFiles(dirName)

        For Each file In files
            If (IsVideoFile(file)) Then
                ProcessFile(file)
            End If
        Next

        If Me.cbRecurse.Checked Then
            Dim subDirs As String()
            Try
                subDirs = System.IO.Directory.GetDirectories(dirName)
            Catch ex As Exception
                ' A failure here logs the error and stops recursion for this branch only; files
                ' already listed stay.
                LogError(dirName & " is not a valid directory name.")
                Exit Sub
            End Try
            For Each fn As String In subDirs
                ' Skips the destination folder when it lies inside the source tree, so destination
                ' files are not scanned as sources.
                If Not (fn.ToLower + "\" = Me.destDir) Then
                    ProcessDir(fn)
                End If
            Next
        End If
    End Sub

    Private Sub ProcessFile(ByVal fn As String)
        Dim loc As String
        ' GetDirectoryName gives "C:\" for a file in a drive root but no trailing "\" for other
        ' folders, so the slash is added only when it is missing.
        loc = System.IO.Path.GetDirectoryName(fn)
        If Not (loc.Substring(loc.Length - 1, 1) = "\") Then
            loc = loc + "\"
        End If

        Dim file As fileData

        Dim srcFileName As String = System.IO.Path.GetFileNameWithoutExtension(fn)

        ' All video files in the same folder with this base name are collected; Nothing means the
        ' folder could not be read.
        Dim files As String() = JustVideoFiles(SafeGetFiles(loc, srcFileName + ".*"))

        If (files Is Nothing) Then
            Exit Sub
        End If

        ' More than one match, such as "movie.mkv" and "movie.mp4", makes the source ambiguous, so
        ' the file is logged and skipped.
        If (files.Length > 1) Then
            LogStatus(My.Resources.LA_Strings.LA_String30 & srcFileName & My.Resources.LA_Strings.LA_String31)
            Exit Sub
        ElseIf (files.Length = 1) Then

            'verify dest file iis present
            If Me.cbShallow.Checked Then
                loc = Me.destDir
            Else
                ' Mirrors the source layout: with srcDir "C:\Videos\" and loc "C:\Videos\TV\", the
                ' remainder "TV\" gives destDir + "TV\". This relies on loc starting with srcDir,
                ' which holds because ProcessDir only descends from srcDir.
                loc = loc.Substring(Me.srcDir.Length)
                loc = Me.destDir + loc
            End If

            Dim targetDirectory As String = loc

            Dim targetFiles As String() = JustVideoFiles(SafeGetFiles(targetDirectory, srcFileName + My.Resources.LA_Strings.LA_String32))

            ' A source with no destination counterpart is logged and left out of the list.
            If (targetFiles Is Nothing) OrElse (targetFiles.Length = 0) Then
                LogStatus(My.Resources.LA_Strings.LA_String33 + fn)
                Exit Sub
            End If

            ' Several destination candidates are treated as ambiguous, the same way as several
            ' sources.
            If (targetFiles.Length > 1) Then
                LogStatus(My.Resources.LA_Strings.LA_String34 + fn + My.Resources.LA_Strings.LA_String35 + Me.tbDestination.Text + My.Resources.LA_Strings.LA_String36)
                Exit Sub
            End If

            file = New fileData()
            file.fileName = System.IO.Path.GetFileNameWithoutExtension(fn)
            file.srcExt = System.IO.Path.GetExtension(fn)
            file.destExt = System.IO.Path.GetExtension(targetFiles(0))
            ' Directories are rebuilt with a trailing "\" so Copy can join directory, name and
            ' extension directly.
            file.srcDir = System.IO.Path.GetDirectoryName(fn) + "\"
            file.destDir = System.IO.Path.GetDirectoryName(targetFiles(0)) + "\"

            Me.lbItems.Items.Add(file)
        End If

    End Sub

    ''' <summary>
    ''' Returns Nothing after logging when listing fails for any reason; every caller checks for
    ''' Nothing.
    ''' </summary>
    Private Function SafeGetFiles(ByVal dirName As String, ByVal filter As String) As String()
        Dim fn As String()
        Try
            fn = System.IO.Directory.GetFiles(dirName, filter)
        Catch ex As Exception
            LogError(dirName & " is not a valid directory name.")
            fn = Nothing
        End Try

        Return fn
    End Function

    ''' <summary>
    ''' Passes Nothing through as Nothing; otherwise it returns an array, possibly empty, holding
    ''' only the video files.
    ''' </summary>
    Private Function JustVideoFiles(ByVal files As String()) As String()
        Dim goodFiles As New ArrayList()

        If Not (files Is Nothing) Then
            For Each fn As String In files
                If (IsVideoFile(fn)) Then
                    goodFiles.Add(fn)
                End If
            Next
            Return goodFiles.ToArray(GetType(String))
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' The "*" filter lists every file in the folder; on a listing failure the result is an empty
    ''' list, never Nothing.
    ''' </summary>
    Private Function GetFiles(ByVal srcDir As String) As ArrayList
        Dim fns As New ArrayList
        Dim files As String() = SafeGetFiles(srcDir, "*")
        If (files Is Nothing) Then
            Return fns
        End If
        For Each fn As String In files
            If (IsVideoFile(System.IO.Path.GetExtension(fn))) Then
                fns.Add(fn)
            End If
        Next

        Return fns
    End Function

    ''' <summary>
    ''' Accepts a full path or a bare extension, since GetExtension(".mp4") returns ".mp4"; the
    ''' lowercased extension is then compared against the seven resource entries.
    ''' </summary>
    Private Function IsVideoFile(ByVal ext As String) As Boolean
        Dim videoextensions As String() = {My.Resources.LA_Strings.LA_String37, My.Resources.LA_Strings.LA_String38, My.Resources.LA_Strings.LA_String39, My.Resources.LA_Strings.LA_String40, My.Resources.LA_Strings.LA_String41, My.Resources.LA_Strings.LA_String42, My.Resources.LA_Strings.LA_String43}
        ext = System.IO.Path.GetExtension(ext).ToLower

        For Each item In videoextensions
            If item = ext Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Turning every toggle on makes the write that follows include each metadata field read from
    ''' the source.
    ''' </summary>
    Private Sub setAllToggles(ByVal mpd As MP4Data)
        mpd.ActorsToggle = True
        mpd.AdvisoryToggle = True
        mpd.AlbumToggle = True
        mpd.AlbumArtistToggle = True
        mpd.AlbumArtistToggle = True
        mpd.CastToggle = True
        mpd.CategoryToggle = True
        mpd.ChaptersToggle = True
        mpd.CNIDToggle = True
        mpd.CommentToggle = True
        mpd.CompilationToggle = True
        mpd.CopyrightToggle = True
        mpd.CoverToggle = True
        mpd.DirectorToggle = True
        mpd.DisksToggle = True
        mpd.EncodingToolToggle = True
        mpd.EncodedByToggle = True
        mpd.EpisodeURLToggle = True
        mpd.FeedURLToggle = True
        mpd.GaplessToggle = True
        mpd.GenreToggle = True
        mpd.GroupingToggle = True
        mpd.HDToggle = True
        mpd.KeywordToggle = True
        mpd.KindToggle = True
        mpd.LongDescriptionToggle = True
        mpd.MovieDateToggle = True
        mpd.PodcastToggle = True
        mpd.ProducerToggle = True
        mpd.RatingToggle = True
        mpd.ScreenWriterToggle = True
        mpd.ShortDescriptionToggle = True
        mpd.SortAlbumToggle = True
        mpd.SortAlbumArtistToggle = True
        mpd.SortArtistToggle = True
        mpd.SortNameToggle = True
        mpd.SortShowToggle = True
        mpd.StudioToggle = True
        mpd.TitleToggle = True
        mpd.TVEpisodeIDToggle = True
        mpd.TVEpisodeToggle = True
        mpd.TVNetworkToggle = True
        mpd.TVSeasonToggle = True
        mpd.TVShowToggle = True
        mpd.TVSeriesDescriptionToggle = True
        mpd.TracksToggle = True
        mpd.TVEpisodeIDToggle = True
    End Sub

    ''' <summary>
    ''' Copies the status lines into a dialog for easier reading; Using disposes the dialog after it
    ''' closes.
    ''' </summary>
    Private Sub lbStatus_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lbStatus.MouseDoubleClick
        Using dlg As New StatusMessages
            Dim msg As String

            For Each msg In Me.lbStatus.Items
                dlg.lbMessages.Items.Add(msg)
            Next
            dlg.ShowDialog()
        End Using
    End Sub

    Private Sub LogStatus(ByVal s As String)
        Me.lbStatus.Items.Add(s)
        ' Selecting the newest entry scrolls the list so the latest message stays visible.
        Me.lbStatus.SelectedIndex = Me.lbStatus.Items.Count - 1
    End Sub
End Class
