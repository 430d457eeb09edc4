<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Copy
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Copy))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbSource = New System.Windows.Forms.TextBox()
        Me.tbDestination = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lbItems = New System.Windows.Forms.ListBox()
        Me.btnScan = New System.Windows.Forms.Button()
        Me.btnCopy = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lbStatus = New System.Windows.Forms.ListBox()
        Me.cbRecurse = New System.Windows.Forms.CheckBox()
        Me.cbShallow = New System.Windows.Forms.CheckBox()
        Me.btnDestBrowse = New System.Windows.Forms.Button()
        Me.btnSourceBrowse = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'tbSource
        '
        resources.ApplyResources(Me.tbSource, "tbSource")
        Me.tbSource.Name = "tbSource"
        '
        'tbDestination
        '
        resources.ApplyResources(Me.tbDestination, "tbDestination")
        Me.tbDestination.Name = "tbDestination"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'lbItems
        '
        resources.ApplyResources(Me.lbItems, "lbItems")
        Me.lbItems.FormattingEnabled = True
        Me.lbItems.Name = "lbItems"
        '
        'btnScan
        '
        resources.ApplyResources(Me.btnScan, "btnScan")
        Me.btnScan.Name = "btnScan"
        Me.btnScan.UseVisualStyleBackColor = True
        '
        'btnCopy
        '
        resources.ApplyResources(Me.btnCopy, "btnCopy")
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lbStatus
        '
        resources.ApplyResources(Me.lbStatus, "lbStatus")
        Me.lbStatus.FormattingEnabled = True
        Me.lbStatus.Name = "lbStatus"
        '
        'cbRecurse
        '
        resources.ApplyResources(Me.cbRecurse, "cbRecurse")
        Me.cbRecurse.Name = "cbRecurse"
        Me.cbRecurse.UseVisualStyleBackColor = True
        '
        'cbShallow
        '
        resources.ApplyResources(Me.cbShallow, "cbShallow")
        Me.cbShallow.Name = "cbShallow"
        Me.cbShallow.UseVisualStyleBackColor = True
        '
        'btnDestBrowse
        '
        resources.ApplyResources(Me.btnDestBrowse, "btnDestBrowse")
        Me.btnDestBrowse.Name = "btnDestBrowse"
        Me.btnDestBrowse.UseVisualStyleBackColor = True
        '
        'btnSourceBrowse
        '
        resources.ApplyResources(Me.btnSourceBrowse, "btnSourceBrowse")
        Me.btnSourceBrowse.Name = "btnSourceBrowse"
        Me.btnSourceBrowse.UseVisualStyleBackColor = True
        '
        'Copy
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.btnSourceBrowse)
        Me.Controls.Add(Me.btnDestBrowse)
        Me.Controls.Add(Me.cbShallow)
        Me.Controls.Add(Me.cbRecurse)
        Me.Controls.Add(Me.lbStatus)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnCopy)
        Me.Controls.Add(Me.btnScan)
        Me.Controls.Add(Me.lbItems)
        Me.Controls.Add(Me.tbDestination)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tbSource)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Copy"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbSource As System.Windows.Forms.TextBox
    Friend WithEvents tbDestination As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lbItems As System.Windows.Forms.ListBox
    Friend WithEvents btnScan As System.Windows.Forms.Button
    Friend WithEvents btnCopy As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lbStatus As System.Windows.Forms.ListBox
    Friend WithEvents cbRecurse As System.Windows.Forms.CheckBox
    Friend WithEvents cbShallow As System.Windows.Forms.CheckBox
    Friend WithEvents btnDestBrowse As System.Windows.Forms.Button
    Friend WithEvents btnSourceBrowse As System.Windows.Forms.Button
End Class
