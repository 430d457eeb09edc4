''' <summary>
''' Shows the lines the caller put into lbMessages (the status list or the log) in a larger window.
''' </summary>
Public Class StatusMessages

    Private Sub StatusMessages_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetFont(Me, formFont)
    End Sub

End Class
