Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.tsbOpen = New System.Windows.Forms.ToolStripButton()
        Me.tsbCopy = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbArchive = New System.Windows.Forms.ToolStripButton()
        Me.tsbPresets = New System.Windows.Forms.ToolStripButton()
        Me.tsbGrabber = New System.Windows.Forms.ToolStripButton()
        Me.tsbIMDBBrowser = New System.Windows.Forms.ToolStripButton()
        Me.tsbToggle = New System.Windows.Forms.ToolStripButton()
        Me.tsbWrite = New System.Windows.Forms.ToolStripButton()
        Me.tsbAutoTag = New System.Windows.Forms.ToolStripButton()
        Me.tsbWatch = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbPreferences = New System.Windows.Forms.ToolStripButton()
        Me.tsbHelp = New System.Windows.Forms.ToolStripButton()
        Me.gbSearch = New System.Windows.Forms.GroupBox()
        Me.btnLanguage = New System.Windows.Forms.Button()
        Me.cmbCountry = New System.Windows.Forms.ComboBox()
        Me.btnSearchGo = New System.Windows.Forms.Button()
        Me.tbMovieName = New System.Windows.Forms.TextBox()
        Me.gbResults = New System.Windows.Forms.GroupBox()
        Me.lvResults = New System.Windows.Forms.ListView()
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.gbMain = New System.Windows.Forms.GroupBox()
        Me.tabControl = New System.Windows.Forms.TabControl()
        Me.tabInfo = New System.Windows.Forms.TabPage()
        Me.btnClearDisplay = New System.Windows.Forms.Button()
        Me.srStars = New StarRateControl.StarRate()
        Me.cbStars = New MetaX.ImageCheckbox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.btnAlternateCovers = New System.Windows.Forms.Button()
        Me.btnSaveCoverAsFile = New System.Windows.Forms.Button()
        Me.btnEditGenres = New System.Windows.Forms.Button()
        Me.btnResize = New System.Windows.Forms.Button()
        Me.lbGenre = New System.Windows.Forms.ListBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.btnOpenArt = New System.Windows.Forms.Button()
        Me.cmbRating = New System.Windows.Forms.ComboBox()
        Me.tbShortDescription = New System.Windows.Forms.RichTextBox()
        Me.ContextMenuStrip3 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmnuShortDescCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuShortDescPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.cbShortDescription = New MetaX.ImageCheckbox()
        Me.lShortDescription = New System.Windows.Forms.Label()
        Me.tbLongDescription = New System.Windows.Forms.RichTextBox()
        Me.ContextMenuStrip4 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmnuLongDescCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuLongDescPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.cbLongDescription = New MetaX.ImageCheckbox()
        Me.cbCover = New MetaX.ImageCheckbox()
        Me.cbGenre = New MetaX.ImageCheckbox()
        Me.cbRating = New MetaX.ImageCheckbox()
        Me.cbDate = New MetaX.ImageCheckbox()
        Me.cbActors = New MetaX.ImageCheckbox()
        Me.cbTitle = New MetaX.ImageCheckbox()
        Me.lLongDescription = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tbDate = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbActors = New System.Windows.Forms.TextBox()
        Me.tbTitle = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbCoverSize = New System.Windows.Forms.TextBox()
        Me.btnEnlarge = New System.Windows.Forms.Button()
        Me.pbCover = New System.Windows.Forms.PictureBox()
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuCopyCover = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuEnlarge = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuCoverDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuSelectFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.tabVideo = New System.Windows.Forms.TabPage()
        Me.cbAlbumArtist = New MetaX.ImageCheckbox()
        Me.tbAlbumArtist = New System.Windows.Forms.TextBox()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.tbAlbum = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.cmbHD = New System.Windows.Forms.ComboBox()
        Me.tbCopyright = New System.Windows.Forms.TextBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.cmbKind = New System.Windows.Forms.ComboBox()
        Me.tbStudio = New System.Windows.Forms.TextBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.cbAired = New System.Windows.Forms.CheckBox()
        Me.cbSeriesDescription = New MetaX.ImageCheckbox()
        Me.tbSeriesDescription = New System.Windows.Forms.TextBox()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.cbTVNetwork = New MetaX.ImageCheckbox()
        Me.tbTVNetwork = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.cbEpisode = New MetaX.ImageCheckbox()
        Me.tbEpisode = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.cbEpisodeID = New MetaX.ImageCheckbox()
        Me.tbEpisodeID = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.cbSeason = New MetaX.ImageCheckbox()
        Me.tbSeason = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cbShow = New MetaX.ImageCheckbox()
        Me.tbShow = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.tbScreenWriter = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.tbCast = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.tbProducer = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.tbDirector = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cbAlbum = New MetaX.ImageCheckbox()
        Me.cbCopyright = New MetaX.ImageCheckbox()
        Me.cbHD = New MetaX.ImageCheckbox()
        Me.cbStudio = New MetaX.ImageCheckbox()
        Me.cbKind = New MetaX.ImageCheckbox()
        Me.cbScreenWriter = New MetaX.ImageCheckbox()
        Me.cbCast = New MetaX.ImageCheckbox()
        Me.cbProducer = New MetaX.ImageCheckbox()
        Me.cbDirector = New MetaX.ImageCheckbox()
        Me.tabAdvanced = New System.Windows.Forms.TabPage()
        Me.cbIMDBID = New MetaX.ImageCheckbox()
        Me.tbIMDBID = New System.Windows.Forms.TextBox()
        Me.lblIMDBID = New System.Windows.Forms.Label()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.cbEncodedBy = New MetaX.ImageCheckbox()
        Me.tbEncodedBy = New System.Windows.Forms.TextBox()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.cbCNID = New MetaX.ImageCheckbox()
        Me.tbCNID = New System.Windows.Forms.TextBox()
        Me.lblCategory = New System.Windows.Forms.Label()
        Me.cbCompilation = New MetaX.ImageCheckbox()
        Me.cbGapless = New MetaX.ImageCheckbox()
        Me.tbDiskEnd = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.cbDisk = New MetaX.ImageCheckbox()
        Me.tbDiskStart = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.tbTrackEnd = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.cbTrack = New MetaX.ImageCheckbox()
        Me.tbTrackStart = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.cbEncoding = New MetaX.ImageCheckbox()
        Me.tbEncoding = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.cmbCompilation = New System.Windows.Forms.ComboBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.cmbGapless = New System.Windows.Forms.ComboBox()
        Me.cbComment = New MetaX.ImageCheckbox()
        Me.tbComment = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.cbGrouping = New MetaX.ImageCheckbox()
        Me.tbGrouping = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.cbPodcast = New MetaX.ImageCheckbox()
        Me.cbAdvisory = New MetaX.ImageCheckbox()
        Me.cbEpisodeURL = New MetaX.ImageCheckbox()
        Me.tbEpisodeURL = New System.Windows.Forms.TextBox()
        Me.cbKeyword = New MetaX.ImageCheckbox()
        Me.tbKeyword = New System.Windows.Forms.TextBox()
        Me.cbCategory = New MetaX.ImageCheckbox()
        Me.tbCategory = New System.Windows.Forms.TextBox()
        Me.cbFeedURL = New MetaX.ImageCheckbox()
        Me.tbFeedURL = New System.Windows.Forms.TextBox()
        Me.cmbPodcast = New System.Windows.Forms.ComboBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.cmbAdvisory = New System.Windows.Forms.ComboBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.tabSorting = New System.Windows.Forms.TabPage()
        Me.cbTagSortArtist = New MetaX.ImageCheckbox()
        Me.tbTagSortArtist = New System.Windows.Forms.TextBox()
        Me.tbTagSortAlbumArtist = New System.Windows.Forms.TextBox()
        Me.tbTagSortAlbum = New System.Windows.Forms.TextBox()
        Me.tbTagSortShow = New System.Windows.Forms.TextBox()
        Me.tbTagSortName = New System.Windows.Forms.TextBox()
        Me.tbTagArtist = New System.Windows.Forms.TextBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.tbTagAlbumArtist = New System.Windows.Forms.TextBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.tbTagAlbum = New System.Windows.Forms.TextBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.tbTagShow = New System.Windows.Forms.TextBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.tbTagName = New System.Windows.Forms.TextBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.cbTagSortAlbumArtist = New MetaX.ImageCheckbox()
        Me.cbTagSortAlbum = New MetaX.ImageCheckbox()
        Me.cbTagSortShow = New MetaX.ImageCheckbox()
        Me.cbTagSortName = New MetaX.ImageCheckbox()
        Me.TabChapters = New System.Windows.Forms.TabPage()
        Me.btnCG = New System.Windows.Forms.Button()
        Me.btnMetaX = New System.Windows.Forms.Button()
        Me.btnChapterExport = New System.Windows.Forms.Button()
        Me.btnOGG = New System.Windows.Forms.Button()
        Me.btnChapEvenLen = New System.Windows.Forms.Button()
        Me.tbChapFixedLen = New System.Windows.Forms.TextBox()
        Me.btnChapFixedLen = New System.Windows.Forms.Button()
        Me.btnChapTitles = New System.Windows.Forms.Button()
        Me.btnChapterXML = New System.Windows.Forms.Button()
        Me.btnChapterDB = New System.Windows.Forms.Button()
        Me.btnChapDelete = New System.Windows.Forms.Button()
        Me.dgvChapters = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnChapReset = New System.Windows.Forms.Button()
        Me.btnChapMerge = New System.Windows.Forms.Button()
        Me.btnChapSplit = New System.Windows.Forms.Button()
        Me.cbChapters = New MetaX.ImageCheckbox()
        Me.gbQueue = New System.Windows.Forms.GroupBox()
        Me.cmnuWriteQ = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmnuDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuStatus = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuQueued = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuDone = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuRename = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuImportNFO = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuImportXML = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuImportProfile = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuImportvsMeta = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuImportJPGs = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnuRenumber = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnSort = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.lvQueue = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lStatus = New System.Windows.Forms.Label()
        Me.hpMain = New System.Windows.Forms.HelpProvider()
        Me.lbStatus = New System.Windows.Forms.ListBox()
        Me.accesibleMenuStrip = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToggleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WriteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PreferencesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AutoTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ni = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.MainToolStrip.SuspendLayout()
        Me.gbSearch.SuspendLayout()
        Me.gbResults.SuspendLayout()
        Me.gbMain.SuspendLayout()
        Me.tabControl.SuspendLayout()
        Me.tabInfo.SuspendLayout()
        Me.ContextMenuStrip3.SuspendLayout()
        Me.ContextMenuStrip4.SuspendLayout()
        CType(Me.pbCover, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.tabVideo.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.tabAdvanced.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabSorting.SuspendLayout()
        Me.TabChapters.SuspendLayout()
        CType(Me.dgvChapters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbQueue.SuspendLayout()
        Me.cmnuWriteQ.SuspendLayout()
        Me.accesibleMenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainToolStrip
        '
        Me.MainToolStrip.ImageScalingSize = New System.Drawing.Size(64, 64)
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbOpen, Me.tsbCopy, Me.ToolStripSeparator1, Me.tsbArchive, Me.tsbPresets, Me.tsbGrabber, Me.tsbIMDBBrowser, Me.tsbToggle, Me.tsbWrite, Me.tsbAutoTag, Me.tsbWatch, Me.ToolStripSeparator2, Me.tsbPreferences, Me.tsbHelp})
        resources.ApplyResources(Me.MainToolStrip, "MainToolStrip")
        Me.MainToolStrip.Name = "MainToolStrip"
        Me.hpMain.SetShowHelp(Me.MainToolStrip, CType(resources.GetObject("MainToolStrip.ShowHelp"), Boolean))
        '
        'tsbOpen
        '
        Me.tsbOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbOpen, "tsbOpen")
        Me.tsbOpen.Margin = New System.Windows.Forms.Padding(0, 1, 10, 2)
        Me.tsbOpen.Name = "tsbOpen"
        '
        'tsbCopy
        '
        Me.tsbCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbCopy, "tsbCopy")
        Me.tsbCopy.Name = "tsbCopy"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'tsbArchive
        '
        Me.tsbArchive.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbArchive, "tsbArchive")
        Me.tsbArchive.Margin = New System.Windows.Forms.Padding(0, 1, 15, 2)
        Me.tsbArchive.Name = "tsbArchive"
        '
        'tsbPresets
        '
        Me.tsbPresets.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbPresets, "tsbPresets")
        Me.tsbPresets.Margin = New System.Windows.Forms.Padding(5, 1, 15, 2)
        Me.tsbPresets.Name = "tsbPresets"
        '
        'tsbGrabber
        '
        Me.tsbGrabber.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbGrabber, "tsbGrabber")
        Me.tsbGrabber.Margin = New System.Windows.Forms.Padding(0, 1, 15, 2)
        Me.tsbGrabber.Name = "tsbGrabber"
        '
        'tsbIMDBBrowser
        '
        Me.tsbIMDBBrowser.BackColor = System.Drawing.SystemColors.Control
        Me.tsbIMDBBrowser.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbIMDBBrowser, "tsbIMDBBrowser")
        Me.tsbIMDBBrowser.Margin = New System.Windows.Forms.Padding(0, 1, 15, 2)
        Me.tsbIMDBBrowser.Name = "tsbIMDBBrowser"
        '
        'tsbToggle
        '
        Me.tsbToggle.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbToggle, "tsbToggle")
        Me.tsbToggle.Margin = New System.Windows.Forms.Padding(0, 1, 15, 2)
        Me.tsbToggle.Name = "tsbToggle"
        '
        'tsbWrite
        '
        Me.tsbWrite.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbWrite, "tsbWrite")
        Me.tsbWrite.Margin = New System.Windows.Forms.Padding(0, 1, 15, 2)
        Me.tsbWrite.Name = "tsbWrite"
        '
        'tsbAutoTag
        '
        Me.tsbAutoTag.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbAutoTag, "tsbAutoTag")
        Me.tsbAutoTag.Name = "tsbAutoTag"
        '
        'tsbWatch
        '
        Me.tsbWatch.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbWatch, "tsbWatch")
        Me.tsbWatch.Name = "tsbWatch"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'tsbPreferences
        '
        Me.tsbPreferences.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbPreferences, "tsbPreferences")
        Me.tsbPreferences.Margin = New System.Windows.Forms.Padding(5, 1, 15, 2)
        Me.tsbPreferences.Name = "tsbPreferences"
        '
        'tsbHelp
        '
        Me.tsbHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbHelp, "tsbHelp")
        Me.tsbHelp.Name = "tsbHelp"
        '
        'gbSearch
        '
        Me.gbSearch.Controls.Add(Me.btnLanguage)
        Me.gbSearch.Controls.Add(Me.cmbCountry)
        Me.gbSearch.Controls.Add(Me.btnSearchGo)
        Me.gbSearch.Controls.Add(Me.tbMovieName)
        resources.ApplyResources(Me.gbSearch, "gbSearch")
        Me.gbSearch.Name = "gbSearch"
        Me.hpMain.SetShowHelp(Me.gbSearch, CType(resources.GetObject("gbSearch.ShowHelp"), Boolean))
        Me.gbSearch.TabStop = False
        '
        'btnLanguage
        '
        resources.ApplyResources(Me.btnLanguage, "btnLanguage")
        Me.btnLanguage.Name = "btnLanguage"
        Me.hpMain.SetShowHelp(Me.btnLanguage, CType(resources.GetObject("btnLanguage.ShowHelp"), Boolean))
        Me.btnLanguage.UseVisualStyleBackColor = True
        '
        'cmbCountry
        '
        Me.cmbCountry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCountry.FormattingEnabled = True
        resources.ApplyResources(Me.cmbCountry, "cmbCountry")
        Me.cmbCountry.Name = "cmbCountry"
        Me.hpMain.SetShowHelp(Me.cmbCountry, CType(resources.GetObject("cmbCountry.ShowHelp"), Boolean))
        '
        'btnSearchGo
        '
        resources.ApplyResources(Me.btnSearchGo, "btnSearchGo")
        Me.btnSearchGo.Name = "btnSearchGo"
        Me.hpMain.SetShowHelp(Me.btnSearchGo, CType(resources.GetObject("btnSearchGo.ShowHelp"), Boolean))
        Me.btnSearchGo.UseVisualStyleBackColor = True
        '
        'tbMovieName
        '
        Me.hpMain.SetHelpKeyword(Me.tbMovieName, resources.GetString("tbMovieName.HelpKeyword"))
        Me.hpMain.SetHelpNavigator(Me.tbMovieName, CType(resources.GetObject("tbMovieName.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        resources.ApplyResources(Me.tbMovieName, "tbMovieName")
        Me.tbMovieName.Name = "tbMovieName"
        Me.hpMain.SetShowHelp(Me.tbMovieName, CType(resources.GetObject("tbMovieName.ShowHelp"), Boolean))
        '
        'gbResults
        '
        resources.ApplyResources(Me.gbResults, "gbResults")
        Me.gbResults.Controls.Add(Me.lvResults)
        Me.gbResults.Name = "gbResults"
        Me.hpMain.SetShowHelp(Me.gbResults, CType(resources.GetObject("gbResults.ShowHelp"), Boolean))
        Me.gbResults.TabStop = False
        '
        'lvResults
        '
        resources.ApplyResources(Me.lvResults, "lvResults")
        Me.lvResults.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader2})
        Me.lvResults.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.hpMain.SetHelpKeyword(Me.lvResults, resources.GetString("lvResults.HelpKeyword"))
        Me.hpMain.SetHelpNavigator(Me.lvResults, CType(resources.GetObject("lvResults.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.hpMain.SetHelpString(Me.lvResults, resources.GetString("lvResults.HelpString"))
        Me.lvResults.Items.AddRange(New System.Windows.Forms.ListViewItem() {CType(resources.GetObject("lvResults.Items"), System.Windows.Forms.ListViewItem)})
        Me.lvResults.MultiSelect = False
        Me.lvResults.Name = "lvResults"
        Me.hpMain.SetShowHelp(Me.lvResults, CType(resources.GetObject("lvResults.ShowHelp"), Boolean))
        Me.lvResults.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvResults.UseCompatibleStateImageBehavior = False
        Me.lvResults.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'gbMain
        '
        resources.ApplyResources(Me.gbMain, "gbMain")
        Me.gbMain.Controls.Add(Me.tabControl)
        Me.gbMain.Name = "gbMain"
        Me.hpMain.SetShowHelp(Me.gbMain, CType(resources.GetObject("gbMain.ShowHelp"), Boolean))
        Me.gbMain.TabStop = False
        '
        'tabControl
        '
        resources.ApplyResources(Me.tabControl, "tabControl")
        Me.tabControl.Controls.Add(Me.tabInfo)
        Me.tabControl.Controls.Add(Me.tabVideo)
        Me.tabControl.Controls.Add(Me.tabAdvanced)
        Me.tabControl.Controls.Add(Me.tabSorting)
        Me.tabControl.Controls.Add(Me.TabChapters)
        Me.hpMain.SetHelpKeyword(Me.tabControl, resources.GetString("tabControl.HelpKeyword"))
        Me.hpMain.SetHelpNavigator(Me.tabControl, CType(resources.GetObject("tabControl.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.tabControl.Name = "tabControl"
        Me.tabControl.SelectedIndex = 0
        Me.hpMain.SetShowHelp(Me.tabControl, CType(resources.GetObject("tabControl.ShowHelp"), Boolean))
        '
        'tabInfo
        '
        Me.tabInfo.BackColor = System.Drawing.Color.Gainsboro
        Me.tabInfo.Controls.Add(Me.btnClearDisplay)
        Me.tabInfo.Controls.Add(Me.srStars)
        Me.tabInfo.Controls.Add(Me.cbStars)
        Me.tabInfo.Controls.Add(Me.Label47)
        Me.tabInfo.Controls.Add(Me.btnAlternateCovers)
        Me.tabInfo.Controls.Add(Me.btnSaveCoverAsFile)
        Me.tabInfo.Controls.Add(Me.btnEditGenres)
        Me.tabInfo.Controls.Add(Me.btnResize)
        Me.tabInfo.Controls.Add(Me.lbGenre)
        Me.tabInfo.Controls.Add(Me.Label22)
        Me.tabInfo.Controls.Add(Me.btnOpenArt)
        Me.tabInfo.Controls.Add(Me.cmbRating)
        Me.tabInfo.Controls.Add(Me.tbShortDescription)
        Me.tabInfo.Controls.Add(Me.cbShortDescription)
        Me.tabInfo.Controls.Add(Me.lShortDescription)
        Me.tabInfo.Controls.Add(Me.tbLongDescription)
        Me.tabInfo.Controls.Add(Me.btnDelete)
        Me.tabInfo.Controls.Add(Me.cbLongDescription)
        Me.tabInfo.Controls.Add(Me.cbCover)
        Me.tabInfo.Controls.Add(Me.cbGenre)
        Me.tabInfo.Controls.Add(Me.cbRating)
        Me.tabInfo.Controls.Add(Me.cbDate)
        Me.tabInfo.Controls.Add(Me.cbActors)
        Me.tabInfo.Controls.Add(Me.cbTitle)
        Me.tabInfo.Controls.Add(Me.lLongDescription)
        Me.tabInfo.Controls.Add(Me.Label5)
        Me.tabInfo.Controls.Add(Me.Label4)
        Me.tabInfo.Controls.Add(Me.tbDate)
        Me.tabInfo.Controls.Add(Me.Label3)
        Me.tabInfo.Controls.Add(Me.tbActors)
        Me.tabInfo.Controls.Add(Me.tbTitle)
        Me.tabInfo.Controls.Add(Me.Label2)
        Me.tabInfo.Controls.Add(Me.Label1)
        Me.tabInfo.Controls.Add(Me.tbCoverSize)
        Me.tabInfo.Controls.Add(Me.btnEnlarge)
        Me.tabInfo.Controls.Add(Me.pbCover)
        Me.hpMain.SetHelpKeyword(Me.tabInfo, resources.GetString("tabInfo.HelpKeyword"))
        Me.hpMain.SetHelpNavigator(Me.tabInfo, CType(resources.GetObject("tabInfo.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        resources.ApplyResources(Me.tabInfo, "tabInfo")
        Me.tabInfo.Name = "tabInfo"
        Me.hpMain.SetShowHelp(Me.tabInfo, CType(resources.GetObject("tabInfo.ShowHelp"), Boolean))
        '
        'btnClearDisplay
        '
        resources.ApplyResources(Me.btnClearDisplay, "btnClearDisplay")
        Me.btnClearDisplay.Name = "btnClearDisplay"
        Me.hpMain.SetShowHelp(Me.btnClearDisplay, CType(resources.GetObject("btnClearDisplay.ShowHelp"), Boolean))
        Me.btnClearDisplay.UseVisualStyleBackColor = True
        '
        'srStars
        '
        Me.srStars.DisplayOnly = False
        resources.ApplyResources(Me.srStars, "srStars")
        Me.srStars.Name = "srStars"
        Me.hpMain.SetShowHelp(Me.srStars, CType(resources.GetObject("srStars.ShowHelp"), Boolean))
        Me.srStars.StarCount = 5
        Me.srStars.StarGold = Nothing
        Me.srStars.StarGray = Nothing
        Me.srStars.StarHeight = 25
        Me.srStars.StarWidth = 25
        Me.srStars.Value = 0
        '
        'cbStars
        '
        resources.ApplyResources(Me.cbStars, "cbStars")
        Me.cbStars.Name = "cbStars"
        Me.hpMain.SetShowHelp(Me.cbStars, CType(resources.GetObject("cbStars.ShowHelp"), Boolean))
        Me.cbStars.UseVisualStyleBackColor = True
        '
        'Label47
        '
        resources.ApplyResources(Me.Label47, "Label47")
        Me.Label47.Name = "Label47"
        Me.hpMain.SetShowHelp(Me.Label47, CType(resources.GetObject("Label47.ShowHelp"), Boolean))
        '
        'btnAlternateCovers
        '
        resources.ApplyResources(Me.btnAlternateCovers, "btnAlternateCovers")
        Me.btnAlternateCovers.Name = "btnAlternateCovers"
        Me.hpMain.SetShowHelp(Me.btnAlternateCovers, CType(resources.GetObject("btnAlternateCovers.ShowHelp"), Boolean))
        Me.btnAlternateCovers.UseVisualStyleBackColor = True
        '
        'btnSaveCoverAsFile
        '
        resources.ApplyResources(Me.btnSaveCoverAsFile, "btnSaveCoverAsFile")
        Me.btnSaveCoverAsFile.Name = "btnSaveCoverAsFile"
        Me.hpMain.SetShowHelp(Me.btnSaveCoverAsFile, CType(resources.GetObject("btnSaveCoverAsFile.ShowHelp"), Boolean))
        Me.btnSaveCoverAsFile.UseVisualStyleBackColor = True
        '
        'btnEditGenres
        '
        resources.ApplyResources(Me.btnEditGenres, "btnEditGenres")
        Me.btnEditGenres.Name = "btnEditGenres"
        Me.hpMain.SetShowHelp(Me.btnEditGenres, CType(resources.GetObject("btnEditGenres.ShowHelp"), Boolean))
        Me.btnEditGenres.UseVisualStyleBackColor = True
        '
        'btnResize
        '
        resources.ApplyResources(Me.btnResize, "btnResize")
        Me.btnResize.Name = "btnResize"
        Me.hpMain.SetShowHelp(Me.btnResize, CType(resources.GetObject("btnResize.ShowHelp"), Boolean))
        Me.btnResize.UseVisualStyleBackColor = True
        '
        'lbGenre
        '
        Me.lbGenre.FormattingEnabled = True
        resources.ApplyResources(Me.lbGenre, "lbGenre")
        Me.lbGenre.Name = "lbGenre"
        Me.lbGenre.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.hpMain.SetShowHelp(Me.lbGenre, CType(resources.GetObject("lbGenre.ShowHelp"), Boolean))
        Me.lbGenre.Sorted = True
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.Name = "Label22"
        Me.hpMain.SetShowHelp(Me.Label22, CType(resources.GetObject("Label22.ShowHelp"), Boolean))
        '
        'btnOpenArt
        '
        resources.ApplyResources(Me.btnOpenArt, "btnOpenArt")
        Me.btnOpenArt.Name = "btnOpenArt"
        Me.hpMain.SetShowHelp(Me.btnOpenArt, CType(resources.GetObject("btnOpenArt.ShowHelp"), Boolean))
        Me.btnOpenArt.UseVisualStyleBackColor = True
        '
        'cmbRating
        '
        Me.cmbRating.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbRating, "cmbRating")
        Me.cmbRating.FormattingEnabled = True
        Me.cmbRating.Name = "cmbRating"
        Me.hpMain.SetShowHelp(Me.cmbRating, CType(resources.GetObject("cmbRating.ShowHelp"), Boolean))
        '
        'tbShortDescription
        '
        Me.tbShortDescription.ContextMenuStrip = Me.ContextMenuStrip3
        Me.tbShortDescription.EnableAutoDragDrop = True
        resources.ApplyResources(Me.tbShortDescription, "tbShortDescription")
        Me.tbShortDescription.Name = "tbShortDescription"
        Me.hpMain.SetShowHelp(Me.tbShortDescription, CType(resources.GetObject("tbShortDescription.ShowHelp"), Boolean))
        '
        'ContextMenuStrip3
        '
        Me.ContextMenuStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmnuShortDescCopy, Me.cmnuShortDescPaste})
        Me.ContextMenuStrip3.Name = "ContextMenuStrip3"
        Me.hpMain.SetShowHelp(Me.ContextMenuStrip3, CType(resources.GetObject("ContextMenuStrip3.ShowHelp"), Boolean))
        resources.ApplyResources(Me.ContextMenuStrip3, "ContextMenuStrip3")
        '
        'cmnuShortDescCopy
        '
        Me.cmnuShortDescCopy.Name = "cmnuShortDescCopy"
        resources.ApplyResources(Me.cmnuShortDescCopy, "cmnuShortDescCopy")
        '
        'cmnuShortDescPaste
        '
        Me.cmnuShortDescPaste.Name = "cmnuShortDescPaste"
        resources.ApplyResources(Me.cmnuShortDescPaste, "cmnuShortDescPaste")
        '
        'cbShortDescription
        '
        resources.ApplyResources(Me.cbShortDescription, "cbShortDescription")
        Me.cbShortDescription.Name = "cbShortDescription"
        Me.hpMain.SetShowHelp(Me.cbShortDescription, CType(resources.GetObject("cbShortDescription.ShowHelp"), Boolean))
        Me.cbShortDescription.UseVisualStyleBackColor = True
        '
        'lShortDescription
        '
        resources.ApplyResources(Me.lShortDescription, "lShortDescription")
        Me.lShortDescription.Name = "lShortDescription"
        Me.hpMain.SetShowHelp(Me.lShortDescription, CType(resources.GetObject("lShortDescription.ShowHelp"), Boolean))
        '
        'tbLongDescription
        '
        resources.ApplyResources(Me.tbLongDescription, "tbLongDescription")
        Me.tbLongDescription.ContextMenuStrip = Me.ContextMenuStrip4
        Me.tbLongDescription.EnableAutoDragDrop = True
        Me.tbLongDescription.Name = "tbLongDescription"
        Me.hpMain.SetShowHelp(Me.tbLongDescription, CType(resources.GetObject("tbLongDescription.ShowHelp"), Boolean))
        '
        'ContextMenuStrip4
        '
        Me.ContextMenuStrip4.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmnuLongDescCopy, Me.cmnuLongDescPaste})
        Me.ContextMenuStrip4.Name = "ContextMenuStrip4"
        Me.hpMain.SetShowHelp(Me.ContextMenuStrip4, CType(resources.GetObject("ContextMenuStrip4.ShowHelp"), Boolean))
        resources.ApplyResources(Me.ContextMenuStrip4, "ContextMenuStrip4")
        '
        'cmnuLongDescCopy
        '
        Me.cmnuLongDescCopy.Name = "cmnuLongDescCopy"
        resources.ApplyResources(Me.cmnuLongDescCopy, "cmnuLongDescCopy")
        '
        'cmnuLongDescPaste
        '
        Me.cmnuLongDescPaste.Name = "cmnuLongDescPaste"
        resources.ApplyResources(Me.cmnuLongDescPaste, "cmnuLongDescPaste")
        '
        'btnDelete
        '
        resources.ApplyResources(Me.btnDelete, "btnDelete")
        Me.btnDelete.Name = "btnDelete"
        Me.hpMain.SetShowHelp(Me.btnDelete, CType(resources.GetObject("btnDelete.ShowHelp"), Boolean))
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'cbLongDescription
        '
        resources.ApplyResources(Me.cbLongDescription, "cbLongDescription")
        Me.cbLongDescription.Name = "cbLongDescription"
        Me.hpMain.SetShowHelp(Me.cbLongDescription, CType(resources.GetObject("cbLongDescription.ShowHelp"), Boolean))
        Me.cbLongDescription.UseVisualStyleBackColor = True
        '
        'cbCover
        '
        resources.ApplyResources(Me.cbCover, "cbCover")
        Me.cbCover.Name = "cbCover"
        Me.hpMain.SetShowHelp(Me.cbCover, CType(resources.GetObject("cbCover.ShowHelp"), Boolean))
        Me.cbCover.UseVisualStyleBackColor = True
        '
        'cbGenre
        '
        resources.ApplyResources(Me.cbGenre, "cbGenre")
        Me.cbGenre.Name = "cbGenre"
        Me.hpMain.SetShowHelp(Me.cbGenre, CType(resources.GetObject("cbGenre.ShowHelp"), Boolean))
        Me.cbGenre.UseVisualStyleBackColor = True
        '
        'cbRating
        '
        resources.ApplyResources(Me.cbRating, "cbRating")
        Me.cbRating.Name = "cbRating"
        Me.hpMain.SetShowHelp(Me.cbRating, CType(resources.GetObject("cbRating.ShowHelp"), Boolean))
        Me.cbRating.UseVisualStyleBackColor = True
        '
        'cbDate
        '
        resources.ApplyResources(Me.cbDate, "cbDate")
        Me.cbDate.Name = "cbDate"
        Me.hpMain.SetShowHelp(Me.cbDate, CType(resources.GetObject("cbDate.ShowHelp"), Boolean))
        Me.cbDate.UseVisualStyleBackColor = True
        '
        'cbActors
        '
        resources.ApplyResources(Me.cbActors, "cbActors")
        Me.cbActors.Name = "cbActors"
        Me.hpMain.SetShowHelp(Me.cbActors, CType(resources.GetObject("cbActors.ShowHelp"), Boolean))
        Me.cbActors.UseVisualStyleBackColor = True
        '
        'cbTitle
        '
        resources.ApplyResources(Me.cbTitle, "cbTitle")
        Me.cbTitle.Name = "cbTitle"
        Me.hpMain.SetShowHelp(Me.cbTitle, CType(resources.GetObject("cbTitle.ShowHelp"), Boolean))
        Me.cbTitle.UseVisualStyleBackColor = True
        '
        'lLongDescription
        '
        resources.ApplyResources(Me.lLongDescription, "lLongDescription")
        Me.lLongDescription.Name = "lLongDescription"
        Me.hpMain.SetShowHelp(Me.lLongDescription, CType(resources.GetObject("lLongDescription.ShowHelp"), Boolean))
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        Me.hpMain.SetShowHelp(Me.Label5, CType(resources.GetObject("Label5.ShowHelp"), Boolean))
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        Me.hpMain.SetShowHelp(Me.Label4, CType(resources.GetObject("Label4.ShowHelp"), Boolean))
        '
        'tbDate
        '
        resources.ApplyResources(Me.tbDate, "tbDate")
        Me.tbDate.Name = "tbDate"
        Me.hpMain.SetShowHelp(Me.tbDate, CType(resources.GetObject("tbDate.ShowHelp"), Boolean))
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.hpMain.SetShowHelp(Me.Label3, CType(resources.GetObject("Label3.ShowHelp"), Boolean))
        '
        'tbActors
        '
        resources.ApplyResources(Me.tbActors, "tbActors")
        Me.tbActors.Name = "tbActors"
        Me.hpMain.SetShowHelp(Me.tbActors, CType(resources.GetObject("tbActors.ShowHelp"), Boolean))
        '
        'tbTitle
        '
        resources.ApplyResources(Me.tbTitle, "tbTitle")
        Me.tbTitle.Name = "tbTitle"
        Me.hpMain.SetShowHelp(Me.tbTitle, CType(resources.GetObject("tbTitle.ShowHelp"), Boolean))
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        Me.hpMain.SetShowHelp(Me.Label2, CType(resources.GetObject("Label2.ShowHelp"), Boolean))
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.hpMain.SetShowHelp(Me.Label1, CType(resources.GetObject("Label1.ShowHelp"), Boolean))
        '
        'tbCoverSize
        '
        resources.ApplyResources(Me.tbCoverSize, "tbCoverSize")
        Me.tbCoverSize.Name = "tbCoverSize"
        Me.tbCoverSize.ReadOnly = True
        Me.hpMain.SetShowHelp(Me.tbCoverSize, CType(resources.GetObject("tbCoverSize.ShowHelp"), Boolean))
        '
        'btnEnlarge
        '
        resources.ApplyResources(Me.btnEnlarge, "btnEnlarge")
        Me.btnEnlarge.Name = "btnEnlarge"
        Me.hpMain.SetShowHelp(Me.btnEnlarge, CType(resources.GetObject("btnEnlarge.ShowHelp"), Boolean))
        Me.btnEnlarge.UseVisualStyleBackColor = True
        '
        'pbCover
        '
        Me.pbCover.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pbCover.ContextMenuStrip = Me.ContextMenuStrip2
        resources.ApplyResources(Me.pbCover, "pbCover")
        Me.pbCover.Name = "pbCover"
        Me.hpMain.SetShowHelp(Me.pbCover, CType(resources.GetObject("pbCover.ShowHelp"), Boolean))
        Me.pbCover.TabStop = False
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCopyCover, Me.cmnuPaste, Me.cmnuEnlarge, Me.cmnuCoverDelete, Me.cmnuSelectFile})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
        Me.hpMain.SetShowHelp(Me.ContextMenuStrip2, CType(resources.GetObject("ContextMenuStrip2.ShowHelp"), Boolean))
        resources.ApplyResources(Me.ContextMenuStrip2, "ContextMenuStrip2")
        '
        'mnuCopyCover
        '
        Me.mnuCopyCover.Name = "mnuCopyCover"
        resources.ApplyResources(Me.mnuCopyCover, "mnuCopyCover")
        '
        'cmnuPaste
        '
        Me.cmnuPaste.Name = "cmnuPaste"
        resources.ApplyResources(Me.cmnuPaste, "cmnuPaste")
        '
        'cmnuEnlarge
        '
        Me.cmnuEnlarge.Name = "cmnuEnlarge"
        resources.ApplyResources(Me.cmnuEnlarge, "cmnuEnlarge")
        '
        'cmnuCoverDelete
        '
        Me.cmnuCoverDelete.Name = "cmnuCoverDelete"
        resources.ApplyResources(Me.cmnuCoverDelete, "cmnuCoverDelete")
        '
        'cmnuSelectFile
        '
        Me.cmnuSelectFile.Name = "cmnuSelectFile"
        resources.ApplyResources(Me.cmnuSelectFile, "cmnuSelectFile")
        '
        'tabVideo
        '
        Me.tabVideo.BackColor = System.Drawing.Color.Gainsboro
        Me.tabVideo.Controls.Add(Me.cbAlbumArtist)
        Me.tabVideo.Controls.Add(Me.tbAlbumArtist)
        Me.tabVideo.Controls.Add(Me.Label45)
        Me.tabVideo.Controls.Add(Me.tbAlbum)
        Me.tabVideo.Controls.Add(Me.Label24)
        Me.tabVideo.Controls.Add(Me.cmbHD)
        Me.tabVideo.Controls.Add(Me.tbCopyright)
        Me.tabVideo.Controls.Add(Me.Label44)
        Me.tabVideo.Controls.Add(Me.Label41)
        Me.tabVideo.Controls.Add(Me.cmbKind)
        Me.tabVideo.Controls.Add(Me.tbStudio)
        Me.tabVideo.Controls.Add(Me.Label43)
        Me.tabVideo.Controls.Add(Me.Label15)
        Me.tabVideo.Controls.Add(Me.GroupBox6)
        Me.tabVideo.Controls.Add(Me.tbScreenWriter)
        Me.tabVideo.Controls.Add(Me.Label9)
        Me.tabVideo.Controls.Add(Me.tbCast)
        Me.tabVideo.Controls.Add(Me.Label8)
        Me.tabVideo.Controls.Add(Me.tbProducer)
        Me.tabVideo.Controls.Add(Me.Label7)
        Me.tabVideo.Controls.Add(Me.tbDirector)
        Me.tabVideo.Controls.Add(Me.Label6)
        Me.tabVideo.Controls.Add(Me.cbAlbum)
        Me.tabVideo.Controls.Add(Me.cbCopyright)
        Me.tabVideo.Controls.Add(Me.cbHD)
        Me.tabVideo.Controls.Add(Me.cbStudio)
        Me.tabVideo.Controls.Add(Me.cbKind)
        Me.tabVideo.Controls.Add(Me.cbScreenWriter)
        Me.tabVideo.Controls.Add(Me.cbCast)
        Me.tabVideo.Controls.Add(Me.cbProducer)
        Me.tabVideo.Controls.Add(Me.cbDirector)
        resources.ApplyResources(Me.tabVideo, "tabVideo")
        Me.tabVideo.Name = "tabVideo"
        Me.hpMain.SetShowHelp(Me.tabVideo, CType(resources.GetObject("tabVideo.ShowHelp"), Boolean))
        '
        'cbAlbumArtist
        '
        resources.ApplyResources(Me.cbAlbumArtist, "cbAlbumArtist")
        Me.cbAlbumArtist.Name = "cbAlbumArtist"
        Me.hpMain.SetShowHelp(Me.cbAlbumArtist, CType(resources.GetObject("cbAlbumArtist.ShowHelp"), Boolean))
        Me.cbAlbumArtist.UseVisualStyleBackColor = True
        '
        'tbAlbumArtist
        '
        resources.ApplyResources(Me.tbAlbumArtist, "tbAlbumArtist")
        Me.tbAlbumArtist.Name = "tbAlbumArtist"
        Me.hpMain.SetShowHelp(Me.tbAlbumArtist, CType(resources.GetObject("tbAlbumArtist.ShowHelp"), Boolean))
        '
        'Label45
        '
        resources.ApplyResources(Me.Label45, "Label45")
        Me.Label45.Name = "Label45"
        Me.hpMain.SetShowHelp(Me.Label45, CType(resources.GetObject("Label45.ShowHelp"), Boolean))
        '
        'tbAlbum
        '
        resources.ApplyResources(Me.tbAlbum, "tbAlbum")
        Me.tbAlbum.Name = "tbAlbum"
        Me.hpMain.SetShowHelp(Me.tbAlbum, CType(resources.GetObject("tbAlbum.ShowHelp"), Boolean))
        '
        'Label24
        '
        resources.ApplyResources(Me.Label24, "Label24")
        Me.Label24.Name = "Label24"
        Me.hpMain.SetShowHelp(Me.Label24, CType(resources.GetObject("Label24.ShowHelp"), Boolean))
        '
        'cmbHD
        '
        Me.cmbHD.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbHD.FormattingEnabled = True
        Me.cmbHD.Items.AddRange(New Object() {resources.GetString("cmbHD.Items"), resources.GetString("cmbHD.Items1"), resources.GetString("cmbHD.Items2"), resources.GetString("cmbHD.Items3")})
        resources.ApplyResources(Me.cmbHD, "cmbHD")
        Me.cmbHD.Name = "cmbHD"
        Me.hpMain.SetShowHelp(Me.cmbHD, CType(resources.GetObject("cmbHD.ShowHelp"), Boolean))
        '
        'tbCopyright
        '
        resources.ApplyResources(Me.tbCopyright, "tbCopyright")
        Me.tbCopyright.Name = "tbCopyright"
        Me.hpMain.SetShowHelp(Me.tbCopyright, CType(resources.GetObject("tbCopyright.ShowHelp"), Boolean))
        '
        'Label44
        '
        resources.ApplyResources(Me.Label44, "Label44")
        Me.Label44.Name = "Label44"
        Me.hpMain.SetShowHelp(Me.Label44, CType(resources.GetObject("Label44.ShowHelp"), Boolean))
        '
        'Label41
        '
        resources.ApplyResources(Me.Label41, "Label41")
        Me.Label41.Name = "Label41"
        Me.hpMain.SetShowHelp(Me.Label41, CType(resources.GetObject("Label41.ShowHelp"), Boolean))
        '
        'cmbKind
        '
        Me.cmbKind.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbKind.FormattingEnabled = True
        Me.cmbKind.Items.AddRange(New Object() {resources.GetString("cmbKind.Items"), resources.GetString("cmbKind.Items1"), resources.GetString("cmbKind.Items2"), resources.GetString("cmbKind.Items3"), resources.GetString("cmbKind.Items4")})
        resources.ApplyResources(Me.cmbKind, "cmbKind")
        Me.cmbKind.Name = "cmbKind"
        Me.hpMain.SetShowHelp(Me.cmbKind, CType(resources.GetObject("cmbKind.ShowHelp"), Boolean))
        '
        'tbStudio
        '
        resources.ApplyResources(Me.tbStudio, "tbStudio")
        Me.tbStudio.Name = "tbStudio"
        Me.hpMain.SetShowHelp(Me.tbStudio, CType(resources.GetObject("tbStudio.ShowHelp"), Boolean))
        '
        'Label43
        '
        resources.ApplyResources(Me.Label43, "Label43")
        Me.Label43.Name = "Label43"
        Me.hpMain.SetShowHelp(Me.Label43, CType(resources.GetObject("Label43.ShowHelp"), Boolean))
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        Me.hpMain.SetShowHelp(Me.Label15, CType(resources.GetObject("Label15.ShowHelp"), Boolean))
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.cbAired)
        Me.GroupBox6.Controls.Add(Me.cbSeriesDescription)
        Me.GroupBox6.Controls.Add(Me.tbSeriesDescription)
        Me.GroupBox6.Controls.Add(Me.Label42)
        Me.GroupBox6.Controls.Add(Me.cbTVNetwork)
        Me.GroupBox6.Controls.Add(Me.tbTVNetwork)
        Me.GroupBox6.Controls.Add(Me.Label14)
        Me.GroupBox6.Controls.Add(Me.cbEpisode)
        Me.GroupBox6.Controls.Add(Me.tbEpisode)
        Me.GroupBox6.Controls.Add(Me.Label13)
        Me.GroupBox6.Controls.Add(Me.cbEpisodeID)
        Me.GroupBox6.Controls.Add(Me.tbEpisodeID)
        Me.GroupBox6.Controls.Add(Me.Label12)
        Me.GroupBox6.Controls.Add(Me.cbSeason)
        Me.GroupBox6.Controls.Add(Me.tbSeason)
        Me.GroupBox6.Controls.Add(Me.Label11)
        Me.GroupBox6.Controls.Add(Me.cbShow)
        Me.GroupBox6.Controls.Add(Me.tbShow)
        Me.GroupBox6.Controls.Add(Me.Label10)
        Me.GroupBox6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        resources.ApplyResources(Me.GroupBox6, "GroupBox6")
        Me.GroupBox6.Name = "GroupBox6"
        Me.hpMain.SetShowHelp(Me.GroupBox6, CType(resources.GetObject("GroupBox6.ShowHelp"), Boolean))
        Me.GroupBox6.TabStop = False
        '
        'cbAired
        '
        resources.ApplyResources(Me.cbAired, "cbAired")
        Me.cbAired.Name = "cbAired"
        Me.cbAired.UseVisualStyleBackColor = True
        '
        'cbSeriesDescription
        '
        resources.ApplyResources(Me.cbSeriesDescription, "cbSeriesDescription")
        Me.cbSeriesDescription.Name = "cbSeriesDescription"
        Me.hpMain.SetShowHelp(Me.cbSeriesDescription, CType(resources.GetObject("cbSeriesDescription.ShowHelp"), Boolean))
        Me.cbSeriesDescription.UseVisualStyleBackColor = True
        '
        'tbSeriesDescription
        '
        resources.ApplyResources(Me.tbSeriesDescription, "tbSeriesDescription")
        Me.tbSeriesDescription.Name = "tbSeriesDescription"
        Me.hpMain.SetShowHelp(Me.tbSeriesDescription, CType(resources.GetObject("tbSeriesDescription.ShowHelp"), Boolean))
        '
        'Label42
        '
        resources.ApplyResources(Me.Label42, "Label42")
        Me.Label42.Name = "Label42"
        Me.hpMain.SetShowHelp(Me.Label42, CType(resources.GetObject("Label42.ShowHelp"), Boolean))
        '
        'cbTVNetwork
        '
        resources.ApplyResources(Me.cbTVNetwork, "cbTVNetwork")
        Me.cbTVNetwork.Name = "cbTVNetwork"
        Me.hpMain.SetShowHelp(Me.cbTVNetwork, CType(resources.GetObject("cbTVNetwork.ShowHelp"), Boolean))
        Me.cbTVNetwork.UseVisualStyleBackColor = True
        '
        'tbTVNetwork
        '
        resources.ApplyResources(Me.tbTVNetwork, "tbTVNetwork")
        Me.tbTVNetwork.Name = "tbTVNetwork"
        Me.hpMain.SetShowHelp(Me.tbTVNetwork, CType(resources.GetObject("tbTVNetwork.ShowHelp"), Boolean))
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        Me.hpMain.SetShowHelp(Me.Label14, CType(resources.GetObject("Label14.ShowHelp"), Boolean))
        '
        'cbEpisode
        '
        resources.ApplyResources(Me.cbEpisode, "cbEpisode")
        Me.cbEpisode.Name = "cbEpisode"
        Me.hpMain.SetShowHelp(Me.cbEpisode, CType(resources.GetObject("cbEpisode.ShowHelp"), Boolean))
        Me.cbEpisode.UseVisualStyleBackColor = True
        '
        'tbEpisode
        '
        resources.ApplyResources(Me.tbEpisode, "tbEpisode")
        Me.tbEpisode.Name = "tbEpisode"
        Me.hpMain.SetShowHelp(Me.tbEpisode, CType(resources.GetObject("tbEpisode.ShowHelp"), Boolean))
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        Me.hpMain.SetShowHelp(Me.Label13, CType(resources.GetObject("Label13.ShowHelp"), Boolean))
        '
        'cbEpisodeID
        '
        resources.ApplyResources(Me.cbEpisodeID, "cbEpisodeID")
        Me.cbEpisodeID.Name = "cbEpisodeID"
        Me.hpMain.SetShowHelp(Me.cbEpisodeID, CType(resources.GetObject("cbEpisodeID.ShowHelp"), Boolean))
        Me.cbEpisodeID.UseVisualStyleBackColor = True
        '
        'tbEpisodeID
        '
        resources.ApplyResources(Me.tbEpisodeID, "tbEpisodeID")
        Me.tbEpisodeID.Name = "tbEpisodeID"
        Me.hpMain.SetShowHelp(Me.tbEpisodeID, CType(resources.GetObject("tbEpisodeID.ShowHelp"), Boolean))
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        Me.hpMain.SetShowHelp(Me.Label12, CType(resources.GetObject("Label12.ShowHelp"), Boolean))
        '
        'cbSeason
        '
        resources.ApplyResources(Me.cbSeason, "cbSeason")
        Me.cbSeason.Name = "cbSeason"
        Me.hpMain.SetShowHelp(Me.cbSeason, CType(resources.GetObject("cbSeason.ShowHelp"), Boolean))
        Me.cbSeason.UseVisualStyleBackColor = True
        '
        'tbSeason
        '
        resources.ApplyResources(Me.tbSeason, "tbSeason")
        Me.tbSeason.Name = "tbSeason"
        Me.hpMain.SetShowHelp(Me.tbSeason, CType(resources.GetObject("tbSeason.ShowHelp"), Boolean))
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        Me.hpMain.SetShowHelp(Me.Label11, CType(resources.GetObject("Label11.ShowHelp"), Boolean))
        '
        'cbShow
        '
        resources.ApplyResources(Me.cbShow, "cbShow")
        Me.cbShow.Name = "cbShow"
        Me.hpMain.SetShowHelp(Me.cbShow, CType(resources.GetObject("cbShow.ShowHelp"), Boolean))
        Me.cbShow.UseVisualStyleBackColor = True
        '
        'tbShow
        '
        resources.ApplyResources(Me.tbShow, "tbShow")
        Me.tbShow.Name = "tbShow"
        Me.hpMain.SetShowHelp(Me.tbShow, CType(resources.GetObject("tbShow.ShowHelp"), Boolean))
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        Me.hpMain.SetShowHelp(Me.Label10, CType(resources.GetObject("Label10.ShowHelp"), Boolean))
        '
        'tbScreenWriter
        '
        resources.ApplyResources(Me.tbScreenWriter, "tbScreenWriter")
        Me.tbScreenWriter.Name = "tbScreenWriter"
        Me.hpMain.SetShowHelp(Me.tbScreenWriter, CType(resources.GetObject("tbScreenWriter.ShowHelp"), Boolean))
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        Me.hpMain.SetShowHelp(Me.Label9, CType(resources.GetObject("Label9.ShowHelp"), Boolean))
        '
        'tbCast
        '
        resources.ApplyResources(Me.tbCast, "tbCast")
        Me.tbCast.Name = "tbCast"
        Me.hpMain.SetShowHelp(Me.tbCast, CType(resources.GetObject("tbCast.ShowHelp"), Boolean))
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        Me.hpMain.SetShowHelp(Me.Label8, CType(resources.GetObject("Label8.ShowHelp"), Boolean))
        '
        'tbProducer
        '
        resources.ApplyResources(Me.tbProducer, "tbProducer")
        Me.tbProducer.Name = "tbProducer"
        Me.hpMain.SetShowHelp(Me.tbProducer, CType(resources.GetObject("tbProducer.ShowHelp"), Boolean))
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        Me.hpMain.SetShowHelp(Me.Label7, CType(resources.GetObject("Label7.ShowHelp"), Boolean))
        '
        'tbDirector
        '
        resources.ApplyResources(Me.tbDirector, "tbDirector")
        Me.tbDirector.Name = "tbDirector"
        Me.hpMain.SetShowHelp(Me.tbDirector, CType(resources.GetObject("tbDirector.ShowHelp"), Boolean))
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        Me.hpMain.SetShowHelp(Me.Label6, CType(resources.GetObject("Label6.ShowHelp"), Boolean))
        '
        'cbAlbum
        '
        resources.ApplyResources(Me.cbAlbum, "cbAlbum")
        Me.cbAlbum.Name = "cbAlbum"
        Me.hpMain.SetShowHelp(Me.cbAlbum, CType(resources.GetObject("cbAlbum.ShowHelp"), Boolean))
        Me.cbAlbum.UseVisualStyleBackColor = True
        '
        'cbCopyright
        '
        resources.ApplyResources(Me.cbCopyright, "cbCopyright")
        Me.cbCopyright.Name = "cbCopyright"
        Me.hpMain.SetShowHelp(Me.cbCopyright, CType(resources.GetObject("cbCopyright.ShowHelp"), Boolean))
        Me.cbCopyright.UseVisualStyleBackColor = True
        '
        'cbHD
        '
        resources.ApplyResources(Me.cbHD, "cbHD")
        Me.cbHD.Name = "cbHD"
        Me.hpMain.SetShowHelp(Me.cbHD, CType(resources.GetObject("cbHD.ShowHelp"), Boolean))
        Me.cbHD.UseVisualStyleBackColor = True
        '
        'cbStudio
        '
        resources.ApplyResources(Me.cbStudio, "cbStudio")
        Me.cbStudio.Name = "cbStudio"
        Me.hpMain.SetShowHelp(Me.cbStudio, CType(resources.GetObject("cbStudio.ShowHelp"), Boolean))
        Me.cbStudio.UseVisualStyleBackColor = True
        '
        'cbKind
        '
        resources.ApplyResources(Me.cbKind, "cbKind")
        Me.cbKind.Name = "cbKind"
        Me.hpMain.SetShowHelp(Me.cbKind, CType(resources.GetObject("cbKind.ShowHelp"), Boolean))
        Me.cbKind.UseVisualStyleBackColor = True
        '
        'cbScreenWriter
        '
        resources.ApplyResources(Me.cbScreenWriter, "cbScreenWriter")
        Me.cbScreenWriter.Name = "cbScreenWriter"
        Me.hpMain.SetShowHelp(Me.cbScreenWriter, CType(resources.GetObject("cbScreenWriter.ShowHelp"), Boolean))
        Me.cbScreenWriter.UseVisualStyleBackColor = True
        '
        'cbCast
        '
        resources.ApplyResources(Me.cbCast, "cbCast")
        Me.cbCast.Name = "cbCast"
        Me.hpMain.SetShowHelp(Me.cbCast, CType(resources.GetObject("cbCast.ShowHelp"), Boolean))
        Me.cbCast.UseVisualStyleBackColor = True
        '
        'cbProducer
        '
        resources.ApplyResources(Me.cbProducer, "cbProducer")
        Me.cbProducer.Name = "cbProducer"
        Me.hpMain.SetShowHelp(Me.cbProducer, CType(resources.GetObject("cbProducer.ShowHelp"), Boolean))
        Me.cbProducer.UseVisualStyleBackColor = True
        '
        'cbDirector
        '
        resources.ApplyResources(Me.cbDirector, "cbDirector")
        Me.cbDirector.Name = "cbDirector"
        Me.hpMain.SetShowHelp(Me.cbDirector, CType(resources.GetObject("cbDirector.ShowHelp"), Boolean))
        Me.cbDirector.UseVisualStyleBackColor = True
        '
        'tabAdvanced
        '
        Me.tabAdvanced.BackColor = System.Drawing.Color.Gainsboro
        Me.tabAdvanced.Controls.Add(Me.cbIMDBID)
        Me.tabAdvanced.Controls.Add(Me.tbIMDBID)
        Me.tabAdvanced.Controls.Add(Me.lblIMDBID)
        Me.tabAdvanced.Controls.Add(Me.GroupBox8)
        Me.tabAdvanced.Controls.Add(Me.Label23)
        Me.tabAdvanced.Controls.Add(Me.Label16)
        Me.tabAdvanced.Controls.Add(Me.GroupBox7)
        resources.ApplyResources(Me.tabAdvanced, "tabAdvanced")
        Me.tabAdvanced.Name = "tabAdvanced"
        Me.hpMain.SetShowHelp(Me.tabAdvanced, CType(resources.GetObject("tabAdvanced.ShowHelp"), Boolean))
        '
        'cbIMDBID
        '
        resources.ApplyResources(Me.cbIMDBID, "cbIMDBID")
        Me.cbIMDBID.Name = "cbIMDBID"
        Me.hpMain.SetShowHelp(Me.cbIMDBID, CType(resources.GetObject("cbIMDBID.ShowHelp"), Boolean))
        Me.cbIMDBID.TabStop = False
        Me.cbIMDBID.UseVisualStyleBackColor = True
        '
        'tbIMDBID
        '
        resources.ApplyResources(Me.tbIMDBID, "tbIMDBID")
        Me.tbIMDBID.Name = "tbIMDBID"
        Me.hpMain.SetShowHelp(Me.tbIMDBID, CType(resources.GetObject("tbIMDBID.ShowHelp"), Boolean))
        '
        'lblIMDBID
        '
        resources.ApplyResources(Me.lblIMDBID, "lblIMDBID")
        Me.lblIMDBID.Name = "lblIMDBID"
        Me.hpMain.SetShowHelp(Me.lblIMDBID, CType(resources.GetObject("lblIMDBID.ShowHelp"), Boolean))
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.cbEncodedBy)
        Me.GroupBox8.Controls.Add(Me.tbEncodedBy)
        Me.GroupBox8.Controls.Add(Me.Label46)
        Me.GroupBox8.Controls.Add(Me.cbCNID)
        Me.GroupBox8.Controls.Add(Me.tbCNID)
        Me.GroupBox8.Controls.Add(Me.lblCategory)
        Me.GroupBox8.Controls.Add(Me.cbCompilation)
        Me.GroupBox8.Controls.Add(Me.cbGapless)
        Me.GroupBox8.Controls.Add(Me.tbDiskEnd)
        Me.GroupBox8.Controls.Add(Me.Label32)
        Me.GroupBox8.Controls.Add(Me.cbDisk)
        Me.GroupBox8.Controls.Add(Me.tbDiskStart)
        Me.GroupBox8.Controls.Add(Me.Label33)
        Me.GroupBox8.Controls.Add(Me.tbTrackEnd)
        Me.GroupBox8.Controls.Add(Me.Label31)
        Me.GroupBox8.Controls.Add(Me.cbTrack)
        Me.GroupBox8.Controls.Add(Me.tbTrackStart)
        Me.GroupBox8.Controls.Add(Me.Label30)
        Me.GroupBox8.Controls.Add(Me.cbEncoding)
        Me.GroupBox8.Controls.Add(Me.tbEncoding)
        Me.GroupBox8.Controls.Add(Me.Label29)
        Me.GroupBox8.Controls.Add(Me.cmbCompilation)
        Me.GroupBox8.Controls.Add(Me.Label27)
        Me.GroupBox8.Controls.Add(Me.Label28)
        Me.GroupBox8.Controls.Add(Me.cmbGapless)
        Me.GroupBox8.Controls.Add(Me.cbComment)
        Me.GroupBox8.Controls.Add(Me.tbComment)
        Me.GroupBox8.Controls.Add(Me.Label26)
        Me.GroupBox8.Controls.Add(Me.cbGrouping)
        Me.GroupBox8.Controls.Add(Me.tbGrouping)
        Me.GroupBox8.Controls.Add(Me.Label25)
        resources.ApplyResources(Me.GroupBox8, "GroupBox8")
        Me.GroupBox8.Name = "GroupBox8"
        Me.hpMain.SetShowHelp(Me.GroupBox8, CType(resources.GetObject("GroupBox8.ShowHelp"), Boolean))
        Me.GroupBox8.TabStop = False
        '
        'cbEncodedBy
        '
        resources.ApplyResources(Me.cbEncodedBy, "cbEncodedBy")
        Me.cbEncodedBy.Name = "cbEncodedBy"
        Me.hpMain.SetShowHelp(Me.cbEncodedBy, CType(resources.GetObject("cbEncodedBy.ShowHelp"), Boolean))
        Me.cbEncodedBy.TabStop = False
        Me.cbEncodedBy.UseVisualStyleBackColor = True
        '
        'tbEncodedBy
        '
        resources.ApplyResources(Me.tbEncodedBy, "tbEncodedBy")
        Me.tbEncodedBy.Name = "tbEncodedBy"
        Me.hpMain.SetShowHelp(Me.tbEncodedBy, CType(resources.GetObject("tbEncodedBy.ShowHelp"), Boolean))
        '
        'Label46
        '
        resources.ApplyResources(Me.Label46, "Label46")
        Me.Label46.Name = "Label46"
        Me.hpMain.SetShowHelp(Me.Label46, CType(resources.GetObject("Label46.ShowHelp"), Boolean))
        '
        'cbCNID
        '
        resources.ApplyResources(Me.cbCNID, "cbCNID")
        Me.cbCNID.Name = "cbCNID"
        Me.hpMain.SetShowHelp(Me.cbCNID, CType(resources.GetObject("cbCNID.ShowHelp"), Boolean))
        Me.cbCNID.TabStop = False
        Me.cbCNID.UseVisualStyleBackColor = True
        '
        'tbCNID
        '
        resources.ApplyResources(Me.tbCNID, "tbCNID")
        Me.tbCNID.Name = "tbCNID"
        Me.hpMain.SetShowHelp(Me.tbCNID, CType(resources.GetObject("tbCNID.ShowHelp"), Boolean))
        '
        'lblCategory
        '
        resources.ApplyResources(Me.lblCategory, "lblCategory")
        Me.lblCategory.Name = "lblCategory"
        Me.hpMain.SetShowHelp(Me.lblCategory, CType(resources.GetObject("lblCategory.ShowHelp"), Boolean))
        '
        'cbCompilation
        '
        resources.ApplyResources(Me.cbCompilation, "cbCompilation")
        Me.cbCompilation.Name = "cbCompilation"
        Me.hpMain.SetShowHelp(Me.cbCompilation, CType(resources.GetObject("cbCompilation.ShowHelp"), Boolean))
        Me.cbCompilation.TabStop = False
        Me.cbCompilation.UseVisualStyleBackColor = True
        '
        'cbGapless
        '
        resources.ApplyResources(Me.cbGapless, "cbGapless")
        Me.cbGapless.Name = "cbGapless"
        Me.hpMain.SetShowHelp(Me.cbGapless, CType(resources.GetObject("cbGapless.ShowHelp"), Boolean))
        Me.cbGapless.TabStop = False
        Me.cbGapless.UseVisualStyleBackColor = True
        '
        'tbDiskEnd
        '
        resources.ApplyResources(Me.tbDiskEnd, "tbDiskEnd")
        Me.tbDiskEnd.Name = "tbDiskEnd"
        Me.hpMain.SetShowHelp(Me.tbDiskEnd, CType(resources.GetObject("tbDiskEnd.ShowHelp"), Boolean))
        '
        'Label32
        '
        resources.ApplyResources(Me.Label32, "Label32")
        Me.Label32.Name = "Label32"
        Me.hpMain.SetShowHelp(Me.Label32, CType(resources.GetObject("Label32.ShowHelp"), Boolean))
        '
        'cbDisk
        '
        resources.ApplyResources(Me.cbDisk, "cbDisk")
        Me.cbDisk.Name = "cbDisk"
        Me.hpMain.SetShowHelp(Me.cbDisk, CType(resources.GetObject("cbDisk.ShowHelp"), Boolean))
        Me.cbDisk.TabStop = False
        Me.cbDisk.UseVisualStyleBackColor = True
        '
        'tbDiskStart
        '
        resources.ApplyResources(Me.tbDiskStart, "tbDiskStart")
        Me.tbDiskStart.Name = "tbDiskStart"
        Me.hpMain.SetShowHelp(Me.tbDiskStart, CType(resources.GetObject("tbDiskStart.ShowHelp"), Boolean))
        '
        'Label33
        '
        resources.ApplyResources(Me.Label33, "Label33")
        Me.Label33.Name = "Label33"
        Me.hpMain.SetShowHelp(Me.Label33, CType(resources.GetObject("Label33.ShowHelp"), Boolean))
        '
        'tbTrackEnd
        '
        resources.ApplyResources(Me.tbTrackEnd, "tbTrackEnd")
        Me.tbTrackEnd.Name = "tbTrackEnd"
        Me.hpMain.SetShowHelp(Me.tbTrackEnd, CType(resources.GetObject("tbTrackEnd.ShowHelp"), Boolean))
        '
        'Label31
        '
        resources.ApplyResources(Me.Label31, "Label31")
        Me.Label31.Name = "Label31"
        Me.hpMain.SetShowHelp(Me.Label31, CType(resources.GetObject("Label31.ShowHelp"), Boolean))
        '
        'cbTrack
        '
        resources.ApplyResources(Me.cbTrack, "cbTrack")
        Me.cbTrack.Name = "cbTrack"
        Me.hpMain.SetShowHelp(Me.cbTrack, CType(resources.GetObject("cbTrack.ShowHelp"), Boolean))
        Me.cbTrack.TabStop = False
        Me.cbTrack.UseVisualStyleBackColor = True
        '
        'tbTrackStart
        '
        resources.ApplyResources(Me.tbTrackStart, "tbTrackStart")
        Me.tbTrackStart.Name = "tbTrackStart"
        Me.hpMain.SetShowHelp(Me.tbTrackStart, CType(resources.GetObject("tbTrackStart.ShowHelp"), Boolean))
        '
        'Label30
        '
        resources.ApplyResources(Me.Label30, "Label30")
        Me.Label30.Name = "Label30"
        Me.hpMain.SetShowHelp(Me.Label30, CType(resources.GetObject("Label30.ShowHelp"), Boolean))
        '
        'cbEncoding
        '
        resources.ApplyResources(Me.cbEncoding, "cbEncoding")
        Me.cbEncoding.Name = "cbEncoding"
        Me.hpMain.SetShowHelp(Me.cbEncoding, CType(resources.GetObject("cbEncoding.ShowHelp"), Boolean))
        Me.cbEncoding.TabStop = False
        Me.cbEncoding.UseVisualStyleBackColor = True
        '
        'tbEncoding
        '
        resources.ApplyResources(Me.tbEncoding, "tbEncoding")
        Me.tbEncoding.Name = "tbEncoding"
        Me.hpMain.SetShowHelp(Me.tbEncoding, CType(resources.GetObject("tbEncoding.ShowHelp"), Boolean))
        '
        'Label29
        '
        resources.ApplyResources(Me.Label29, "Label29")
        Me.Label29.Name = "Label29"
        Me.hpMain.SetShowHelp(Me.Label29, CType(resources.GetObject("Label29.ShowHelp"), Boolean))
        '
        'cmbCompilation
        '
        Me.cmbCompilation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCompilation.FormattingEnabled = True
        Me.cmbCompilation.Items.AddRange(New Object() {resources.GetString("cmbCompilation.Items"), resources.GetString("cmbCompilation.Items1")})
        resources.ApplyResources(Me.cmbCompilation, "cmbCompilation")
        Me.cmbCompilation.Name = "cmbCompilation"
        Me.hpMain.SetShowHelp(Me.cmbCompilation, CType(resources.GetObject("cmbCompilation.ShowHelp"), Boolean))
        '
        'Label27
        '
        resources.ApplyResources(Me.Label27, "Label27")
        Me.Label27.Name = "Label27"
        Me.hpMain.SetShowHelp(Me.Label27, CType(resources.GetObject("Label27.ShowHelp"), Boolean))
        '
        'Label28
        '
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.Name = "Label28"
        Me.hpMain.SetShowHelp(Me.Label28, CType(resources.GetObject("Label28.ShowHelp"), Boolean))
        '
        'cmbGapless
        '
        Me.cmbGapless.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGapless.FormattingEnabled = True
        Me.cmbGapless.Items.AddRange(New Object() {resources.GetString("cmbGapless.Items"), resources.GetString("cmbGapless.Items1")})
        resources.ApplyResources(Me.cmbGapless, "cmbGapless")
        Me.cmbGapless.Name = "cmbGapless"
        Me.hpMain.SetShowHelp(Me.cmbGapless, CType(resources.GetObject("cmbGapless.ShowHelp"), Boolean))
        '
        'cbComment
        '
        resources.ApplyResources(Me.cbComment, "cbComment")
        Me.cbComment.Name = "cbComment"
        Me.hpMain.SetShowHelp(Me.cbComment, CType(resources.GetObject("cbComment.ShowHelp"), Boolean))
        Me.cbComment.TabStop = False
        Me.cbComment.UseVisualStyleBackColor = True
        '
        'tbComment
        '
        resources.ApplyResources(Me.tbComment, "tbComment")
        Me.tbComment.Name = "tbComment"
        Me.hpMain.SetShowHelp(Me.tbComment, CType(resources.GetObject("tbComment.ShowHelp"), Boolean))
        '
        'Label26
        '
        resources.ApplyResources(Me.Label26, "Label26")
        Me.Label26.Name = "Label26"
        Me.hpMain.SetShowHelp(Me.Label26, CType(resources.GetObject("Label26.ShowHelp"), Boolean))
        '
        'cbGrouping
        '
        resources.ApplyResources(Me.cbGrouping, "cbGrouping")
        Me.cbGrouping.Name = "cbGrouping"
        Me.hpMain.SetShowHelp(Me.cbGrouping, CType(resources.GetObject("cbGrouping.ShowHelp"), Boolean))
        Me.cbGrouping.TabStop = False
        Me.cbGrouping.UseVisualStyleBackColor = True
        '
        'tbGrouping
        '
        resources.ApplyResources(Me.tbGrouping, "tbGrouping")
        Me.tbGrouping.Name = "tbGrouping"
        Me.hpMain.SetShowHelp(Me.tbGrouping, CType(resources.GetObject("tbGrouping.ShowHelp"), Boolean))
        '
        'Label25
        '
        resources.ApplyResources(Me.Label25, "Label25")
        Me.Label25.Name = "Label25"
        Me.hpMain.SetShowHelp(Me.Label25, CType(resources.GetObject("Label25.ShowHelp"), Boolean))
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.Name = "Label23"
        Me.hpMain.SetShowHelp(Me.Label23, CType(resources.GetObject("Label23.ShowHelp"), Boolean))
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        Me.hpMain.SetShowHelp(Me.Label16, CType(resources.GetObject("Label16.ShowHelp"), Boolean))
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.PictureBox1)
        Me.GroupBox7.Controls.Add(Me.cbPodcast)
        Me.GroupBox7.Controls.Add(Me.cbAdvisory)
        Me.GroupBox7.Controls.Add(Me.cbEpisodeURL)
        Me.GroupBox7.Controls.Add(Me.tbEpisodeURL)
        Me.GroupBox7.Controls.Add(Me.cbKeyword)
        Me.GroupBox7.Controls.Add(Me.tbKeyword)
        Me.GroupBox7.Controls.Add(Me.cbCategory)
        Me.GroupBox7.Controls.Add(Me.tbCategory)
        Me.GroupBox7.Controls.Add(Me.cbFeedURL)
        Me.GroupBox7.Controls.Add(Me.tbFeedURL)
        Me.GroupBox7.Controls.Add(Me.cmbPodcast)
        Me.GroupBox7.Controls.Add(Me.Label21)
        Me.GroupBox7.Controls.Add(Me.cmbAdvisory)
        Me.GroupBox7.Controls.Add(Me.Label20)
        Me.GroupBox7.Controls.Add(Me.Label19)
        Me.GroupBox7.Controls.Add(Me.Label18)
        Me.GroupBox7.Controls.Add(Me.Label17)
        resources.ApplyResources(Me.GroupBox7, "GroupBox7")
        Me.GroupBox7.Name = "GroupBox7"
        Me.hpMain.SetShowHelp(Me.GroupBox7, CType(resources.GetObject("GroupBox7.ShowHelp"), Boolean))
        Me.GroupBox7.TabStop = False
        '
        'PictureBox1
        '
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.hpMain.SetShowHelp(Me.PictureBox1, CType(resources.GetObject("PictureBox1.ShowHelp"), Boolean))
        Me.PictureBox1.TabStop = False
        '
        'cbPodcast
        '
        resources.ApplyResources(Me.cbPodcast, "cbPodcast")
        Me.cbPodcast.Name = "cbPodcast"
        Me.hpMain.SetShowHelp(Me.cbPodcast, CType(resources.GetObject("cbPodcast.ShowHelp"), Boolean))
        Me.cbPodcast.TabStop = False
        Me.cbPodcast.UseVisualStyleBackColor = True
        '
        'cbAdvisory
        '
        resources.ApplyResources(Me.cbAdvisory, "cbAdvisory")
        Me.cbAdvisory.Name = "cbAdvisory"
        Me.hpMain.SetShowHelp(Me.cbAdvisory, CType(resources.GetObject("cbAdvisory.ShowHelp"), Boolean))
        Me.cbAdvisory.TabStop = False
        Me.cbAdvisory.UseVisualStyleBackColor = True
        '
        'cbEpisodeURL
        '
        resources.ApplyResources(Me.cbEpisodeURL, "cbEpisodeURL")
        Me.cbEpisodeURL.Name = "cbEpisodeURL"
        Me.hpMain.SetShowHelp(Me.cbEpisodeURL, CType(resources.GetObject("cbEpisodeURL.ShowHelp"), Boolean))
        Me.cbEpisodeURL.TabStop = False
        Me.cbEpisodeURL.UseVisualStyleBackColor = True
        '
        'tbEpisodeURL
        '
        resources.ApplyResources(Me.tbEpisodeURL, "tbEpisodeURL")
        Me.tbEpisodeURL.Name = "tbEpisodeURL"
        Me.hpMain.SetShowHelp(Me.tbEpisodeURL, CType(resources.GetObject("tbEpisodeURL.ShowHelp"), Boolean))
        '
        'cbKeyword
        '
        resources.ApplyResources(Me.cbKeyword, "cbKeyword")
        Me.cbKeyword.Name = "cbKeyword"
        Me.hpMain.SetShowHelp(Me.cbKeyword, CType(resources.GetObject("cbKeyword.ShowHelp"), Boolean))
        Me.cbKeyword.TabStop = False
        Me.cbKeyword.UseVisualStyleBackColor = True
        '
        'tbKeyword
        '
        resources.ApplyResources(Me.tbKeyword, "tbKeyword")
        Me.tbKeyword.Name = "tbKeyword"
        Me.hpMain.SetShowHelp(Me.tbKeyword, CType(resources.GetObject("tbKeyword.ShowHelp"), Boolean))
        '
        'cbCategory
        '
        resources.ApplyResources(Me.cbCategory, "cbCategory")
        Me.cbCategory.Name = "cbCategory"
        Me.hpMain.SetShowHelp(Me.cbCategory, CType(resources.GetObject("cbCategory.ShowHelp"), Boolean))
        Me.cbCategory.TabStop = False
        Me.cbCategory.UseVisualStyleBackColor = True
        '
        'tbCategory
        '
        resources.ApplyResources(Me.tbCategory, "tbCategory")
        Me.tbCategory.Name = "tbCategory"
        Me.hpMain.SetShowHelp(Me.tbCategory, CType(resources.GetObject("tbCategory.ShowHelp"), Boolean))
        '
        'cbFeedURL
        '
        resources.ApplyResources(Me.cbFeedURL, "cbFeedURL")
        Me.cbFeedURL.Name = "cbFeedURL"
        Me.hpMain.SetShowHelp(Me.cbFeedURL, CType(resources.GetObject("cbFeedURL.ShowHelp"), Boolean))
        Me.cbFeedURL.TabStop = False
        Me.cbFeedURL.UseVisualStyleBackColor = True
        '
        'tbFeedURL
        '
        resources.ApplyResources(Me.tbFeedURL, "tbFeedURL")
        Me.tbFeedURL.Name = "tbFeedURL"
        Me.hpMain.SetShowHelp(Me.tbFeedURL, CType(resources.GetObject("tbFeedURL.ShowHelp"), Boolean))
        '
        'cmbPodcast
        '
        Me.cmbPodcast.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPodcast.FormattingEnabled = True
        Me.cmbPodcast.Items.AddRange(New Object() {resources.GetString("cmbPodcast.Items"), resources.GetString("cmbPodcast.Items1")})
        resources.ApplyResources(Me.cmbPodcast, "cmbPodcast")
        Me.cmbPodcast.Name = "cmbPodcast"
        Me.hpMain.SetShowHelp(Me.cmbPodcast, CType(resources.GetObject("cmbPodcast.ShowHelp"), Boolean))
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        Me.hpMain.SetShowHelp(Me.Label21, CType(resources.GetObject("Label21.ShowHelp"), Boolean))
        '
        'cmbAdvisory
        '
        Me.cmbAdvisory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAdvisory.FormattingEnabled = True
        Me.cmbAdvisory.Items.AddRange(New Object() {resources.GetString("cmbAdvisory.Items"), resources.GetString("cmbAdvisory.Items1"), resources.GetString("cmbAdvisory.Items2")})
        resources.ApplyResources(Me.cmbAdvisory, "cmbAdvisory")
        Me.cmbAdvisory.Name = "cmbAdvisory"
        Me.hpMain.SetShowHelp(Me.cmbAdvisory, CType(resources.GetObject("cmbAdvisory.ShowHelp"), Boolean))
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.Name = "Label20"
        Me.hpMain.SetShowHelp(Me.Label20, CType(resources.GetObject("Label20.ShowHelp"), Boolean))
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.Name = "Label19"
        Me.hpMain.SetShowHelp(Me.Label19, CType(resources.GetObject("Label19.ShowHelp"), Boolean))
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        Me.hpMain.SetShowHelp(Me.Label18, CType(resources.GetObject("Label18.ShowHelp"), Boolean))
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        Me.hpMain.SetShowHelp(Me.Label17, CType(resources.GetObject("Label17.ShowHelp"), Boolean))
        '
        'tabSorting
        '
        Me.tabSorting.BackColor = System.Drawing.Color.Gainsboro
        Me.tabSorting.Controls.Add(Me.cbTagSortArtist)
        Me.tabSorting.Controls.Add(Me.tbTagSortArtist)
        Me.tabSorting.Controls.Add(Me.tbTagSortAlbumArtist)
        Me.tabSorting.Controls.Add(Me.tbTagSortAlbum)
        Me.tabSorting.Controls.Add(Me.tbTagSortShow)
        Me.tabSorting.Controls.Add(Me.tbTagSortName)
        Me.tabSorting.Controls.Add(Me.tbTagArtist)
        Me.tabSorting.Controls.Add(Me.Label40)
        Me.tabSorting.Controls.Add(Me.tbTagAlbumArtist)
        Me.tabSorting.Controls.Add(Me.Label39)
        Me.tabSorting.Controls.Add(Me.tbTagAlbum)
        Me.tabSorting.Controls.Add(Me.Label38)
        Me.tabSorting.Controls.Add(Me.tbTagShow)
        Me.tabSorting.Controls.Add(Me.Label37)
        Me.tabSorting.Controls.Add(Me.tbTagName)
        Me.tabSorting.Controls.Add(Me.Label36)
        Me.tabSorting.Controls.Add(Me.Label35)
        Me.tabSorting.Controls.Add(Me.Label34)
        Me.tabSorting.Controls.Add(Me.cbTagSortAlbumArtist)
        Me.tabSorting.Controls.Add(Me.cbTagSortAlbum)
        Me.tabSorting.Controls.Add(Me.cbTagSortShow)
        Me.tabSorting.Controls.Add(Me.cbTagSortName)
        resources.ApplyResources(Me.tabSorting, "tabSorting")
        Me.tabSorting.Name = "tabSorting"
        Me.hpMain.SetShowHelp(Me.tabSorting, CType(resources.GetObject("tabSorting.ShowHelp"), Boolean))
        '
        'cbTagSortArtist
        '
        resources.ApplyResources(Me.cbTagSortArtist, "cbTagSortArtist")
        Me.cbTagSortArtist.Name = "cbTagSortArtist"
        Me.hpMain.SetShowHelp(Me.cbTagSortArtist, CType(resources.GetObject("cbTagSortArtist.ShowHelp"), Boolean))
        Me.cbTagSortArtist.UseVisualStyleBackColor = True
        '
        'tbTagSortArtist
        '
        resources.ApplyResources(Me.tbTagSortArtist, "tbTagSortArtist")
        Me.tbTagSortArtist.Name = "tbTagSortArtist"
        Me.hpMain.SetShowHelp(Me.tbTagSortArtist, CType(resources.GetObject("tbTagSortArtist.ShowHelp"), Boolean))
        '
        'tbTagSortAlbumArtist
        '
        resources.ApplyResources(Me.tbTagSortAlbumArtist, "tbTagSortAlbumArtist")
        Me.tbTagSortAlbumArtist.Name = "tbTagSortAlbumArtist"
        Me.hpMain.SetShowHelp(Me.tbTagSortAlbumArtist, CType(resources.GetObject("tbTagSortAlbumArtist.ShowHelp"), Boolean))
        '
        'tbTagSortAlbum
        '
        resources.ApplyResources(Me.tbTagSortAlbum, "tbTagSortAlbum")
        Me.tbTagSortAlbum.Name = "tbTagSortAlbum"
        Me.hpMain.SetShowHelp(Me.tbTagSortAlbum, CType(resources.GetObject("tbTagSortAlbum.ShowHelp"), Boolean))
        '
        'tbTagSortShow
        '
        resources.ApplyResources(Me.tbTagSortShow, "tbTagSortShow")
        Me.tbTagSortShow.Name = "tbTagSortShow"
        Me.hpMain.SetShowHelp(Me.tbTagSortShow, CType(resources.GetObject("tbTagSortShow.ShowHelp"), Boolean))
        '
        'tbTagSortName
        '
        resources.ApplyResources(Me.tbTagSortName, "tbTagSortName")
        Me.tbTagSortName.Name = "tbTagSortName"
        Me.hpMain.SetShowHelp(Me.tbTagSortName, CType(resources.GetObject("tbTagSortName.ShowHelp"), Boolean))
        '
        'tbTagArtist
        '
        resources.ApplyResources(Me.tbTagArtist, "tbTagArtist")
        Me.tbTagArtist.Name = "tbTagArtist"
        Me.tbTagArtist.ReadOnly = True
        Me.hpMain.SetShowHelp(Me.tbTagArtist, CType(resources.GetObject("tbTagArtist.ShowHelp"), Boolean))
        Me.tbTagArtist.TabStop = False
        '
        'Label40
        '
        resources.ApplyResources(Me.Label40, "Label40")
        Me.Label40.Name = "Label40"
        Me.hpMain.SetShowHelp(Me.Label40, CType(resources.GetObject("Label40.ShowHelp"), Boolean))
        '
        'tbTagAlbumArtist
        '
        resources.ApplyResources(Me.tbTagAlbumArtist, "tbTagAlbumArtist")
        Me.tbTagAlbumArtist.Name = "tbTagAlbumArtist"
        Me.tbTagAlbumArtist.ReadOnly = True
        Me.hpMain.SetShowHelp(Me.tbTagAlbumArtist, CType(resources.GetObject("tbTagAlbumArtist.ShowHelp"), Boolean))
        Me.tbTagAlbumArtist.TabStop = False
        '
        'Label39
        '
        resources.ApplyResources(Me.Label39, "Label39")
        Me.Label39.Name = "Label39"
        Me.hpMain.SetShowHelp(Me.Label39, CType(resources.GetObject("Label39.ShowHelp"), Boolean))
        '
        'tbTagAlbum
        '
        resources.ApplyResources(Me.tbTagAlbum, "tbTagAlbum")
        Me.tbTagAlbum.Name = "tbTagAlbum"
        Me.tbTagAlbum.ReadOnly = True
        Me.hpMain.SetShowHelp(Me.tbTagAlbum, CType(resources.GetObject("tbTagAlbum.ShowHelp"), Boolean))
        Me.tbTagAlbum.TabStop = False
        '
        'Label38
        '
        resources.ApplyResources(Me.Label38, "Label38")
        Me.Label38.Name = "Label38"
        Me.hpMain.SetShowHelp(Me.Label38, CType(resources.GetObject("Label38.ShowHelp"), Boolean))
        '
        'tbTagShow
        '
        resources.ApplyResources(Me.tbTagShow, "tbTagShow")
        Me.tbTagShow.Name = "tbTagShow"
        Me.tbTagShow.ReadOnly = True
        Me.hpMain.SetShowHelp(Me.tbTagShow, CType(resources.GetObject("tbTagShow.ShowHelp"), Boolean))
        Me.tbTagShow.TabStop = False
        '
        'Label37
        '
        resources.ApplyResources(Me.Label37, "Label37")
        Me.Label37.Name = "Label37"
        Me.hpMain.SetShowHelp(Me.Label37, CType(resources.GetObject("Label37.ShowHelp"), Boolean))
        '
        'tbTagName
        '
        resources.ApplyResources(Me.tbTagName, "tbTagName")
        Me.tbTagName.Name = "tbTagName"
        Me.tbTagName.ReadOnly = True
        Me.hpMain.SetShowHelp(Me.tbTagName, CType(resources.GetObject("tbTagName.ShowHelp"), Boolean))
        Me.tbTagName.TabStop = False
        '
        'Label36
        '
        resources.ApplyResources(Me.Label36, "Label36")
        Me.Label36.Name = "Label36"
        Me.hpMain.SetShowHelp(Me.Label36, CType(resources.GetObject("Label36.ShowHelp"), Boolean))
        '
        'Label35
        '
        resources.ApplyResources(Me.Label35, "Label35")
        Me.Label35.Name = "Label35"
        Me.hpMain.SetShowHelp(Me.Label35, CType(resources.GetObject("Label35.ShowHelp"), Boolean))
        '
        'Label34
        '
        resources.ApplyResources(Me.Label34, "Label34")
        Me.Label34.Name = "Label34"
        Me.hpMain.SetShowHelp(Me.Label34, CType(resources.GetObject("Label34.ShowHelp"), Boolean))
        '
        'cbTagSortAlbumArtist
        '
        resources.ApplyResources(Me.cbTagSortAlbumArtist, "cbTagSortAlbumArtist")
        Me.cbTagSortAlbumArtist.Name = "cbTagSortAlbumArtist"
        Me.hpMain.SetShowHelp(Me.cbTagSortAlbumArtist, CType(resources.GetObject("cbTagSortAlbumArtist.ShowHelp"), Boolean))
        Me.cbTagSortAlbumArtist.UseVisualStyleBackColor = True
        '
        'cbTagSortAlbum
        '
        resources.ApplyResources(Me.cbTagSortAlbum, "cbTagSortAlbum")
        Me.cbTagSortAlbum.Name = "cbTagSortAlbum"
        Me.hpMain.SetShowHelp(Me.cbTagSortAlbum, CType(resources.GetObject("cbTagSortAlbum.ShowHelp"), Boolean))
        Me.cbTagSortAlbum.UseVisualStyleBackColor = True
        '
        'cbTagSortShow
        '
        resources.ApplyResources(Me.cbTagSortShow, "cbTagSortShow")
        Me.cbTagSortShow.Name = "cbTagSortShow"
        Me.hpMain.SetShowHelp(Me.cbTagSortShow, CType(resources.GetObject("cbTagSortShow.ShowHelp"), Boolean))
        Me.cbTagSortShow.UseVisualStyleBackColor = True
        '
        'cbTagSortName
        '
        resources.ApplyResources(Me.cbTagSortName, "cbTagSortName")
        Me.cbTagSortName.Name = "cbTagSortName"
        Me.hpMain.SetShowHelp(Me.cbTagSortName, CType(resources.GetObject("cbTagSortName.ShowHelp"), Boolean))
        Me.cbTagSortName.UseVisualStyleBackColor = True
        '
        'TabChapters
        '
        Me.TabChapters.BackColor = System.Drawing.Color.Gainsboro
        Me.TabChapters.Controls.Add(Me.btnCG)
        Me.TabChapters.Controls.Add(Me.btnMetaX)
        Me.TabChapters.Controls.Add(Me.btnChapterExport)
        Me.TabChapters.Controls.Add(Me.btnOGG)
        Me.TabChapters.Controls.Add(Me.btnChapEvenLen)
        Me.TabChapters.Controls.Add(Me.tbChapFixedLen)
        Me.TabChapters.Controls.Add(Me.btnChapFixedLen)
        Me.TabChapters.Controls.Add(Me.btnChapTitles)
        Me.TabChapters.Controls.Add(Me.btnChapterXML)
        Me.TabChapters.Controls.Add(Me.btnChapterDB)
        Me.TabChapters.Controls.Add(Me.btnChapDelete)
        Me.TabChapters.Controls.Add(Me.dgvChapters)
        Me.TabChapters.Controls.Add(Me.btnChapReset)
        Me.TabChapters.Controls.Add(Me.btnChapMerge)
        Me.TabChapters.Controls.Add(Me.btnChapSplit)
        Me.TabChapters.Controls.Add(Me.cbChapters)
        resources.ApplyResources(Me.TabChapters, "TabChapters")
        Me.TabChapters.Name = "TabChapters"
        Me.hpMain.SetShowHelp(Me.TabChapters, CType(resources.GetObject("TabChapters.ShowHelp"), Boolean))
        '
        'btnCG
        '
        resources.ApplyResources(Me.btnCG, "btnCG")
        Me.btnCG.Name = "btnCG"
        Me.hpMain.SetShowHelp(Me.btnCG, CType(resources.GetObject("btnCG.ShowHelp"), Boolean))
        Me.btnCG.UseCompatibleTextRendering = True
        Me.btnCG.UseVisualStyleBackColor = True
        '
        'btnMetaX
        '
        resources.ApplyResources(Me.btnMetaX, "btnMetaX")
        Me.btnMetaX.Name = "btnMetaX"
        Me.hpMain.SetShowHelp(Me.btnMetaX, CType(resources.GetObject("btnMetaX.ShowHelp"), Boolean))
        Me.btnMetaX.UseCompatibleTextRendering = True
        Me.btnMetaX.UseVisualStyleBackColor = True
        '
        'btnChapterExport
        '
        resources.ApplyResources(Me.btnChapterExport, "btnChapterExport")
        Me.btnChapterExport.Name = "btnChapterExport"
        Me.hpMain.SetShowHelp(Me.btnChapterExport, CType(resources.GetObject("btnChapterExport.ShowHelp"), Boolean))
        Me.btnChapterExport.UseCompatibleTextRendering = True
        Me.btnChapterExport.UseVisualStyleBackColor = True
        '
        'btnOGG
        '
        resources.ApplyResources(Me.btnOGG, "btnOGG")
        Me.btnOGG.Name = "btnOGG"
        Me.hpMain.SetShowHelp(Me.btnOGG, CType(resources.GetObject("btnOGG.ShowHelp"), Boolean))
        Me.btnOGG.UseCompatibleTextRendering = True
        Me.btnOGG.UseVisualStyleBackColor = True
        '
        'btnChapEvenLen
        '
        resources.ApplyResources(Me.btnChapEvenLen, "btnChapEvenLen")
        Me.btnChapEvenLen.Name = "btnChapEvenLen"
        Me.hpMain.SetShowHelp(Me.btnChapEvenLen, CType(resources.GetObject("btnChapEvenLen.ShowHelp"), Boolean))
        Me.btnChapEvenLen.UseVisualStyleBackColor = True
        '
        'tbChapFixedLen
        '
        resources.ApplyResources(Me.tbChapFixedLen, "tbChapFixedLen")
        Me.tbChapFixedLen.Name = "tbChapFixedLen"
        Me.hpMain.SetShowHelp(Me.tbChapFixedLen, CType(resources.GetObject("tbChapFixedLen.ShowHelp"), Boolean))
        '
        'btnChapFixedLen
        '
        resources.ApplyResources(Me.btnChapFixedLen, "btnChapFixedLen")
        Me.btnChapFixedLen.Name = "btnChapFixedLen"
        Me.hpMain.SetShowHelp(Me.btnChapFixedLen, CType(resources.GetObject("btnChapFixedLen.ShowHelp"), Boolean))
        Me.btnChapFixedLen.UseVisualStyleBackColor = True
        '
        'btnChapTitles
        '
        resources.ApplyResources(Me.btnChapTitles, "btnChapTitles")
        Me.btnChapTitles.Name = "btnChapTitles"
        Me.hpMain.SetShowHelp(Me.btnChapTitles, CType(resources.GetObject("btnChapTitles.ShowHelp"), Boolean))
        Me.btnChapTitles.UseCompatibleTextRendering = True
        Me.btnChapTitles.UseVisualStyleBackColor = True
        '
        'btnChapterXML
        '
        resources.ApplyResources(Me.btnChapterXML, "btnChapterXML")
        Me.btnChapterXML.Name = "btnChapterXML"
        Me.hpMain.SetShowHelp(Me.btnChapterXML, CType(resources.GetObject("btnChapterXML.ShowHelp"), Boolean))
        Me.btnChapterXML.UseCompatibleTextRendering = True
        Me.btnChapterXML.UseVisualStyleBackColor = True
        '
        'btnChapterDB
        '
        resources.ApplyResources(Me.btnChapterDB, "btnChapterDB")
        Me.btnChapterDB.Name = "btnChapterDB"
        Me.hpMain.SetShowHelp(Me.btnChapterDB, CType(resources.GetObject("btnChapterDB.ShowHelp"), Boolean))
        Me.btnChapterDB.UseCompatibleTextRendering = True
        Me.btnChapterDB.UseVisualStyleBackColor = True
        '
        'btnChapDelete
        '
        resources.ApplyResources(Me.btnChapDelete, "btnChapDelete")
        Me.btnChapDelete.Name = "btnChapDelete"
        Me.hpMain.SetShowHelp(Me.btnChapDelete, CType(resources.GetObject("btnChapDelete.ShowHelp"), Boolean))
        Me.btnChapDelete.UseCompatibleTextRendering = True
        Me.btnChapDelete.UseVisualStyleBackColor = True
        '
        'dgvChapters
        '
        Me.dgvChapters.AllowDrop = True
        Me.dgvChapters.AllowUserToAddRows = False
        Me.dgvChapters.AllowUserToDeleteRows = False
        resources.ApplyResources(Me.dgvChapters, "dgvChapters")
        Me.dgvChapters.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3, Me.Column4})
        Me.dgvChapters.MultiSelect = False
        Me.dgvChapters.Name = "dgvChapters"
        Me.dgvChapters.RowTemplate.Height = 24
        Me.dgvChapters.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.hpMain.SetShowHelp(Me.dgvChapters, CType(resources.GetObject("dgvChapters.ShowHelp"), Boolean))
        '
        'Column1
        '
        Me.Column1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle4.Format = "N0"
        DataGridViewCellStyle4.NullValue = Nothing
        Me.Column1.DefaultCellStyle = DataGridViewCellStyle4
        resources.ApplyResources(Me.Column1, "Column1")
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        '
        'Column2
        '
        Me.Column2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        resources.ApplyResources(Me.Column2, "Column2")
        Me.Column2.Name = "Column2"
        '
        'Column3
        '
        Me.Column3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle5.Format = "t"
        DataGridViewCellStyle5.NullValue = Nothing
        Me.Column3.DefaultCellStyle = DataGridViewCellStyle5
        resources.ApplyResources(Me.Column3, "Column3")
        Me.Column3.Name = "Column3"
        '
        'Column4
        '
        Me.Column4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle6.Format = "t"
        DataGridViewCellStyle6.NullValue = Nothing
        Me.Column4.DefaultCellStyle = DataGridViewCellStyle6
        resources.ApplyResources(Me.Column4, "Column4")
        Me.Column4.Name = "Column4"
        '
        'btnChapReset
        '
        resources.ApplyResources(Me.btnChapReset, "btnChapReset")
        Me.btnChapReset.Name = "btnChapReset"
        Me.hpMain.SetShowHelp(Me.btnChapReset, CType(resources.GetObject("btnChapReset.ShowHelp"), Boolean))
        Me.btnChapReset.UseVisualStyleBackColor = True
        '
        'btnChapMerge
        '
        resources.ApplyResources(Me.btnChapMerge, "btnChapMerge")
        Me.btnChapMerge.Name = "btnChapMerge"
        Me.hpMain.SetShowHelp(Me.btnChapMerge, CType(resources.GetObject("btnChapMerge.ShowHelp"), Boolean))
        Me.btnChapMerge.UseVisualStyleBackColor = True
        '
        'btnChapSplit
        '
        resources.ApplyResources(Me.btnChapSplit, "btnChapSplit")
        Me.btnChapSplit.Name = "btnChapSplit"
        Me.hpMain.SetShowHelp(Me.btnChapSplit, CType(resources.GetObject("btnChapSplit.ShowHelp"), Boolean))
        Me.btnChapSplit.UseVisualStyleBackColor = True
        '
        'cbChapters
        '
        resources.ApplyResources(Me.cbChapters, "cbChapters")
        Me.cbChapters.Name = "cbChapters"
        Me.hpMain.SetShowHelp(Me.cbChapters, CType(resources.GetObject("cbChapters.ShowHelp"), Boolean))
        Me.cbChapters.UseVisualStyleBackColor = True
        '
        'gbQueue
        '
        resources.ApplyResources(Me.gbQueue, "gbQueue")
        Me.gbQueue.ContextMenuStrip = Me.cmnuWriteQ
        Me.gbQueue.Controls.Add(Me.btnSort)
        Me.gbQueue.Controls.Add(Me.btnCancel)
        Me.gbQueue.Controls.Add(Me.btnClear)
        Me.gbQueue.Controls.Add(Me.lvQueue)
        Me.gbQueue.Name = "gbQueue"
        Me.hpMain.SetShowHelp(Me.gbQueue, CType(resources.GetObject("gbQueue.ShowHelp"), Boolean))
        Me.gbQueue.TabStop = False
        '
        'cmnuWriteQ
        '
        Me.cmnuWriteQ.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmnuDelete, Me.cmnuStatus, Me.cmnuRename, Me.cmnuImportNFO, Me.cmnuImportXML, Me.cmnuImportProfile, Me.cmnuImportvsMeta, Me.cmnuImportJPGs, Me.cmnuRenumber})
        Me.cmnuWriteQ.Name = "ContextMenuStrip1"
        Me.hpMain.SetShowHelp(Me.cmnuWriteQ, CType(resources.GetObject("cmnuWriteQ.ShowHelp"), Boolean))
        resources.ApplyResources(Me.cmnuWriteQ, "cmnuWriteQ")
        '
        'cmnuDelete
        '
        Me.cmnuDelete.Name = "cmnuDelete"
        resources.ApplyResources(Me.cmnuDelete, "cmnuDelete")
        '
        'cmnuStatus
        '
        Me.cmnuStatus.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmnuQueued, Me.cmnuDone})
        Me.cmnuStatus.Name = "cmnuStatus"
        resources.ApplyResources(Me.cmnuStatus, "cmnuStatus")
        '
        'cmnuQueued
        '
        Me.cmnuQueued.Name = "cmnuQueued"
        resources.ApplyResources(Me.cmnuQueued, "cmnuQueued")
        '
        'cmnuDone
        '
        Me.cmnuDone.Name = "cmnuDone"
        resources.ApplyResources(Me.cmnuDone, "cmnuDone")
        '
        'cmnuRename
        '
        Me.cmnuRename.Name = "cmnuRename"
        resources.ApplyResources(Me.cmnuRename, "cmnuRename")
        '
        'cmnuImportNFO
        '
        Me.cmnuImportNFO.Name = "cmnuImportNFO"
        resources.ApplyResources(Me.cmnuImportNFO, "cmnuImportNFO")
        '
        'cmnuImportXML
        '
        Me.cmnuImportXML.Name = "cmnuImportXML"
        resources.ApplyResources(Me.cmnuImportXML, "cmnuImportXML")
        '
        'cmnuImportProfile
        '
        Me.cmnuImportProfile.Name = "cmnuImportProfile"
        resources.ApplyResources(Me.cmnuImportProfile, "cmnuImportProfile")
        '
        'cmnuImportvsMeta
        '
        Me.cmnuImportvsMeta.Name = "cmnuImportvsMeta"
        resources.ApplyResources(Me.cmnuImportvsMeta, "cmnuImportvsMeta")
        '
        'cmnuImportJPGs
        '
        Me.cmnuImportJPGs.Name = "cmnuImportJPGs"
        resources.ApplyResources(Me.cmnuImportJPGs, "cmnuImportJPGs")
        '
        'cmnuRenumber
        '
        Me.cmnuRenumber.Name = "cmnuRenumber"
        resources.ApplyResources(Me.cmnuRenumber, "cmnuRenumber")
        '
        'btnSort
        '
        resources.ApplyResources(Me.btnSort, "btnSort")
        Me.btnSort.Name = "btnSort"
        Me.hpMain.SetShowHelp(Me.btnSort, CType(resources.GetObject("btnSort.ShowHelp"), Boolean))
        Me.btnSort.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.hpMain.SetShowHelp(Me.btnCancel, CType(resources.GetObject("btnCancel.ShowHelp"), Boolean))
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnClear
        '
        resources.ApplyResources(Me.btnClear, "btnClear")
        Me.btnClear.Name = "btnClear"
        Me.hpMain.SetShowHelp(Me.btnClear, CType(resources.GetObject("btnClear.ShowHelp"), Boolean))
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'lvQueue
        '
        Me.lvQueue.Activation = System.Windows.Forms.ItemActivation.OneClick
        resources.ApplyResources(Me.lvQueue, "lvQueue")
        Me.lvQueue.AllowDrop = True
        Me.lvQueue.AutoArrange = False
        Me.lvQueue.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lvQueue.ContextMenuStrip = Me.ContextMenuStrip
        Me.lvQueue.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.hpMain.SetHelpKeyword(Me.lvQueue, resources.GetString("lvQueue.HelpKeyword"))
        Me.hpMain.SetHelpNavigator(Me.lvQueue, CType(resources.GetObject("lvQueue.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.lvQueue.HideSelection = False
        Me.lvQueue.LabelEdit = True
        Me.lvQueue.Name = "lvQueue"
        Me.hpMain.SetShowHelp(Me.lvQueue, CType(resources.GetObject("lvQueue.ShowHelp"), Boolean))
        Me.lvQueue.ShowItemToolTips = True
        Me.lvQueue.UseCompatibleStateImageBehavior = False
        Me.lvQueue.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'lStatus
        '
        resources.ApplyResources(Me.lStatus, "lStatus")
        Me.lStatus.Name = "lStatus"
        Me.hpMain.SetShowHelp(Me.lStatus, CType(resources.GetObject("lStatus.ShowHelp"), Boolean))
        '
        'hpMain
        '
        resources.ApplyResources(Me.hpMain, "hpMain")
        '
        'lbStatus
        '
        resources.ApplyResources(Me.lbStatus, "lbStatus")
        Me.lbStatus.FormattingEnabled = True
        Me.lbStatus.Name = "lbStatus"
        Me.hpMain.SetShowHelp(Me.lbStatus, CType(resources.GetObject("lbStatus.ShowHelp"), Boolean))
        '
        'accesibleMenuStrip
        '
        Me.accesibleMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem})
        resources.ApplyResources(Me.accesibleMenuStrip, "accesibleMenuStrip")
        Me.accesibleMenuStrip.Name = "accesibleMenuStrip"
        Me.hpMain.SetShowHelp(Me.accesibleMenuStrip, CType(resources.GetObject("accesibleMenuStrip.ShowHelp"), Boolean))
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.ToggleToolStripMenuItem, Me.WriteToolStripMenuItem, Me.PreferencesToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        resources.ApplyResources(Me.FileToolStripMenuItem, "FileToolStripMenuItem")
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        resources.ApplyResources(Me.OpenToolStripMenuItem, "OpenToolStripMenuItem")
        '
        'ToggleToolStripMenuItem
        '
        Me.ToggleToolStripMenuItem.Name = "ToggleToolStripMenuItem"
        resources.ApplyResources(Me.ToggleToolStripMenuItem, "ToggleToolStripMenuItem")
        '
        'WriteToolStripMenuItem
        '
        Me.WriteToolStripMenuItem.Name = "WriteToolStripMenuItem"
        resources.ApplyResources(Me.WriteToolStripMenuItem, "WriteToolStripMenuItem")
        '
        'PreferencesToolStripMenuItem
        '
        Me.PreferencesToolStripMenuItem.Name = "PreferencesToolStripMenuItem"
        resources.ApplyResources(Me.PreferencesToolStripMenuItem, "PreferencesToolStripMenuItem")
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        resources.ApplyResources(Me.HelpToolStripMenuItem, "HelpToolStripMenuItem")
        '
        'ni
        '
        resources.ApplyResources(Me.ni, "ni")
        '
        'MainForm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.lbStatus)
        Me.Controls.Add(Me.gbQueue)
        Me.Controls.Add(Me.lStatus)
        Me.Controls.Add(Me.gbMain)
        Me.Controls.Add(Me.gbResults)
        Me.Controls.Add(Me.gbSearch)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Controls.Add(Me.accesibleMenuStrip)
        Me.hpMain.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.hpMain.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.hpMain.SetHelpString(Me, resources.GetString("$this.HelpString"))
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.accesibleMenuStrip
        Me.Name = "MainForm"
        Me.hpMain.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.gbSearch.ResumeLayout(False)
        Me.gbSearch.PerformLayout()
        Me.gbResults.ResumeLayout(False)
        Me.gbMain.ResumeLayout(False)
        Me.tabControl.ResumeLayout(False)
        Me.tabInfo.ResumeLayout(False)
        Me.tabInfo.PerformLayout()
        Me.ContextMenuStrip3.ResumeLayout(False)
        Me.ContextMenuStrip4.ResumeLayout(False)
        CType(Me.pbCover, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.tabVideo.ResumeLayout(False)
        Me.tabVideo.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.tabAdvanced.ResumeLayout(False)
        Me.tabAdvanced.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabSorting.ResumeLayout(False)
        Me.tabSorting.PerformLayout()
        Me.TabChapters.ResumeLayout(False)
        Me.TabChapters.PerformLayout()
        CType(Me.dgvChapters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbQueue.ResumeLayout(False)
        Me.cmnuWriteQ.ResumeLayout(False)
        Me.accesibleMenuStrip.ResumeLayout(False)
        Me.accesibleMenuStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
