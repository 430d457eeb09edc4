' Makes two "use for all" check boxes mutually exclusive so at most one can be ticked; the form
' only applies its font on load.
Imports System.Windows.Forms
Public Class FileType

    Private Sub FileType_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        SetFont(Me, formFont)
    End Sub

    Private Sub cbUseForAllCurrent_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbUseForAllCurrent.CheckedChanged
        ' Unchecking the other box fires its handler, but with Checked false it changes nothing,
        ' so there is no loop.
        If cbUseForAllCurrent.Checked Then
            cbUseForAll.Checked = False
        End If
    End Sub

    Private Sub cbUseForAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbUseForAll.CheckedChanged
        If cbUseForAll.Checked Then
            cbUseForAllCurrent.Checked = False
        End If
    End Sub

End Class
