<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MoviePosters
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MoviePosters))
        Me.pb00 = New System.Windows.Forms.PictureBox()
        Me.lbl00 = New System.Windows.Forms.Label()
        Me.lbl01 = New System.Windows.Forms.Label()
        Me.pb01 = New System.Windows.Forms.PictureBox()
        Me.lbl10 = New System.Windows.Forms.Label()
        Me.pb10 = New System.Windows.Forms.PictureBox()
        Me.lbl11 = New System.Windows.Forms.Label()
        Me.pb11 = New System.Windows.Forms.PictureBox()
        Me.lbl20 = New System.Windows.Forms.Label()
        Me.pb20 = New System.Windows.Forms.PictureBox()
        Me.pb21 = New System.Windows.Forms.PictureBox()
        Me.pb22 = New System.Windows.Forms.PictureBox()
        Me.lbl12 = New System.Windows.Forms.Label()
        Me.pb12 = New System.Windows.Forms.PictureBox()
        Me.lbl02 = New System.Windows.Forms.Label()
        Me.pb02 = New System.Windows.Forms.PictureBox()
        Me.lbl21 = New System.Windows.Forms.Label()
        Me.lbl22 = New System.Windows.Forms.Label()
        Me.pb23 = New System.Windows.Forms.PictureBox()
        Me.pb03 = New System.Windows.Forms.PictureBox()
        Me.pb13 = New System.Windows.Forms.PictureBox()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnPrev = New System.Windows.Forms.Button()
        CType(Me.pb00, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb01, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb02, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb03, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb13, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pb00
        '
        resources.ApplyResources(Me.pb00, "pb00")
        Me.pb00.Name = "pb00"
        Me.pb00.TabStop = False
        '
        'lbl00
        '
        resources.ApplyResources(Me.lbl00, "lbl00")
        Me.lbl00.Name = "lbl00"
        '
        'lbl01
        '
        resources.ApplyResources(Me.lbl01, "lbl01")
        Me.lbl01.Name = "lbl01"
        '
        'pb01
        '
        resources.ApplyResources(Me.pb01, "pb01")
        Me.pb01.Name = "pb01"
        Me.pb01.TabStop = False
        '
        'lbl10
        '
        resources.ApplyResources(Me.lbl10, "lbl10")
        Me.lbl10.Name = "lbl10"
        '
        'pb10
        '
        resources.ApplyResources(Me.pb10, "pb10")
        Me.pb10.Name = "pb10"
        Me.pb10.TabStop = False
        '
        'lbl11
        '
        resources.ApplyResources(Me.lbl11, "lbl11")
        Me.lbl11.Name = "lbl11"
        '
        'pb11
        '
        resources.ApplyResources(Me.pb11, "pb11")
        Me.pb11.Name = "pb11"
        Me.pb11.TabStop = False
        '
        'lbl20
        '
        resources.ApplyResources(Me.lbl20, "lbl20")
        Me.lbl20.Name = "lbl20"
        '
        'pb20
        '
        resources.ApplyResources(Me.pb20, "pb20")
        Me.pb20.Name = "pb20"
        Me.pb20.TabStop = False
        '
        'pb21
        '
        resources.ApplyResources(Me.pb21, "pb21")
        Me.pb21.Name = "pb21"
        Me.pb21.TabStop = False
        '
        'pb22
        '
        resources.ApplyResources(Me.pb22, "pb22")
        Me.pb22.Name = "pb22"
        Me.pb22.TabStop = False
        '
        'lbl12
        '
        resources.ApplyResources(Me.lbl12, "lbl12")
        Me.lbl12.Name = "lbl12"
        '
        'pb12
        '
        resources.ApplyResources(Me.pb12, "pb12")
        Me.pb12.Name = "pb12"
        Me.pb12.TabStop = False
        '
        'lbl02
        '
        resources.ApplyResources(Me.lbl02, "lbl02")
        Me.lbl02.Name = "lbl02"
        '
        'pb02
        '
        resources.ApplyResources(Me.pb02, "pb02")
        Me.pb02.Name = "pb02"
        Me.pb02.TabStop = False
        '
        'lbl21
        '
        resources.ApplyResources(Me.lbl21, "lbl21")
        Me.lbl21.Name = "lbl21"
        '
        'lbl22
        '
        resources.ApplyResources(Me.lbl22, "lbl22")
        Me.lbl22.Name = "lbl22"
        '
        'pb23
        '
        resources.ApplyResources(Me.pb23, "pb23")
        Me.pb23.Name = "pb23"
        Me.pb23.TabStop = False
        '
        'pb03
        '
        resources.ApplyResources(Me.pb03, "pb03")
        Me.pb03.Name = "pb03"
        Me.pb03.TabStop = False
        '
        'pb13
        '
        resources.ApplyResources(Me.pb13, "pb13")
        Me.pb13.Name = "pb13"
        Me.pb13.TabStop = False
        '
        'HelpProvider1
        '
        resources.ApplyResources(Me.HelpProvider1, "HelpProvider1")
        '
        'btnNext
        '
        resources.ApplyResources(Me.btnNext, "btnNext")
        Me.btnNext.DialogResult = System.Windows.Forms.DialogResult.Retry
        Me.btnNext.Name = "btnNext"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'btnPrev
        '
        resources.ApplyResources(Me.btnPrev, "btnPrev")
        Me.btnPrev.DialogResult = System.Windows.Forms.DialogResult.No
        Me.btnPrev.Name = "btnPrev"
        Me.HelpProvider1.SetShowHelp(Me.btnPrev, CType(resources.GetObject("btnPrev.ShowHelp"), Boolean))
        Me.btnPrev.UseVisualStyleBackColor = True
        '
        'MoviePosters
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnPrev)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.pb03)
        Me.Controls.Add(Me.pb13)
        Me.Controls.Add(Me.pb23)
        Me.Controls.Add(Me.lbl22)
        Me.Controls.Add(Me.lbl21)
        Me.Controls.Add(Me.pb22)
        Me.Controls.Add(Me.lbl12)
        Me.Controls.Add(Me.pb12)
        Me.Controls.Add(Me.lbl02)
        Me.Controls.Add(Me.pb02)
        Me.Controls.Add(Me.pb21)
        Me.Controls.Add(Me.lbl20)
        Me.Controls.Add(Me.pb20)
        Me.Controls.Add(Me.lbl11)
        Me.Controls.Add(Me.pb11)
        Me.Controls.Add(Me.lbl10)
        Me.Controls.Add(Me.pb10)
        Me.Controls.Add(Me.lbl01)
        Me.Controls.Add(Me.pb01)
        Me.Controls.Add(Me.lbl00)
        Me.Controls.Add(Me.pb00)
        Me.HelpProvider1.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider1.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MoviePosters"
        Me.HelpProvider1.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ShowInTaskbar = False
        CType(Me.pb00, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb01, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb02, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb03, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb13, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pb00 As System.Windows.Forms.PictureBox
    Friend WithEvents lbl00 As System.Windows.Forms.Label
    Friend WithEvents lbl01 As System.Windows.Forms.Label
    Friend WithEvents pb01 As System.Windows.Forms.PictureBox
    Friend WithEvents lbl10 As System.Windows.Forms.Label
    Friend WithEvents pb10 As System.Windows.Forms.PictureBox
    Friend WithEvents lbl11 As System.Windows.Forms.Label
    Friend WithEvents pb11 As System.Windows.Forms.PictureBox
    Friend WithEvents lbl20 As System.Windows.Forms.Label
    Friend WithEvents pb20 As System.Windows.Forms.PictureBox
    Friend WithEvents pb21 As System.Windows.Forms.PictureBox
    Friend WithEvents pb22 As System.Windows.Forms.PictureBox
    Friend WithEvents lbl12 As System.Windows.Forms.Label
    Friend WithEvents pb12 As System.Windows.Forms.PictureBox
    Friend WithEvents lbl02 As System.Windows.Forms.Label
    Friend WithEvents pb02 As System.Windows.Forms.PictureBox
    Friend WithEvents lbl21 As System.Windows.Forms.Label
    Friend WithEvents lbl22 As System.Windows.Forms.Label
    Friend WithEvents pb23 As System.Windows.Forms.PictureBox
    Friend WithEvents pb03 As System.Windows.Forms.PictureBox
    Friend WithEvents pb13 As System.Windows.Forms.PictureBox
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnPrev As System.Windows.Forms.Button
End Class
