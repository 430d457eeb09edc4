''' <summary>
''' With no user name at start: says the copy is not registered, and Try again sets userName to
''' "Try Again", which the start code reads as a trial run. With donate or yearlyDonate set: asks
''' a registered user for a donation. It registers nothing.
''' </summary>
Public Class Unregistered

    Friend donate, yearlyDonate As Boolean

    Private Sub Unregistered_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetFont(Me, formFont)
        If donate OrElse yearlyDonate Then
            btnTry.Visible = False
            lblMessage.Text = If(yearlyDonate, "You have used MetaX for another year.", "Thank you for registering MetaX.") &
                "  If you find it useful, please consider a donation to support its development."
        End If
    End Sub

    Private Sub btnTry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTry.Click
        userName = "Try Again"
    End Sub

End Class
