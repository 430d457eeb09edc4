<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class grabImage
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(grabImage))
        Me.QTPlayer = New AxQTOControlLib.AxQTControl()
        CType(Me.QTPlayer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'QTPlayer
        '
        Me.QTPlayer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.QTPlayer.Enabled = True
        Me.QTPlayer.Location = New System.Drawing.Point(53, 27)
        Me.QTPlayer.Name = "QTPlayer"
        Me.QTPlayer.OcxState = CType(resources.GetObject("QTPlayer.OcxState"), System.Windows.Forms.AxHost.State)
        Me.QTPlayer.Size = New System.Drawing.Size(208, 194)
        Me.QTPlayer.TabIndex = 2
        '
        'grabImage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 261)
        Me.Controls.Add(Me.QTPlayer)
        Me.Name = "grabImage"
        Me.Text = "grabImage"
        CType(Me.QTPlayer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents QTPlayer As AxQTOControlLib.AxQTControl
End Class
