<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MoviePlayer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MoviePlayer))
        Me.QTPlayer = New AxQTOControlLib.AxQTControl()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsbFR = New System.Windows.Forms.ToolStripButton()
        Me.tsbReverse = New System.Windows.Forms.ToolStripButton()
        Me.tsbStop = New System.Windows.Forms.ToolStripButton()
        Me.tsbPlay = New System.Windows.Forms.ToolStripButton()
        Me.tsbFF = New System.Windows.Forms.ToolStripButton()
        Me.btnGrabImage = New System.Windows.Forms.Button()
        Me.btnFaster = New System.Windows.Forms.Button()
        CType(Me.QTPlayer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'QTPlayer
        '
        resources.ApplyResources(Me.QTPlayer, "QTPlayer")
        Me.QTPlayer.Name = "QTPlayer"
        Me.QTPlayer.OcxState = CType(resources.GetObject("QTPlayer.OcxState"), System.Windows.Forms.AxHost.State)
        '
        'ToolStrip1
        '
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbFR, Me.tsbReverse, Me.tsbStop, Me.tsbPlay, Me.tsbFF})
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'tsbFR
        '
        Me.tsbFR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbFR, "tsbFR")
        Me.tsbFR.Name = "tsbFR"
        '
        'tsbReverse
        '
        Me.tsbReverse.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbReverse, "tsbReverse")
        Me.tsbReverse.Name = "tsbReverse"
        '
        'tsbStop
        '
        Me.tsbStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbStop, "tsbStop")
        Me.tsbStop.Name = "tsbStop"
        '
        'tsbPlay
        '
        Me.tsbPlay.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbPlay, "tsbPlay")
        Me.tsbPlay.Name = "tsbPlay"
        '
        'tsbFF
        '
        Me.tsbFF.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbFF, "tsbFF")
        Me.tsbFF.Name = "tsbFF"
        '
        'btnGrabImage
        '
        resources.ApplyResources(Me.btnGrabImage, "btnGrabImage")
        Me.btnGrabImage.Name = "btnGrabImage"
        Me.btnGrabImage.UseVisualStyleBackColor = True
        '
        'btnFaster
        '
        resources.ApplyResources(Me.btnFaster, "btnFaster")
        Me.btnFaster.Name = "btnFaster"
        Me.btnFaster.UseVisualStyleBackColor = True
        '
        'MoviePlayer
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnFaster)
        Me.Controls.Add(Me.btnGrabImage)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.QTPlayer)
        Me.Name = "MoviePlayer"
        Me.ShowInTaskbar = False
        CType(Me.QTPlayer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents QTPlayer As AxQTOControlLib.AxQTControl
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbFR As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbReverse As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPlay As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbFF As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnGrabImage As System.Windows.Forms.Button
    Friend WithEvents btnFaster As System.Windows.Forms.Button

End Class
