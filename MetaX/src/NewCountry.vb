''' <summary>
''' Asks for the name and abbreviation of a country to add to the custom ratings.
''' </summary>
Public Class NewCountry

    Private Sub NewCountry_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetFont(Me, formFont)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If tbName.Text.Trim = "" OrElse tbAbbr.Text.Trim = "" Then
            MsgBox("Enter both the country and its abbreviation.")
        Else
            DialogResult = DialogResult.OK
        End If
    End Sub

End Class
