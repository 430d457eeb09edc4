''' <summary>
''' Splits a chapter in two: origdur is the length of the first part, newdur the rest of the
''' chapter's duration, which becomes the new chapter after it.
''' </summary>
Public Class Splitter

    Friend origdur, newdur As TimeSpan
    Private duration As TimeSpan

    Public Sub New(ByVal start As TimeSpan, ByVal duration As TimeSpan)
        InitializeComponent()
        Me.duration = duration
        lblChapter.Text = "The chapter starts at " & start.ToString & " and lasts " & duration.ToString & "."
        tbFirst.Text = TimeSpan.FromSeconds(Math.Floor(duration.TotalSeconds / 2)).ToString
    End Sub

    Private Sub Splitter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetFont(Me, formFont)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If TimeSpan.TryParse(tbFirst.Text, origdur) AndAlso origdur > TimeSpan.Zero AndAlso origdur < duration Then
            newdur = duration - origdur
            DialogResult = DialogResult.OK
        Else
            MsgBox("Enter a length (h:mm:ss) between 0:00:00 and " & duration.ToString & ".")
        End If
    End Sub

End Class
