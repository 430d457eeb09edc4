''' <summary>
''' Asks for the offset into each file at which a frame is grabbed for several files at once.
''' </summary>
Public Class JustGrabOffset

    Private Sub JustGrabOffset_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetFont(Me, formFont)
    End Sub

End Class
