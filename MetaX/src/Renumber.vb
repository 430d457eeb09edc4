''' <summary>
''' Asks for the episode number given to the first selected TV show; the others follow in order.
''' </summary>
Public Class Renumber

    Private Sub Renumber_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetFont(Me, formFont)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim n As Integer
        If Integer.TryParse(tbStartEpisode.Text, n) AndAlso n >= 0 Then
            DialogResult = DialogResult.OK
        Else
            MsgBox("The episode number must be a whole number.")
        End If
    End Sub

End Class
