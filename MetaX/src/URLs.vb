''' <summary>
''' Lets one entry of lbURLs be picked; the caller fills the list and reads SelectedItem on OK.
''' </summary>
Public Class URLs

    Private Sub URLs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetFont(Me, formFont)
    End Sub

    Private Sub lbURLs_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbURLs.DoubleClick
        If lbURLs.SelectedIndex <> -1 Then DialogResult = DialogResult.OK
    End Sub

End Class
