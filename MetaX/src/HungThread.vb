''' <summary>
''' Asks what to do about a write thread that has not finished: OK keeps waiting, Cancel goes on
''' without waiting, Abort ends the write. Closing the window counts as Cancel.
''' </summary>
Public Class HungThread

    Friend ReadOnly Property result As DialogResult
        Get
            Return DialogResult
        End Get
    End Property

    Private Sub HungThread_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetFont(Me, formFont)
    End Sub

End Class
