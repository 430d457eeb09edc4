''' <summary>
''' Shows the program name and version in the About window when it loads.
''' </summary>
Public Class HelpAbout

    Private Sub HelpAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Text = "About " & PgmDisplayName
        lblName.Text = PgmDisplayName
        ' The minor number is zero-padded to two digits, so 2 and 5 display "Version 2.05".
        lblVersion.Text = String.Format("Version {0}.{1:00}", MajVersion, MinVersion)
    End Sub

End Class
