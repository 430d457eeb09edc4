' A dialog that plays the movie file of the single selected queue item in a QuickTime player
' control and lets the user grab a frame as cover art. On load it points the player at the item's
' filename and keeps the resulting movie in mv. Every playback handler returns early while mv is
' Nothing. The grab button passes the current frame through the clipboard into an EditCover
' dialog, and an accepted image is left in grabbedCover with DialogResult OK for the caller to
' read.
Imports System.Drawing
Imports QTOLibrary
Imports System.Windows.Forms


Public Class MoviePlayer
    Dim mv As QTMovie
    Dim rate As Single

    ''' <summary>
    ''' Set only when the cover edit dialog returns OK; otherwise it stays Nothing.
    ''' </summary>
    Friend grabbedCover As Image
    Private Sub MoviePlayer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        SetFont(Me, formFont)

        ' Needs exactly one selected item; with none or several, mv is never set and every button
        ' does nothing.
        If theForm.lvQueue.SelectedItems.Count <> 1 Then Return
        Dim mp4 As MP4Data = theForm.lvQueue.SelectedItems(0).Tag

        If mp4.Filename Is Nothing Then Return
        QTPlayer.URL = mp4.Filename

        mv = QTPlayer.Movie()
        If mv Is Nothing Then
            LogError(My.Resources.LA_Strings.LA_String409 & mp4.Filename)
            Return
        End If

        Dim size As QTPOINT = mv.Dimensions

        rate = mv.Rate()
    End Sub

    Private Sub MoviePlayer_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        QTPlayer.Dispose()
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub tsbFR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbFR.Click
        If mv Is Nothing Then Return
        Dim index As Integer
        index = mv.CurrentChapterIndex
        ' Stops at chapter 1, so the back button never requests an index of 0 or below.
        If index > 1 Then
            mv.GoToChapter(index - 1)
        End If
    End Sub
    Private Sub tsbReverse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbReverse.Click
        If mv Is Nothing Then Return
        mv.Reverse()
    End Sub

    Private Sub tsbStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbStop.Click
        If mv Is Nothing Then Return
        mv.Stop()
    End Sub

    Private Sub tsbPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbPlay.Click
        If mv Is Nothing Then Return
        mv.Play()
    End Sub

    Private Sub tsbFF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbFF.Click
        If mv Is Nothing Then Return
        Dim index As Integer
        index = mv.CurrentChapterIndex
        ' Advances only while the current index is below Chapters.Count, so at the last chapter
        ' the button does nothing.
        If index < mv.Chapters.Count Then
            mv.GoToChapter(index + 1)
        End If
    End Sub

    Private Sub btnGrabImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabImage.Click
        Dim mp4 As MP4Data
        Dim ifrmEdit As EditCover = New EditCover(True)

        If theForm.lvQueue.SelectedItems.Count <> 1 OrElse mv Is Nothing Then
            ifrmEdit.Dispose()
            Return
        End If

        mp4 = theForm.lvQueue.SelectedItems(0).Tag
        ' The frame copied here is read back from the clipboard on the next step.
        mv.Copy()

        ifrmEdit.SetImage(My.Computer.Clipboard.GetImage())

        If (ifrmEdit.ShowDialog()) = Windows.Forms.DialogResult.OK Then
            grabbedCover = ifrmEdit.origCover
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
        ifrmEdit.Dispose()

        ' The dialog closes whether or not the edit was accepted, and the caller sees OK only in
        ' the accepted case.
        Me.Close()
    End Sub

    Private Sub btnFaster_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFaster.Click
        If mv Is Nothing Then Return
        ' Each click doubles the playback rate, for example 1 to 2 to 4.
        mv.Rate *= 2
    End Sub
End Class
