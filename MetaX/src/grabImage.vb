' On load, plays the MP4Data file in QTPlayer, steps forward justGrabStep seconds' worth of
' frames, copies that frame through the clipboard into mpd.Cover as bytes, and closes the form.
Imports QTOLibrary
Public Class grabImage
    Friend cover() As Byte
    Friend mpd As MP4Data
    Friend justGrabStep As Integer
    Private mv As QTOLibrary.QTMovie
    Private Sub grabImage_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If mpd IsNot Nothing AndAlso mpd.Filename IsNot Nothing Then
            QTPlayer.URL = mpd.Filename
            mv = QTPlayer.Movie
            If mv IsNot Nothing AndAlso justGrabStep * 1000 > mv.EndTime Then
                MsgBox("Offset is greater than length of video, no cover created.")
                Me.Close()
                Exit Sub
            End If
            If mv Is Nothing Then
                LogError(My.Resources.LA_Strings.LA_String409 & mpd.Filename)
                Exit Sub
            End If
            ' Converts seconds to frames: 10 s at 25 frames per second gives Step(250).
            justGrabStep = CSng(justGrabStep * mv.StaticFrameRate)


            mv.Step(justGrabStep)
            mv.Copy()
            Dim clip = My.Computer.Clipboard.GetImage()

            mpd.Cover = BitmapToByteArray(clip)

            Me.Close()
            Exit Sub

        End If
    End Sub


End Class
