''' <summary>
''' Asks for one line of text: a preset name, a folder path or an expression, as the caller's
''' caption and Label1 say.
''' </summary>
Public Class AddPreset

    Private Sub AddPreset_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetFont(Me, formFont)
    End Sub

End Class
