<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmArchive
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmArchive))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.dgvArchive = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRating = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Column5 = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LongDescription = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Director = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Producer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Screenwriter = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TVShow = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TVSeason = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TVEpisodeID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TVEpisode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TVNetwork = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Key = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmnuExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuClearArchive = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbSearch = New System.Windows.Forms.TextBox()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.cmbType = New System.Windows.Forms.ComboBox()
        Me.btnClear = New System.Windows.Forms.Button()
        CType(Me.dgvArchive, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgvArchive
        '
        resources.ApplyResources(Me.dgvArchive, "dgvArchive")
        Me.dgvArchive.AllowUserToAddRows = False
        Me.dgvArchive.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvArchive.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3, Me.colRating, Me.Column5, Me.Column6, Me.LongDescription, Me.Director, Me.Producer, Me.Screenwriter, Me.TVShow, Me.TVSeason, Me.TVEpisodeID, Me.TVEpisode, Me.TVNetwork, Me.Key})
        Me.dgvArchive.ContextMenuStrip = Me.ContextMenuStrip1
        Me.dgvArchive.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnF2
        Me.HelpProvider1.SetHelpKeyword(Me.dgvArchive, resources.GetString("dgvArchive.HelpKeyword"))
        Me.HelpProvider1.SetHelpNavigator(Me.dgvArchive, CType(resources.GetObject("dgvArchive.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider1.SetHelpString(Me.dgvArchive, resources.GetString("dgvArchive.HelpString"))
        Me.dgvArchive.MultiSelect = False
        Me.dgvArchive.Name = "dgvArchive"
        Me.dgvArchive.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        '
        'Column1
        '
        resources.ApplyResources(Me.Column1, "Column1")
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        '
        'Column2
        '
        resources.ApplyResources(Me.Column2, "Column2")
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        '
        'Column3
        '
        resources.ApplyResources(Me.Column3, "Column3")
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        '
        'colRating
        '
        resources.ApplyResources(Me.colRating, "colRating")
        Me.colRating.Items.AddRange(New Object() {"G", "PG", "PG-13", "R", "NC-17", "TV-MA", "TV-14", "TV-PG", "TV-G", "TV-Y", "TV-Y7", "Unrated"})
        Me.colRating.Name = "colRating"
        Me.colRating.ReadOnly = True
        Me.colRating.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colRating.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'Column5
        '
        resources.ApplyResources(Me.Column5, "Column5")
        Me.Column5.Items.AddRange(New Object() {"Action", "Action & Adventure", "Adventure", "Animation", "Children's", "Classics", "Comedy", "Crime", "Documentary", "Drama", "Family", "Historical", "Horror", "Independent", "Kids & Family", "Military & War", "Music", "Musicals", "Mystery", "Reality TV", "Romance", "Science Fiction", "Science Fiction & Fantasy", "Short Films", "Sports", "Thriller", "War", "Western"})
        Me.Column5.Name = "Column5"
        Me.Column5.ReadOnly = True
        Me.Column5.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Column5.Sorted = True
        Me.Column5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'Column6
        '
        resources.ApplyResources(Me.Column6, "Column6")
        Me.Column6.Name = "Column6"
        Me.Column6.ReadOnly = True
        '
        'LongDescription
        '
        resources.ApplyResources(Me.LongDescription, "LongDescription")
        Me.LongDescription.Name = "LongDescription"
        Me.LongDescription.ReadOnly = True
        '
        'Director
        '
        resources.ApplyResources(Me.Director, "Director")
        Me.Director.Name = "Director"
        Me.Director.ReadOnly = True
        '
        'Producer
        '
        resources.ApplyResources(Me.Producer, "Producer")
        Me.Producer.Name = "Producer"
        Me.Producer.ReadOnly = True
        '
        'Screenwriter
        '
        resources.ApplyResources(Me.Screenwriter, "Screenwriter")
        Me.Screenwriter.Name = "Screenwriter"
        Me.Screenwriter.ReadOnly = True
        '
        'TVShow
        '
        resources.ApplyResources(Me.TVShow, "TVShow")
        Me.TVShow.Name = "TVShow"
        Me.TVShow.ReadOnly = True
        '
        'TVSeason
        '
        DataGridViewCellStyle1.Format = "N0"
        DataGridViewCellStyle1.NullValue = Nothing
        Me.TVSeason.DefaultCellStyle = DataGridViewCellStyle1
        resources.ApplyResources(Me.TVSeason, "TVSeason")
        Me.TVSeason.Name = "TVSeason"
        Me.TVSeason.ReadOnly = True
        '
        'TVEpisodeID
        '
        resources.ApplyResources(Me.TVEpisodeID, "TVEpisodeID")
        Me.TVEpisodeID.Name = "TVEpisodeID"
        Me.TVEpisodeID.ReadOnly = True
        '
        'TVEpisode
        '
        resources.ApplyResources(Me.TVEpisode, "TVEpisode")
        Me.TVEpisode.Name = "TVEpisode"
        Me.TVEpisode.ReadOnly = True
        '
        'TVNetwork
        '
        resources.ApplyResources(Me.TVNetwork, "TVNetwork")
        Me.TVNetwork.Name = "TVNetwork"
        Me.TVNetwork.ReadOnly = True
        '
        'Key
        '
        resources.ApplyResources(Me.Key, "Key")
        Me.Key.Name = "Key"
        '
        'ContextMenuStrip1
        '
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        Me.HelpProvider1.SetHelpKeyword(Me.ContextMenuStrip1, resources.GetString("ContextMenuStrip1.HelpKeyword"))
        Me.HelpProvider1.SetHelpNavigator(Me.ContextMenuStrip1, CType(resources.GetObject("ContextMenuStrip1.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider1.SetHelpString(Me.ContextMenuStrip1, resources.GetString("ContextMenuStrip1.HelpString"))
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmnuExport, Me.cmnuImport, Me.cmnuDelete, Me.cmnuClearArchive})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        '
        'cmnuExport
        '
        resources.ApplyResources(Me.cmnuExport, "cmnuExport")
        Me.cmnuExport.Name = "cmnuExport"
        '
        'cmnuImport
        '
        resources.ApplyResources(Me.cmnuImport, "cmnuImport")
        Me.cmnuImport.Name = "cmnuImport"
        '
        'cmnuDelete
        '
        resources.ApplyResources(Me.cmnuDelete, "cmnuDelete")
        Me.cmnuDelete.Name = "cmnuDelete"
        '
        'cmnuClearArchive
        '
        resources.ApplyResources(Me.cmnuClearArchive, "cmnuClearArchive")
        Me.cmnuClearArchive.Name = "cmnuClearArchive"
        '
        'HelpProvider1
        '
        resources.ApplyResources(Me.HelpProvider1, "HelpProvider1")
        '
        'btnSearch
        '
        resources.ApplyResources(Me.btnSearch, "btnSearch")
        Me.HelpProvider1.SetHelpKeyword(Me.btnSearch, resources.GetString("btnSearch.HelpKeyword"))
        Me.HelpProvider1.SetHelpNavigator(Me.btnSearch, CType(resources.GetObject("btnSearch.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider1.SetHelpString(Me.btnSearch, resources.GetString("btnSearch.HelpString"))
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.HelpProvider1.SetHelpKeyword(Me.Label1, resources.GetString("Label1.HelpKeyword"))
        Me.HelpProvider1.SetHelpNavigator(Me.Label1, CType(resources.GetObject("Label1.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider1.SetHelpString(Me.Label1, resources.GetString("Label1.HelpString"))
        Me.Label1.Name = "Label1"
        '
        'tbSearch
        '
        resources.ApplyResources(Me.tbSearch, "tbSearch")
        Me.HelpProvider1.SetHelpKeyword(Me.tbSearch, resources.GetString("tbSearch.HelpKeyword"))
        Me.HelpProvider1.SetHelpNavigator(Me.tbSearch, CType(resources.GetObject("tbSearch.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider1.SetHelpString(Me.tbSearch, resources.GetString("tbSearch.HelpString"))
        Me.tbSearch.Name = "tbSearch"
        '
        'btnApply
        '
        resources.ApplyResources(Me.btnApply, "btnApply")
        Me.HelpProvider1.SetHelpKeyword(Me.btnApply, resources.GetString("btnApply.HelpKeyword"))
        Me.HelpProvider1.SetHelpNavigator(Me.btnApply, CType(resources.GetObject("btnApply.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider1.SetHelpString(Me.btnApply, resources.GetString("btnApply.HelpString"))
        Me.btnApply.Name = "btnApply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'cmbType
        '
        resources.ApplyResources(Me.cmbType, "cmbType")
        Me.cmbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbType.FormattingEnabled = True
        Me.HelpProvider1.SetHelpKeyword(Me.cmbType, resources.GetString("cmbType.HelpKeyword"))
        Me.HelpProvider1.SetHelpNavigator(Me.cmbType, CType(resources.GetObject("cmbType.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider1.SetHelpString(Me.cmbType, resources.GetString("cmbType.HelpString"))
        Me.cmbType.Items.AddRange(New Object() {resources.GetString("cmbType.Items"), resources.GetString("cmbType.Items1"), resources.GetString("cmbType.Items2")})
        Me.cmbType.Name = "cmbType"
        '
        'btnClear
        '
        resources.ApplyResources(Me.btnClear, "btnClear")
        Me.HelpProvider1.SetHelpKeyword(Me.btnClear, resources.GetString("btnClear.HelpKeyword"))
        Me.HelpProvider1.SetHelpNavigator(Me.btnClear, CType(resources.GetObject("btnClear.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider1.SetHelpString(Me.btnClear, resources.GetString("btnClear.HelpString"))
        Me.btnClear.Name = "btnClear"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'frmArchive
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.cmbType)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.tbSearch)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnSearch)
        Me.Controls.Add(Me.dgvArchive)
        Me.HelpProvider1.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider1.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.HelpProvider1.SetHelpString(Me, resources.GetString("$this.HelpString"))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmArchive"
        Me.HelpProvider1.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ShowInTaskbar = False
        CType(Me.dgvArchive, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvArchive As System.Windows.Forms.DataGridView
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmnuExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuClearArchive As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbSearch As System.Windows.Forms.TextBox
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents cmbType As System.Windows.Forms.ComboBox
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRating As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Column5 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Column6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LongDescription As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Director As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Producer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Screenwriter As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TVShow As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TVSeason As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TVEpisodeID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TVEpisode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TVNetwork As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Key As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
