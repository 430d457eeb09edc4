<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class resize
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
        Me.lblCurrent = New System.Windows.Forms.Label()
        Me.rbPercentage = New System.Windows.Forms.RadioButton()
        Me.nudPercentage = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.rbSize = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tbWidth = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbHeight = New System.Windows.Forms.TextBox()
        Me.cbAspect = New System.Windows.Forms.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblCurrent
        '
        Me.lblCurrent.AutoSize = True
        Me.lblCurrent.Location = New System.Drawing.Point(12, 12)
        Me.lblCurrent.Name = "lblCurrent"
        Me.lblCurrent.Text = ""
        '
        'rbPercentage
        '
        Me.rbPercentage.AutoSize = True
        Me.rbPercentage.Location = New System.Drawing.Point(12, 37)
        Me.rbPercentage.Name = "rbPercentage"
        Me.rbPercentage.Text = "By percentage:"
        Me.rbPercentage.Checked = True
        Me.rbPercentage.TabIndex = 0
        '
        'nudPercentage
        '
        Me.nudPercentage.Location = New System.Drawing.Point(130, 35)
        Me.nudPercentage.Name = "nudPercentage"
        Me.nudPercentage.Size = New System.Drawing.Size(60, 20)
        Me.nudPercentage.TabIndex = 1
        Me.nudPercentage.Maximum = New Decimal(New Integer() {400, 0, 0, 0})
        Me.nudPercentage.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudPercentage.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(194, 37)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "%"
        '
        'rbSize
        '
        Me.rbSize.AutoSize = True
        Me.rbSize.Location = New System.Drawing.Point(12, 64)
        Me.rbSize.Name = "rbSize"
        Me.rbSize.Text = "To size:"
        Me.rbSize.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(30, 91)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Width:"
        '
        'tbWidth
        '
        Me.tbWidth.Location = New System.Drawing.Point(80, 88)
        Me.tbWidth.Name = "tbWidth"
        Me.tbWidth.Size = New System.Drawing.Size(60, 20)
        Me.tbWidth.TabIndex = 3
        Me.tbWidth.Enabled = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(150, 91)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Height:"
        '
        'tbHeight
        '
        Me.tbHeight.Location = New System.Drawing.Point(200, 88)
        Me.tbHeight.Name = "tbHeight"
        Me.tbHeight.Size = New System.Drawing.Size(60, 20)
        Me.tbHeight.TabIndex = 4
        Me.tbHeight.Enabled = False
        '
        'cbAspect
        '
        Me.cbAspect.AutoSize = True
        Me.cbAspect.Location = New System.Drawing.Point(30, 116)
        Me.cbAspect.Name = "cbAspect"
        Me.cbAspect.Text = "Maintain aspect ratio (width or height)"
        Me.cbAspect.Checked = True
        Me.cbAspect.Enabled = False
        Me.cbAspect.TabIndex = 5
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(132, 148)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 6
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(213, 148)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'resize
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(300, 183)
        Me.Controls.Add(Me.lblCurrent)
        Me.Controls.Add(Me.rbPercentage)
        Me.Controls.Add(Me.nudPercentage)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.rbSize)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tbWidth)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tbHeight)
        Me.Controls.Add(Me.cbAspect)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "resize"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Resize Cover"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblCurrent As System.Windows.Forms.Label
    Friend WithEvents rbPercentage As System.Windows.Forms.RadioButton
    Friend WithEvents nudPercentage As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rbSize As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbWidth As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tbHeight As System.Windows.Forms.TextBox
    Friend WithEvents cbAspect As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
