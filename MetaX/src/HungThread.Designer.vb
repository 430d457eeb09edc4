<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HungThread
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tbWarning = New System.Windows.Forms.TextBox()
        Me.btnWait = New System.Windows.Forms.Button()
        Me.btnDontWait = New System.Windows.Forms.Button()
        Me.btnAbort = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'tbWarning
        '
        Me.tbWarning.Location = New System.Drawing.Point(12, 12)
        Me.tbWarning.Multiline = True
        Me.tbWarning.Name = "tbWarning"
        Me.tbWarning.ReadOnly = True
        Me.tbWarning.Size = New System.Drawing.Size(400, 90)
        Me.tbWarning.TabStop = False
        '
        'btnWait
        '
        Me.btnWait.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnWait.Location = New System.Drawing.Point(12, 114)
        Me.btnWait.Name = "btnWait"
        Me.btnWait.Size = New System.Drawing.Size(128, 23)
        Me.btnWait.TabIndex = 0
        Me.btnWait.Text = "Keep waiting"
        Me.btnWait.UseVisualStyleBackColor = True
        '
        'btnDontWait
        '
        Me.btnDontWait.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnDontWait.Location = New System.Drawing.Point(148, 114)
        Me.btnDontWait.Name = "btnDontWait"
        Me.btnDontWait.Size = New System.Drawing.Size(128, 23)
        Me.btnDontWait.TabIndex = 1
        Me.btnDontWait.Text = "Continue without waiting"
        Me.btnDontWait.UseVisualStyleBackColor = True
        '
        'btnAbort
        '
        Me.btnAbort.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.btnAbort.Location = New System.Drawing.Point(284, 114)
        Me.btnAbort.Name = "btnAbort"
        Me.btnAbort.Size = New System.Drawing.Size(128, 23)
        Me.btnAbort.TabIndex = 2
        Me.btnAbort.Text = "Abort the write"
        Me.btnAbort.UseVisualStyleBackColor = True
        '
        'HungThread
        '
        Me.AcceptButton = Me.btnWait
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(424, 149)
        Me.Controls.Add(Me.tbWarning)
        Me.Controls.Add(Me.btnWait)
        Me.Controls.Add(Me.btnDontWait)
        Me.Controls.Add(Me.btnAbort)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "HungThread"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Write Not Finished"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbWarning As System.Windows.Forms.TextBox
    Friend WithEvents btnWait As System.Windows.Forms.Button
    Friend WithEvents btnDontWait As System.Windows.Forms.Button
    Friend WithEvents btnAbort As System.Windows.Forms.Button
End Class
