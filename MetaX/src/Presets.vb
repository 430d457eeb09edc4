Imports System.IO
''' <summary>
''' Lists the presets (DBPath\*.pst, filled in by the caller); Apply returns OK with the chosen one
''' in lbPresets. Save stores the tags the dialog was opened with as a new preset.
''' </summary>
Public Class Presets

    Private pst As MP4Data

    Friend Sub New(ByVal pst As MP4Data)
        InitializeComponent()
        Me.pst = pst
    End Sub

    Private Sub Presets_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetFont(Me, formFont)
    End Sub

    Private Sub lbPresets_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbPresets.DoubleClick
        If lbPresets.SelectedIndex <> -1 Then DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Writes every field with its check mark, so applying the preset copies the checked fields.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim ap As New AddPreset
        If ap.ShowDialog <> DialogResult.OK OrElse ap.tbPresetName.Text = "" Then Exit Sub
        Dim name As String = ap.tbPresetName.Text
        If name.IndexOfAny(Path.GetInvalidFileNameChars) <> -1 Then
            MsgBox(name & " is not a valid file name.")
            Exit Sub
        End If
        Try
            Using bw As New BinaryWriter(New FileStream(DBPath & name & ".pst", FileMode.Create))
                pst.Write(bw, True)
            End Using
            If Not lbPresets.Items.Contains(name) Then lbPresets.Items.Add(name)
            lbPresets.SelectedItem = name
        Catch ex As Exception
            LogError("Could not save preset " & name & ": " & ex.Message)
        End Try
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If lbPresets.SelectedIndex = -1 Then Exit Sub
        Dim name As String = CStr(lbPresets.SelectedItem)
        If MsgBox("Delete the preset " & name & "?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
        Try
            File.Delete(DBPath & name & ".pst")
            lbPresets.Items.Remove(name)
        Catch ex As Exception
            LogError("Could not delete preset " & name & ": " & ex.Message)
        End Try
    End Sub

End Class
