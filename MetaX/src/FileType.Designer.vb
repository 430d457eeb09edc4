<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileType
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents rbtnMovie As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnNone As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnMusic As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnTV As System.Windows.Forms.RadioButton
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents cbUseForAll As System.Windows.Forms.CheckBox
    Friend WithEvents cbUseForAllCurrent As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FileType))
        Me.rbtnMovie = New System.Windows.Forms.RadioButton
        Me.rbtnNone = New System.Windows.Forms.RadioButton
        Me.rbtnMusic = New System.Windows.Forms.RadioButton
        Me.rbtnTV = New System.Windows.Forms.RadioButton
        Me.btnOK = New System.Windows.Forms.Button
        Me.cbUseForAll = New System.Windows.Forms.CheckBox
        Me.cbUseForAllCurrent = New System.Windows.Forms.CheckBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.rbtnHomeVideo = New System.Windows.Forms.RadioButton
        Me.SuspendLayout()
        '
        'rbtnMovie
        '
        resources.ApplyResources(Me.rbtnMovie, "rbtnMovie")
        Me.rbtnMovie.Name = "rbtnMovie"
        Me.rbtnMovie.TabStop = True
        Me.rbtnMovie.UseVisualStyleBackColor = True
        '
        'rbtnNone
        '
        resources.ApplyResources(Me.rbtnNone, "rbtnNone")
        Me.rbtnNone.Name = "rbtnNone"
        Me.rbtnNone.TabStop = True
        Me.rbtnNone.UseVisualStyleBackColor = True
        '
        'rbtnMusic
        '
        resources.ApplyResources(Me.rbtnMusic, "rbtnMusic")
        Me.rbtnMusic.Name = "rbtnMusic"
        Me.rbtnMusic.TabStop = True
        Me.rbtnMusic.UseVisualStyleBackColor = True
        '
        'rbtnTV
        '
        resources.ApplyResources(Me.rbtnTV, "rbtnTV")
        Me.rbtnTV.Name = "rbtnTV"
        Me.rbtnTV.TabStop = True
        Me.rbtnTV.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'cbUseForAll
        '
        resources.ApplyResources(Me.cbUseForAll, "cbUseForAll")
        Me.cbUseForAll.Name = "cbUseForAll"
        Me.cbUseForAll.UseVisualStyleBackColor = True
        '
        'cbUseForAllCurrent
        '
        resources.ApplyResources(Me.cbUseForAllCurrent, "cbUseForAllCurrent")
        Me.cbUseForAllCurrent.Checked = True
        Me.cbUseForAllCurrent.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbUseForAllCurrent.Name = "cbUseForAllCurrent"
        Me.cbUseForAllCurrent.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'rbtnHomeVideo
        '
        resources.ApplyResources(Me.rbtnHomeVideo, "rbtnHomeVideo")
        Me.rbtnHomeVideo.Name = "rbtnHomeVideo"
        Me.rbtnHomeVideo.TabStop = True
        Me.rbtnHomeVideo.UseVisualStyleBackColor = True
        '
        'FileType
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.rbtnHomeVideo)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.cbUseForAllCurrent)
        Me.Controls.Add(Me.cbUseForAll)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.rbtnTV)
        Me.Controls.Add(Me.rbtnMusic)
        Me.Controls.Add(Me.rbtnNone)
        Me.Controls.Add(Me.rbtnMovie)
        Me.Name = "FileType"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents rbtnHomeVideo As System.Windows.Forms.RadioButton
End Class
