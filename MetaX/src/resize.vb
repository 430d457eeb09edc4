''' <summary>
''' Asks how the covers are resized: by percentage, or to a width and height (one of them when
''' the aspect ratio is kept). imgWidth and imgHeight, when set, show the current size.
''' </summary>
Public Class resize

    Friend imgHeight, imgWidth As Integer
    Friend resizeCoverByPercentage, resizeCoverMaintainAspectRatio As Boolean
    Friend resizeCoverPercentage, resizeCoverWidth, resizeCoverHeight As Integer

    Private Sub resize_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetFont(Me, formFont)
        If imgWidth > 0 Then lblCurrent.Text = "Current size: " & imgWidth & " x " & imgHeight
    End Sub

    Private Sub rbPercentage_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbPercentage.CheckedChanged
        nudPercentage.Enabled = rbPercentage.Checked
        tbWidth.Enabled = Not rbPercentage.Checked
        tbHeight.Enabled = Not rbPercentage.Checked
        cbAspect.Enabled = Not rbPercentage.Checked
    End Sub

    ''' <summary>
    ''' A blank size is 0. Without the aspect ratio both sizes are needed; with it the width wins
    ''' when both are given.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        resizeCoverByPercentage = rbPercentage.Checked
        resizeCoverPercentage = CInt(nudPercentage.Value)
        resizeCoverMaintainAspectRatio = cbAspect.Checked
        If Not resizeCoverByPercentage Then
            If Not Integer.TryParse("0" & tbWidth.Text.Trim, resizeCoverWidth) OrElse Not Integer.TryParse("0" & tbHeight.Text.Trim, resizeCoverHeight) _
                OrElse If(cbAspect.Checked, resizeCoverWidth + resizeCoverHeight = 0, resizeCoverWidth = 0 OrElse resizeCoverHeight = 0) Then
                MsgBox(If(cbAspect.Checked, "Enter a width or a height in pixels.", "Enter both width and height in pixels."))
                Exit Sub
            End If
        End If
        DialogResult = DialogResult.OK
    End Sub

End Class
