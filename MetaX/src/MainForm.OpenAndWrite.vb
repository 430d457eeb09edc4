Option Compare Text

Imports System.IO

Partial Public Class MainForm

    ''' <summary>
    ''' Queues the files; a folder among them adds the video files found below it. fileType is
    ''' the kind the new entries default to ("TV Show", "Movie", or "" for the preference). The
    ''' file menus are enabled once the queue holds anything.
    ''' </summary>
    Friend Sub OpenMovieFiles(ByVal files() As String, ByVal fileType As String)
        Dim al As New ArrayList

        If files Is Nothing Then Exit Sub
        For Each f As String In files
            If Directory.Exists(f) Then
                ProcessFolder(f, al)
            Else
                al.Add(f)
            End If
        Next
        AddFilesToLV(CType(al.ToArray(GetType(String)), String()), fileType)
        If lvQueue.Items.Count > 0 Then FileOpenMenus(True)
    End Sub

    ''' <summary>
    ''' Writes one queue entry through WriteMPD. The icon shows it in progress (1), then done (2);
    ''' a failed write puts it back to queued (0). The entry's text follows a renamed file, and a
    ''' written entry goes to the archive unless disableArchive is set.
    ''' </summary>
    Friend Function WriteSelectedEntry(ByVal lvi As ListViewItem) As Boolean
        Dim mpd As MP4Data = TryCast(lvi.Tag, MP4Data)

        If mpd Is Nothing Then Return False
        lvQueue.EnsureVisible(lvi.Index)
        lvi.ImageIndex = 1
        Application.DoEvents()
        If Not WriteMPD(mpd) Then
            lvi.ImageIndex = 0
            Return False
        End If
        If Not disableArchive Then AddArchive(mpd)
        lvi.Text = GetBaseName(mpd.Filename)
        lvi.ImageIndex = 2
        Return True
    End Function

End Class
