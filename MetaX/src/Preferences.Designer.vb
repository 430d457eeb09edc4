Partial Class Preferences
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Preferences))
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.tbData = New System.Windows.Forms.TabPage()
        Me.cbPreferDateInNFO = New System.Windows.Forms.CheckBox()
        Me.cbXBMCOnlyTV = New System.Windows.Forms.CheckBox()
        Me.cbTVDBExactMatch = New System.Windows.Forms.CheckBox()
        Me.btnClearUserGenres = New System.Windows.Forms.Button()
        Me.cbIncludeCharacterName = New System.Windows.Forms.CheckBox()
        Me.cbKodiFilename = New System.Windows.Forms.CheckBox()
        Me.cbFilterSearchOnYear = New System.Windows.Forms.CheckBox()
        Me.cbTVMaze = New System.Windows.Forms.CheckBox()
        Me.cbNoiTunesMatchTV = New System.Windows.Forms.CheckBox()
        Me.tbDateFormat = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbGetiTunes = New System.Windows.Forms.CheckBox()
        Me.btnSearchDown = New System.Windows.Forms.Button()
        Me.btnSearchUp = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lbSearchOrder = New System.Windows.Forms.ListBox()
        Me.cbAiredOverDVD = New System.Windows.Forms.CheckBox()
        Me.cbTMDB = New System.Windows.Forms.CheckBox()
        Me.cbTVDB = New System.Windows.Forms.CheckBox()
        Me.tbLogFile = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.tbMMDirectory = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblFlags = New System.Windows.Forms.Label()
        Me.lbFlags = New System.Windows.Forms.ListBox()
        Me.cbMovieLibrary = New System.Windows.Forms.CheckBox()
        Me.cbSendToITunes = New System.Windows.Forms.CheckBox()
        Me.cbAutoSearch = New System.Windows.Forms.CheckBox()
        Me.tbFile = New System.Windows.Forms.TabPage()
        Me.cbDontWriteCatID = New System.Windows.Forms.CheckBox()
        Me.cbWriteVsMeta = New System.Windows.Forms.CheckBox()
        Me.cbWritePlexHint = New System.Windows.Forms.CheckBox()
        Me.cbXMBCNoTVDate = New System.Windows.Forms.CheckBox()
        Me.cbWriteKodi = New System.Windows.Forms.CheckBox()
        Me.cbRenameSRT = New System.Windows.Forms.CheckBox()
        Me.cbIgnoreTitleInFile = New System.Windows.Forms.CheckBox()
        Me.cbWriteWDTVXML = New System.Windows.Forms.CheckBox()
        Me.cbDirectorForiTunes = New System.Windows.Forms.CheckBox()
        Me.cbWriteNFO = New System.Windows.Forms.CheckBox()
        Me.cbTagAndDeleteTV = New System.Windows.Forms.CheckBox()
        Me.tbTaggedTV = New System.Windows.Forms.TextBox()
        Me.cbTaggedDirTV = New System.Windows.Forms.CheckBox()
        Me.cbXBMC = New System.Windows.Forms.CheckBox()
        Me.cbNetworkStream = New System.Windows.Forms.CheckBox()
        Me.cbTagAndDeleteMovie = New System.Windows.Forms.CheckBox()
        Me.cbTwoDigits = New System.Windows.Forms.CheckBox()
        Me.tbTaggedMovie = New System.Windows.Forms.TextBox()
        Me.cbTaggedDirMovie = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rbtnHomeVideo = New System.Windows.Forms.RadioButton()
        Me.rbtnMovie = New System.Windows.Forms.RadioButton()
        Me.rbtnTV = New System.Windows.Forms.RadioButton()
        Me.rbtnMusic = New System.Windows.Forms.RadioButton()
        Me.rbtnPrompt = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbOriginalsInDeleted = New System.Windows.Forms.CheckBox()
        Me.cbTrash = New System.Windows.Forms.CheckBox()
        Me.tbGeneral = New System.Windows.Forms.TabPage()
        Me.cbDontReadData = New System.Windows.Forms.CheckBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.tbFrameWidth1280p = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.tbFrameWidth720p = New System.Windows.Forms.TextBox()
        Me.cbClearQAfterWrite = New System.Windows.Forms.CheckBox()
        Me.cbWaitOnHungThread = New System.Windows.Forms.CheckBox()
        Me.cbVMCheck = New System.Windows.Forms.CheckBox()
        Me.cbShutdownMetaXAfterWrite = New System.Windows.Forms.CheckBox()
        Me.cbMinimizeToTray = New System.Windows.Forms.CheckBox()
        Me.cbDontEllipActors = New System.Windows.Forms.CheckBox()
        Me.cbIncludeCommentInCheckAll = New System.Windows.Forms.CheckBox()
        Me.cbSetCreation = New System.Windows.Forms.CheckBox()
        Me.cbDontUpdateTimestamp = New System.Windows.Forms.CheckBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cbCheckAll = New System.Windows.Forms.CheckBox()
        Me.cbNoTracks = New System.Windows.Forms.CheckBox()
        Me.cbiTunesSharing = New System.Windows.Forms.CheckBox()
        Me.cbEllipsize = New System.Windows.Forms.CheckBox()
        Me.tbCharSep = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.tbCheckDays = New System.Windows.Forms.TextBox()
        Me.cbShutdownSystemOnWrite = New System.Windows.Forms.CheckBox()
        Me.cbConfirmations = New System.Windows.Forms.CheckBox()
        Me.cbMooWhenDone = New System.Windows.Forms.CheckBox()
        Me.cbDisableArchiving = New System.Windows.Forms.CheckBox()
        Me.mainTab = New System.Windows.Forms.TabControl()
        Me.tbRenaming = New System.Windows.Forms.TabPage()
        Me.cbDontRemoveBrackets = New System.Windows.Forms.CheckBox()
        Me.cbCamelCase = New System.Windows.Forms.CheckBox()
        Me.tbInvalidCharReplacement = New System.Windows.Forms.TextBox()
        Me.cbInvalidChars = New System.Windows.Forms.CheckBox()
        Me.cbStringSubstitution = New System.Windows.Forms.CheckBox()
        Me.dgvSubstitutions = New System.Windows.Forms.DataGridView()
        Me.colString = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReplacement = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tbEpisodeTitleTag = New System.Windows.Forms.TextBox()
        Me.cbEpisodeTitleTagging = New System.Windows.Forms.CheckBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.tbTVTitleTag = New System.Windows.Forms.TextBox()
        Me.tbMovieTitleTag = New System.Windows.Forms.TextBox()
        Me.cbTitleTV = New System.Windows.Forms.CheckBox()
        Me.cbTitleMovies = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbTagTVShow = New System.Windows.Forms.TextBox()
        Me.tbTagMovie = New System.Windows.Forms.TextBox()
        Me.cbTVShow = New System.Windows.Forms.CheckBox()
        Me.cbMovies = New System.Windows.Forms.CheckBox()
        Me.lblFileOrTitle = New System.Windows.Forms.Label()
        Me.tbLinkages = New System.Windows.Forms.TabPage()
        Me.cbForceTVEpToShort = New System.Windows.Forms.CheckBox()
        Me.cbEpNameToTitle = New System.Windows.Forms.CheckBox()
        Me.cbEpNameToSubtitle = New System.Windows.Forms.CheckBox()
        Me.cbForceShortToTVSeriesDesc = New System.Windows.Forms.CheckBox()
        Me.cbDontWriteArtists = New System.Windows.Forms.CheckBox()
        Me.cbForceShowToArtist = New System.Windows.Forms.CheckBox()
        Me.cbLinkTitletoSortTitle = New System.Windows.Forms.CheckBox()
        Me.cbForceSeasonToDisc = New System.Windows.Forms.CheckBox()
        Me.cbForceLongToSubtitle = New System.Windows.Forms.CheckBox()
        Me.cbForceShortToSubtitle = New System.Windows.Forms.CheckBox()
        Me.cbLongToComment = New System.Windows.Forms.CheckBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.cbLinkSortTitle = New System.Windows.Forms.CheckBox()
        Me.cbLinkEpisodetoTrack = New System.Windows.Forms.CheckBox()
        Me.cbLinkArtistsActors = New System.Windows.Forms.CheckBox()
        Me.cbShortToComment = New System.Windows.Forms.CheckBox()
        Me.cbForceLongToShort = New System.Windows.Forms.CheckBox()
        Me.cbShortToLong = New System.Windows.Forms.CheckBox()
        Me.tabParsing = New System.Windows.Forms.TabPage()
        Me.cbUseEpNameOverNumber = New System.Windows.Forms.CheckBox()
        Me.btnMovieEditString = New System.Windows.Forms.Button()
        Me.btnMovieDeleteString = New System.Windows.Forms.Button()
        Me.btnMovieAddString = New System.Windows.Forms.Button()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.lbMovieRemoveStrings = New System.Windows.Forms.ListBox()
        Me.btnTVEditString = New System.Windows.Forms.Button()
        Me.btnTVDeleteString = New System.Windows.Forms.Button()
        Me.btnTVAddString = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lbTVRemoveStrings = New System.Windows.Forms.ListBox()
        Me.cbStripArticlesForSort = New System.Windows.Forms.CheckBox()
        Me.cbStripInfo = New System.Windows.Forms.CheckBox()
        Me.btnMovieEdit = New System.Windows.Forms.Button()
        Me.btnTVEdit = New System.Windows.Forms.Button()
        Me.btnMovieDelete = New System.Windows.Forms.Button()
        Me.btnTVDelete = New System.Windows.Forms.Button()
        Me.btnMovieAdd = New System.Windows.Forms.Button()
        Me.btnTVAdd = New System.Windows.Forms.Button()
        Me.btnMovieDown = New System.Windows.Forms.Button()
        Me.btnMovieUp = New System.Windows.Forms.Button()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.lbMovieRegex = New System.Windows.Forms.ListBox()
        Me.btnTVDown = New System.Windows.Forms.Button()
        Me.btnTVUp = New System.Windows.Forms.Button()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.lbTVRegex = New System.Windows.Forms.ListBox()
        Me.tbCover = New System.Windows.Forms.TabPage()
        Me.cbCoversInAllLanguages = New System.Windows.Forms.CheckBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnDontResize = New System.Windows.Forms.Button()
        Me.rbSize = New System.Windows.Forms.RadioButton()
        Me.nudPercentage = New System.Windows.Forms.NumericUpDown()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.tbHeight = New System.Windows.Forms.TextBox()
        Me.rbPercentage = New System.Windows.Forms.RadioButton()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.cbAspect = New System.Windows.Forms.CheckBox()
        Me.tbWidth = New System.Windows.Forms.TextBox()
        Me.cbUseEpisodeCover = New System.Windows.Forms.CheckBox()
        Me.cbUseGenericNames = New System.Windows.Forms.CheckBox()
        Me.cbSaveCover = New System.Windows.Forms.CheckBox()
        Me.cbUseiTunesCover = New System.Windows.Forms.CheckBox()
        Me.cbWarnOnNotSquare = New System.Windows.Forms.CheckBox()
        Me.tbLanguage = New System.Windows.Forms.TabPage()
        Me.btnCustomRatings = New System.Windows.Forms.Button()
        Me.btnDel = New System.Windows.Forms.Button()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnDown = New System.Windows.Forms.Button()
        Me.btnUp = New System.Windows.Forms.Button()
        Me.lbChosenRatings = New System.Windows.Forms.ListBox()
        Me.cbSearchCountries = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.lbLanguage = New System.Windows.Forms.ListBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.lbRatings = New System.Windows.Forms.ListBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tbAutoTag = New System.Windows.Forms.TabPage()
        Me.cbDontWriteOnMultiple = New System.Windows.Forms.CheckBox()
        Me.cbClearQAfterAutotagWrite = New System.Windows.Forms.CheckBox()
        Me.cbOnlyUseFirstSource = New System.Windows.Forms.CheckBox()
        Me.cbWriteAfterAutoTag = New System.Windows.Forms.CheckBox()
        Me.cbExitAfterAutoTag = New System.Windows.Forms.CheckBox()
        Me.tbUI = New System.Windows.Forms.TabPage()
        Me.nudMenuSize = New System.Windows.Forms.NumericUpDown()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.btnSelectFont = New System.Windows.Forms.Button()
        Me.cbShowCopy = New System.Windows.Forms.CheckBox()
        Me.cbShowArchive = New System.Windows.Forms.CheckBox()
        Me.cbShowPresets = New System.Windows.Forms.CheckBox()
        Me.cbShowFrameGrabber = New System.Windows.Forms.CheckBox()
        Me.cbShowIMDB = New System.Windows.Forms.CheckBox()
        Me.cbShowCheckAll = New System.Windows.Forms.CheckBox()
        Me.cbShowWrite = New System.Windows.Forms.CheckBox()
        Me.cbShowAutotag = New System.Windows.Forms.CheckBox()
        Me.cbShowWatch = New System.Windows.Forms.CheckBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.cbShowOpenFile = New System.Windows.Forms.CheckBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ttPreferences = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbData.SuspendLayout()
        Me.tbFile.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.tbGeneral.SuspendLayout()
        Me.mainTab.SuspendLayout()
        Me.tbRenaming.SuspendLayout()
        CType(Me.dgvSubstitutions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbLinkages.SuspendLayout()
        Me.tabParsing.SuspendLayout()
        Me.tbCover.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.nudPercentage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbLanguage.SuspendLayout()
        Me.tbAutoTag.SuspendLayout()
        Me.tbUI.SuspendLayout()
        CType(Me.nudMenuSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        resources.ApplyResources(Me.OK_Button, "OK_Button")
        Me.OK_Button.Name = "OK_Button"
        '
        'tbData
        '
        Me.tbData.Controls.Add(Me.cbPreferDateInNFO)
        Me.tbData.Controls.Add(Me.cbXBMCOnlyTV)
        Me.tbData.Controls.Add(Me.cbTVDBExactMatch)
        Me.tbData.Controls.Add(Me.btnClearUserGenres)
        Me.tbData.Controls.Add(Me.cbIncludeCharacterName)
        Me.tbData.Controls.Add(Me.cbKodiFilename)
        Me.tbData.Controls.Add(Me.cbFilterSearchOnYear)
        Me.tbData.Controls.Add(Me.cbTVMaze)
        Me.tbData.Controls.Add(Me.cbNoiTunesMatchTV)
        Me.tbData.Controls.Add(Me.tbDateFormat)
        Me.tbData.Controls.Add(Me.Label1)
        Me.tbData.Controls.Add(Me.cbGetiTunes)
        Me.tbData.Controls.Add(Me.btnSearchDown)
        Me.tbData.Controls.Add(Me.btnSearchUp)
        Me.tbData.Controls.Add(Me.Label10)
        Me.tbData.Controls.Add(Me.lbSearchOrder)
        Me.tbData.Controls.Add(Me.cbAiredOverDVD)
        Me.tbData.Controls.Add(Me.cbTMDB)
        Me.tbData.Controls.Add(Me.cbTVDB)
        Me.tbData.Controls.Add(Me.tbLogFile)
        Me.tbData.Controls.Add(Me.Label6)
        Me.tbData.Controls.Add(Me.tbMMDirectory)
        Me.tbData.Controls.Add(Me.Label4)
        Me.tbData.Controls.Add(Me.lblFlags)
        Me.tbData.Controls.Add(Me.lbFlags)
        Me.tbData.Controls.Add(Me.cbMovieLibrary)
        Me.tbData.Controls.Add(Me.cbSendToITunes)
        Me.tbData.Controls.Add(Me.cbAutoSearch)
        resources.ApplyResources(Me.tbData, "tbData")
        Me.tbData.Name = "tbData"
        Me.tbData.UseVisualStyleBackColor = True
        '
        'cbPreferDateInNFO
        '
        resources.ApplyResources(Me.cbPreferDateInNFO, "cbPreferDateInNFO")
        Me.cbPreferDateInNFO.Name = "cbPreferDateInNFO"
        Me.cbPreferDateInNFO.UseVisualStyleBackColor = True
        '
        'cbXBMCOnlyTV
        '
        resources.ApplyResources(Me.cbXBMCOnlyTV, "cbXBMCOnlyTV")
        Me.cbXBMCOnlyTV.Name = "cbXBMCOnlyTV"
        Me.ttPreferences.SetToolTip(Me.cbXBMCOnlyTV, resources.GetString("cbXBMCOnlyTV.ToolTip"))
        Me.cbXBMCOnlyTV.UseVisualStyleBackColor = True
        '
        'cbTVDBExactMatch
        '
        resources.ApplyResources(Me.cbTVDBExactMatch, "cbTVDBExactMatch")
        Me.cbTVDBExactMatch.Name = "cbTVDBExactMatch"
        Me.cbTVDBExactMatch.UseVisualStyleBackColor = True
        '
        'btnClearUserGenres
        '
        resources.ApplyResources(Me.btnClearUserGenres, "btnClearUserGenres")
        Me.btnClearUserGenres.Name = "btnClearUserGenres"
        Me.ttPreferences.SetToolTip(Me.btnClearUserGenres, resources.GetString("btnClearUserGenres.ToolTip"))
        Me.btnClearUserGenres.UseVisualStyleBackColor = True
        '
        'cbIncludeCharacterName
        '
        resources.ApplyResources(Me.cbIncludeCharacterName, "cbIncludeCharacterName")
        Me.cbIncludeCharacterName.Name = "cbIncludeCharacterName"
        Me.ttPreferences.SetToolTip(Me.cbIncludeCharacterName, resources.GetString("cbIncludeCharacterName.ToolTip"))
        Me.cbIncludeCharacterName.UseVisualStyleBackColor = True
        '
        'cbKodiFilename
        '
        resources.ApplyResources(Me.cbKodiFilename, "cbKodiFilename")
        Me.cbKodiFilename.Name = "cbKodiFilename"
        Me.ttPreferences.SetToolTip(Me.cbKodiFilename, resources.GetString("cbKodiFilename.ToolTip"))
        Me.cbKodiFilename.UseVisualStyleBackColor = True
        '
        'cbFilterSearchOnYear
        '
        resources.ApplyResources(Me.cbFilterSearchOnYear, "cbFilterSearchOnYear")
        Me.cbFilterSearchOnYear.Name = "cbFilterSearchOnYear"
        Me.ttPreferences.SetToolTip(Me.cbFilterSearchOnYear, resources.GetString("cbFilterSearchOnYear.ToolTip"))
        Me.cbFilterSearchOnYear.UseVisualStyleBackColor = True
        '
        'cbTVMaze
        '
        resources.ApplyResources(Me.cbTVMaze, "cbTVMaze")
        Me.cbTVMaze.Name = "cbTVMaze"
        Me.cbTVMaze.UseVisualStyleBackColor = True
        '
        'cbNoiTunesMatchTV
        '
        resources.ApplyResources(Me.cbNoiTunesMatchTV, "cbNoiTunesMatchTV")
        Me.cbNoiTunesMatchTV.Name = "cbNoiTunesMatchTV"
        Me.cbNoiTunesMatchTV.UseVisualStyleBackColor = True
        '
        'tbDateFormat
        '
        resources.ApplyResources(Me.tbDateFormat, "tbDateFormat")
        Me.tbDateFormat.Name = "tbDateFormat"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'cbGetiTunes
        '
        resources.ApplyResources(Me.cbGetiTunes, "cbGetiTunes")
        Me.cbGetiTunes.Name = "cbGetiTunes"
        Me.cbGetiTunes.UseVisualStyleBackColor = True
        '
        'btnSearchDown
        '
        resources.ApplyResources(Me.btnSearchDown, "btnSearchDown")
        Me.btnSearchDown.Name = "btnSearchDown"
        Me.btnSearchDown.UseVisualStyleBackColor = True
        '
        'btnSearchUp
        '
        resources.ApplyResources(Me.btnSearchUp, "btnSearchUp")
        Me.btnSearchUp.Name = "btnSearchUp"
        Me.btnSearchUp.UseVisualStyleBackColor = True
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'lbSearchOrder
        '
        Me.lbSearchOrder.AllowDrop = True
        resources.ApplyResources(Me.lbSearchOrder, "lbSearchOrder")
        Me.lbSearchOrder.Name = "lbSearchOrder"
        '
        'cbAiredOverDVD
        '
        resources.ApplyResources(Me.cbAiredOverDVD, "cbAiredOverDVD")
        Me.cbAiredOverDVD.Name = "cbAiredOverDVD"
        Me.ttPreferences.SetToolTip(Me.cbAiredOverDVD, resources.GetString("cbAiredOverDVD.ToolTip"))
        Me.cbAiredOverDVD.UseVisualStyleBackColor = True
        '
        'cbTMDB
        '
        resources.ApplyResources(Me.cbTMDB, "cbTMDB")
        Me.cbTMDB.Name = "cbTMDB"
        Me.cbTMDB.UseVisualStyleBackColor = True
        '
        'cbTVDB
        '
        resources.ApplyResources(Me.cbTVDB, "cbTVDB")
        Me.cbTVDB.Name = "cbTVDB"
        Me.cbTVDB.UseVisualStyleBackColor = True
        '
        'tbLogFile
        '
        resources.ApplyResources(Me.tbLogFile, "tbLogFile")
        Me.tbLogFile.Name = "tbLogFile"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'tbMMDirectory
        '
        resources.ApplyResources(Me.tbMMDirectory, "tbMMDirectory")
        Me.tbMMDirectory.Name = "tbMMDirectory"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'lblFlags
        '
        resources.ApplyResources(Me.lblFlags, "lblFlags")
        Me.lblFlags.Name = "lblFlags"
        '
        'lbFlags
        '
        resources.ApplyResources(Me.lbFlags, "lbFlags")
        Me.lbFlags.Items.AddRange(New Object() {resources.GetString("lbFlags.Items"), resources.GetString("lbFlags.Items1"), resources.GetString("lbFlags.Items2"), resources.GetString("lbFlags.Items3")})
        Me.lbFlags.Name = "lbFlags"
        Me.lbFlags.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.ttPreferences.SetToolTip(Me.lbFlags, resources.GetString("lbFlags.ToolTip"))
        '
        'cbMovieLibrary
        '
        resources.ApplyResources(Me.cbMovieLibrary, "cbMovieLibrary")
        Me.cbMovieLibrary.Name = "cbMovieLibrary"
        Me.ttPreferences.SetToolTip(Me.cbMovieLibrary, resources.GetString("cbMovieLibrary.ToolTip"))
        Me.cbMovieLibrary.UseVisualStyleBackColor = True
        '
        'cbSendToITunes
        '
        resources.ApplyResources(Me.cbSendToITunes, "cbSendToITunes")
        Me.cbSendToITunes.Name = "cbSendToITunes"
        Me.ttPreferences.SetToolTip(Me.cbSendToITunes, resources.GetString("cbSendToITunes.ToolTip"))
        Me.cbSendToITunes.UseVisualStyleBackColor = True
        '
        'cbAutoSearch
        '
        resources.ApplyResources(Me.cbAutoSearch, "cbAutoSearch")
        Me.cbAutoSearch.Name = "cbAutoSearch"
        Me.ttPreferences.SetToolTip(Me.cbAutoSearch, resources.GetString("cbAutoSearch.ToolTip"))
        Me.cbAutoSearch.UseVisualStyleBackColor = True
        '
        'tbFile
        '
        Me.tbFile.Controls.Add(Me.cbDontWriteCatID)
        Me.tbFile.Controls.Add(Me.cbWriteVsMeta)
        Me.tbFile.Controls.Add(Me.cbWritePlexHint)
        Me.tbFile.Controls.Add(Me.cbXMBCNoTVDate)
        Me.tbFile.Controls.Add(Me.cbWriteKodi)
        Me.tbFile.Controls.Add(Me.cbRenameSRT)
        Me.tbFile.Controls.Add(Me.cbIgnoreTitleInFile)
        Me.tbFile.Controls.Add(Me.cbWriteWDTVXML)
        Me.tbFile.Controls.Add(Me.cbDirectorForiTunes)
        Me.tbFile.Controls.Add(Me.cbWriteNFO)
        Me.tbFile.Controls.Add(Me.cbTagAndDeleteTV)
        Me.tbFile.Controls.Add(Me.tbTaggedTV)
        Me.tbFile.Controls.Add(Me.cbTaggedDirTV)
        Me.tbFile.Controls.Add(Me.cbXBMC)
        Me.tbFile.Controls.Add(Me.cbNetworkStream)
        Me.tbFile.Controls.Add(Me.cbTagAndDeleteMovie)
        Me.tbFile.Controls.Add(Me.cbTwoDigits)
        Me.tbFile.Controls.Add(Me.tbTaggedMovie)
        Me.tbFile.Controls.Add(Me.cbTaggedDirMovie)
        Me.tbFile.Controls.Add(Me.GroupBox1)
        Me.tbFile.Controls.Add(Me.cbOriginalsInDeleted)
        Me.tbFile.Controls.Add(Me.cbTrash)
        resources.ApplyResources(Me.tbFile, "tbFile")
        Me.tbFile.Name = "tbFile"
        Me.tbFile.UseVisualStyleBackColor = True
        '
        'cbDontWriteCatID
        '
        resources.ApplyResources(Me.cbDontWriteCatID, "cbDontWriteCatID")
        Me.cbDontWriteCatID.Name = "cbDontWriteCatID"
        Me.ttPreferences.SetToolTip(Me.cbDontWriteCatID, resources.GetString("cbDontWriteCatID.ToolTip"))
        Me.cbDontWriteCatID.UseVisualStyleBackColor = True
        '
        'cbWriteVsMeta
        '
        resources.ApplyResources(Me.cbWriteVsMeta, "cbWriteVsMeta")
        Me.cbWriteVsMeta.Name = "cbWriteVsMeta"
        Me.ttPreferences.SetToolTip(Me.cbWriteVsMeta, resources.GetString("cbWriteVsMeta.ToolTip"))
        Me.cbWriteVsMeta.UseVisualStyleBackColor = True
        '
        'cbWritePlexHint
        '
        resources.ApplyResources(Me.cbWritePlexHint, "cbWritePlexHint")
        Me.cbWritePlexHint.Name = "cbWritePlexHint"
        Me.ttPreferences.SetToolTip(Me.cbWritePlexHint, resources.GetString("cbWritePlexHint.ToolTip"))
        Me.cbWritePlexHint.UseVisualStyleBackColor = True
        '
        'cbXMBCNoTVDate
        '
        resources.ApplyResources(Me.cbXMBCNoTVDate, "cbXMBCNoTVDate")
        Me.cbXMBCNoTVDate.Name = "cbXMBCNoTVDate"
        Me.ttPreferences.SetToolTip(Me.cbXMBCNoTVDate, resources.GetString("cbXMBCNoTVDate.ToolTip"))
        Me.cbXMBCNoTVDate.UseVisualStyleBackColor = True
        '
        'cbWriteKodi
        '
        resources.ApplyResources(Me.cbWriteKodi, "cbWriteKodi")
        Me.cbWriteKodi.Name = "cbWriteKodi"
        Me.ttPreferences.SetToolTip(Me.cbWriteKodi, resources.GetString("cbWriteKodi.ToolTip"))
        Me.cbWriteKodi.UseVisualStyleBackColor = True
        '
        'cbRenameSRT
        '
        resources.ApplyResources(Me.cbRenameSRT, "cbRenameSRT")
        Me.cbRenameSRT.Name = "cbRenameSRT"
        Me.ttPreferences.SetToolTip(Me.cbRenameSRT, resources.GetString("cbRenameSRT.ToolTip"))
        Me.cbRenameSRT.UseVisualStyleBackColor = True
        '
        'cbIgnoreTitleInFile
        '
        resources.ApplyResources(Me.cbIgnoreTitleInFile, "cbIgnoreTitleInFile")
        Me.cbIgnoreTitleInFile.Name = "cbIgnoreTitleInFile"
        Me.ttPreferences.SetToolTip(Me.cbIgnoreTitleInFile, resources.GetString("cbIgnoreTitleInFile.ToolTip"))
        Me.cbIgnoreTitleInFile.UseVisualStyleBackColor = True
        '
        'cbWriteWDTVXML
        '
        resources.ApplyResources(Me.cbWriteWDTVXML, "cbWriteWDTVXML")
        Me.cbWriteWDTVXML.Name = "cbWriteWDTVXML"
        Me.ttPreferences.SetToolTip(Me.cbWriteWDTVXML, resources.GetString("cbWriteWDTVXML.ToolTip"))
        Me.cbWriteWDTVXML.UseVisualStyleBackColor = True
        '
        'cbDirectorForiTunes
        '
        resources.ApplyResources(Me.cbDirectorForiTunes, "cbDirectorForiTunes")
        Me.cbDirectorForiTunes.Name = "cbDirectorForiTunes"
        Me.ttPreferences.SetToolTip(Me.cbDirectorForiTunes, resources.GetString("cbDirectorForiTunes.ToolTip"))
        Me.cbDirectorForiTunes.UseVisualStyleBackColor = True
        '
        'cbWriteNFO
        '
        resources.ApplyResources(Me.cbWriteNFO, "cbWriteNFO")
        Me.cbWriteNFO.Name = "cbWriteNFO"
        Me.ttPreferences.SetToolTip(Me.cbWriteNFO, resources.GetString("cbWriteNFO.ToolTip"))
        Me.cbWriteNFO.UseVisualStyleBackColor = True
        '
        'cbTagAndDeleteTV
        '
        resources.ApplyResources(Me.cbTagAndDeleteTV, "cbTagAndDeleteTV")
        Me.cbTagAndDeleteTV.Name = "cbTagAndDeleteTV"
        Me.cbTagAndDeleteTV.UseVisualStyleBackColor = True
        '
        'tbTaggedTV
        '
        resources.ApplyResources(Me.tbTaggedTV, "tbTaggedTV")
        Me.tbTaggedTV.Name = "tbTaggedTV"
        '
        'cbTaggedDirTV
        '
        resources.ApplyResources(Me.cbTaggedDirTV, "cbTaggedDirTV")
        Me.cbTaggedDirTV.Name = "cbTaggedDirTV"
        Me.ttPreferences.SetToolTip(Me.cbTaggedDirTV, resources.GetString("cbTaggedDirTV.ToolTip"))
        Me.cbTaggedDirTV.UseVisualStyleBackColor = True
        '
        'cbXBMC
        '
        resources.ApplyResources(Me.cbXBMC, "cbXBMC")
        Me.cbXBMC.Name = "cbXBMC"
        Me.ttPreferences.SetToolTip(Me.cbXBMC, resources.GetString("cbXBMC.ToolTip"))
        Me.cbXBMC.UseVisualStyleBackColor = True
        '
        'cbNetworkStream
        '
        resources.ApplyResources(Me.cbNetworkStream, "cbNetworkStream")
        Me.cbNetworkStream.Name = "cbNetworkStream"
        Me.ttPreferences.SetToolTip(Me.cbNetworkStream, resources.GetString("cbNetworkStream.ToolTip"))
        Me.cbNetworkStream.UseVisualStyleBackColor = True
        '
        'cbTagAndDeleteMovie
        '
        resources.ApplyResources(Me.cbTagAndDeleteMovie, "cbTagAndDeleteMovie")
        Me.cbTagAndDeleteMovie.Name = "cbTagAndDeleteMovie"
        Me.cbTagAndDeleteMovie.UseVisualStyleBackColor = True
        '
        'cbTwoDigits
        '
        resources.ApplyResources(Me.cbTwoDigits, "cbTwoDigits")
        Me.cbTwoDigits.Name = "cbTwoDigits"
        Me.ttPreferences.SetToolTip(Me.cbTwoDigits, resources.GetString("cbTwoDigits.ToolTip"))
        Me.cbTwoDigits.UseVisualStyleBackColor = True
        '
        'tbTaggedMovie
        '
        resources.ApplyResources(Me.tbTaggedMovie, "tbTaggedMovie")
        Me.tbTaggedMovie.Name = "tbTaggedMovie"
        '
        'cbTaggedDirMovie
        '
        resources.ApplyResources(Me.cbTaggedDirMovie, "cbTaggedDirMovie")
        Me.cbTaggedDirMovie.Name = "cbTaggedDirMovie"
        Me.ttPreferences.SetToolTip(Me.cbTaggedDirMovie, resources.GetString("cbTaggedDirMovie.ToolTip"))
        Me.cbTaggedDirMovie.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbtnHomeVideo)
        Me.GroupBox1.Controls.Add(Me.rbtnMovie)
        Me.GroupBox1.Controls.Add(Me.rbtnTV)
        Me.GroupBox1.Controls.Add(Me.rbtnMusic)
        Me.GroupBox1.Controls.Add(Me.rbtnPrompt)
        Me.GroupBox1.Controls.Add(Me.Label2)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'rbtnHomeVideo
        '
        resources.ApplyResources(Me.rbtnHomeVideo, "rbtnHomeVideo")
        Me.rbtnHomeVideo.Name = "rbtnHomeVideo"
        Me.rbtnHomeVideo.TabStop = True
        Me.rbtnHomeVideo.UseVisualStyleBackColor = True
        '
        'rbtnMovie
        '
        resources.ApplyResources(Me.rbtnMovie, "rbtnMovie")
        Me.rbtnMovie.Name = "rbtnMovie"
        Me.rbtnMovie.TabStop = True
        Me.rbtnMovie.UseVisualStyleBackColor = True
        '
        'rbtnTV
        '
        resources.ApplyResources(Me.rbtnTV, "rbtnTV")
        Me.rbtnTV.Name = "rbtnTV"
        Me.rbtnTV.TabStop = True
        Me.rbtnTV.UseVisualStyleBackColor = True
        '
        'rbtnMusic
        '
        resources.ApplyResources(Me.rbtnMusic, "rbtnMusic")
        Me.rbtnMusic.Name = "rbtnMusic"
        Me.rbtnMusic.TabStop = True
        Me.rbtnMusic.UseVisualStyleBackColor = True
        '
        'rbtnPrompt
        '
        resources.ApplyResources(Me.rbtnPrompt, "rbtnPrompt")
        Me.rbtnPrompt.Checked = True
        Me.rbtnPrompt.Name = "rbtnPrompt"
        Me.rbtnPrompt.TabStop = True
        Me.rbtnPrompt.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'cbOriginalsInDeleted
        '
        resources.ApplyResources(Me.cbOriginalsInDeleted, "cbOriginalsInDeleted")
        Me.cbOriginalsInDeleted.Name = "cbOriginalsInDeleted"
        Me.ttPreferences.SetToolTip(Me.cbOriginalsInDeleted, resources.GetString("cbOriginalsInDeleted.ToolTip"))
        Me.cbOriginalsInDeleted.UseVisualStyleBackColor = True
        '
        'cbTrash
        '
        resources.ApplyResources(Me.cbTrash, "cbTrash")
        Me.cbTrash.Name = "cbTrash"
        Me.ttPreferences.SetToolTip(Me.cbTrash, resources.GetString("cbTrash.ToolTip"))
        Me.cbTrash.UseVisualStyleBackColor = True
        '
        'tbGeneral
        '
        Me.tbGeneral.Controls.Add(Me.cbDontReadData)
        Me.tbGeneral.Controls.Add(Me.Label24)
        Me.tbGeneral.Controls.Add(Me.tbFrameWidth1280p)
        Me.tbGeneral.Controls.Add(Me.Label23)
        Me.tbGeneral.Controls.Add(Me.tbFrameWidth720p)
        Me.tbGeneral.Controls.Add(Me.cbClearQAfterWrite)
        Me.tbGeneral.Controls.Add(Me.cbWaitOnHungThread)
        Me.tbGeneral.Controls.Add(Me.cbVMCheck)
        Me.tbGeneral.Controls.Add(Me.cbShutdownMetaXAfterWrite)
        Me.tbGeneral.Controls.Add(Me.cbMinimizeToTray)
        Me.tbGeneral.Controls.Add(Me.cbDontEllipActors)
        Me.tbGeneral.Controls.Add(Me.cbIncludeCommentInCheckAll)
        Me.tbGeneral.Controls.Add(Me.cbSetCreation)
        Me.tbGeneral.Controls.Add(Me.cbDontUpdateTimestamp)
        Me.tbGeneral.Controls.Add(Me.Label11)
        Me.tbGeneral.Controls.Add(Me.cbCheckAll)
        Me.tbGeneral.Controls.Add(Me.cbNoTracks)
        Me.tbGeneral.Controls.Add(Me.cbiTunesSharing)
        Me.tbGeneral.Controls.Add(Me.cbEllipsize)
        Me.tbGeneral.Controls.Add(Me.tbCharSep)
        Me.tbGeneral.Controls.Add(Me.Label8)
        Me.tbGeneral.Controls.Add(Me.Label7)
        Me.tbGeneral.Controls.Add(Me.tbCheckDays)
        Me.tbGeneral.Controls.Add(Me.cbShutdownSystemOnWrite)
        Me.tbGeneral.Controls.Add(Me.cbConfirmations)
        Me.tbGeneral.Controls.Add(Me.cbMooWhenDone)
        Me.tbGeneral.Controls.Add(Me.cbDisableArchiving)
        resources.ApplyResources(Me.tbGeneral, "tbGeneral")
        Me.tbGeneral.Name = "tbGeneral"
        Me.tbGeneral.UseVisualStyleBackColor = True
        '
        'cbDontReadData
        '
        resources.ApplyResources(Me.cbDontReadData, "cbDontReadData")
        Me.cbDontReadData.Name = "cbDontReadData"
        Me.ttPreferences.SetToolTip(Me.cbDontReadData, resources.GetString("cbDontReadData.ToolTip"))
        Me.cbDontReadData.UseVisualStyleBackColor = True
        '
        'Label24
        '
        resources.ApplyResources(Me.Label24, "Label24")
        Me.Label24.Name = "Label24"
        Me.ttPreferences.SetToolTip(Me.Label24, resources.GetString("Label24.ToolTip"))
        '
        'tbFrameWidth1280p
        '
        resources.ApplyResources(Me.tbFrameWidth1280p, "tbFrameWidth1280p")
        Me.tbFrameWidth1280p.Name = "tbFrameWidth1280p"
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.Name = "Label23"
        Me.ttPreferences.SetToolTip(Me.Label23, resources.GetString("Label23.ToolTip"))
        '
        'tbFrameWidth720p
        '
        resources.ApplyResources(Me.tbFrameWidth720p, "tbFrameWidth720p")
        Me.tbFrameWidth720p.Name = "tbFrameWidth720p"
        '
        'cbClearQAfterWrite
        '
        resources.ApplyResources(Me.cbClearQAfterWrite, "cbClearQAfterWrite")
        Me.cbClearQAfterWrite.Name = "cbClearQAfterWrite"
        Me.ttPreferences.SetToolTip(Me.cbClearQAfterWrite, resources.GetString("cbClearQAfterWrite.ToolTip"))
        Me.cbClearQAfterWrite.UseVisualStyleBackColor = True
        '
        'cbWaitOnHungThread
        '
        resources.ApplyResources(Me.cbWaitOnHungThread, "cbWaitOnHungThread")
        Me.cbWaitOnHungThread.Name = "cbWaitOnHungThread"
        Me.ttPreferences.SetToolTip(Me.cbWaitOnHungThread, resources.GetString("cbWaitOnHungThread.ToolTip"))
        Me.cbWaitOnHungThread.UseVisualStyleBackColor = True
        '
        'cbVMCheck
        '
        resources.ApplyResources(Me.cbVMCheck, "cbVMCheck")
        Me.cbVMCheck.Name = "cbVMCheck"
        Me.ttPreferences.SetToolTip(Me.cbVMCheck, resources.GetString("cbVMCheck.ToolTip"))
        Me.cbVMCheck.UseVisualStyleBackColor = True
        '
        'cbShutdownMetaXAfterWrite
        '
        resources.ApplyResources(Me.cbShutdownMetaXAfterWrite, "cbShutdownMetaXAfterWrite")
        Me.cbShutdownMetaXAfterWrite.Name = "cbShutdownMetaXAfterWrite"
        Me.ttPreferences.SetToolTip(Me.cbShutdownMetaXAfterWrite, resources.GetString("cbShutdownMetaXAfterWrite.ToolTip"))
        Me.cbShutdownMetaXAfterWrite.UseVisualStyleBackColor = True
        '
        'cbMinimizeToTray
        '
        resources.ApplyResources(Me.cbMinimizeToTray, "cbMinimizeToTray")
        Me.cbMinimizeToTray.Name = "cbMinimizeToTray"
        Me.ttPreferences.SetToolTip(Me.cbMinimizeToTray, resources.GetString("cbMinimizeToTray.ToolTip"))
        Me.cbMinimizeToTray.UseVisualStyleBackColor = True
        '
        'cbDontEllipActors
        '
        resources.ApplyResources(Me.cbDontEllipActors, "cbDontEllipActors")
        Me.cbDontEllipActors.Name = "cbDontEllipActors"
        Me.ttPreferences.SetToolTip(Me.cbDontEllipActors, resources.GetString("cbDontEllipActors.ToolTip"))
        Me.cbDontEllipActors.UseVisualStyleBackColor = True
        '
        'cbIncludeCommentInCheckAll
        '
        resources.ApplyResources(Me.cbIncludeCommentInCheckAll, "cbIncludeCommentInCheckAll")
        Me.cbIncludeCommentInCheckAll.Name = "cbIncludeCommentInCheckAll"
        Me.ttPreferences.SetToolTip(Me.cbIncludeCommentInCheckAll, resources.GetString("cbIncludeCommentInCheckAll.ToolTip"))
        Me.cbIncludeCommentInCheckAll.UseVisualStyleBackColor = True
        '
        'cbSetCreation
        '
        resources.ApplyResources(Me.cbSetCreation, "cbSetCreation")
        Me.cbSetCreation.Name = "cbSetCreation"
        Me.ttPreferences.SetToolTip(Me.cbSetCreation, resources.GetString("cbSetCreation.ToolTip"))
        Me.cbSetCreation.UseVisualStyleBackColor = True
        '
        'cbDontUpdateTimestamp
        '
        resources.ApplyResources(Me.cbDontUpdateTimestamp, "cbDontUpdateTimestamp")
        Me.cbDontUpdateTimestamp.Name = "cbDontUpdateTimestamp"
        Me.ttPreferences.SetToolTip(Me.cbDontUpdateTimestamp, resources.GetString("cbDontUpdateTimestamp.ToolTip"))
        Me.cbDontUpdateTimestamp.UseVisualStyleBackColor = True
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        Me.ttPreferences.SetToolTip(Me.Label11, resources.GetString("Label11.ToolTip"))
        '
        'cbCheckAll
        '
        resources.ApplyResources(Me.cbCheckAll, "cbCheckAll")
        Me.cbCheckAll.Name = "cbCheckAll"
        Me.ttPreferences.SetToolTip(Me.cbCheckAll, resources.GetString("cbCheckAll.ToolTip"))
        Me.cbCheckAll.UseVisualStyleBackColor = True
        '
        'cbNoTracks
        '
        resources.ApplyResources(Me.cbNoTracks, "cbNoTracks")
        Me.cbNoTracks.Name = "cbNoTracks"
        Me.ttPreferences.SetToolTip(Me.cbNoTracks, resources.GetString("cbNoTracks.ToolTip"))
        Me.cbNoTracks.UseVisualStyleBackColor = True
        '
        'cbiTunesSharing
        '
        resources.ApplyResources(Me.cbiTunesSharing, "cbiTunesSharing")
        Me.cbiTunesSharing.Name = "cbiTunesSharing"
        Me.ttPreferences.SetToolTip(Me.cbiTunesSharing, resources.GetString("cbiTunesSharing.ToolTip"))
        Me.cbiTunesSharing.UseVisualStyleBackColor = True
        '
        'cbEllipsize
        '
        resources.ApplyResources(Me.cbEllipsize, "cbEllipsize")
        Me.cbEllipsize.Name = "cbEllipsize"
        Me.ttPreferences.SetToolTip(Me.cbEllipsize, resources.GetString("cbEllipsize.ToolTip"))
        Me.cbEllipsize.UseVisualStyleBackColor = True
        '
        'tbCharSep
        '
        resources.ApplyResources(Me.tbCharSep, "tbCharSep")
        Me.tbCharSep.Name = "tbCharSep"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        Me.ttPreferences.SetToolTip(Me.Label8, resources.GetString("Label8.ToolTip"))
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'tbCheckDays
        '
        resources.ApplyResources(Me.tbCheckDays, "tbCheckDays")
        Me.tbCheckDays.Name = "tbCheckDays"
        '
        'cbShutdownSystemOnWrite
        '
        resources.ApplyResources(Me.cbShutdownSystemOnWrite, "cbShutdownSystemOnWrite")
        Me.cbShutdownSystemOnWrite.Name = "cbShutdownSystemOnWrite"
        Me.ttPreferences.SetToolTip(Me.cbShutdownSystemOnWrite, resources.GetString("cbShutdownSystemOnWrite.ToolTip"))
        Me.cbShutdownSystemOnWrite.UseVisualStyleBackColor = True
        '
        'cbConfirmations
        '
        resources.ApplyResources(Me.cbConfirmations, "cbConfirmations")
        Me.cbConfirmations.Name = "cbConfirmations"
        Me.ttPreferences.SetToolTip(Me.cbConfirmations, resources.GetString("cbConfirmations.ToolTip"))
        Me.cbConfirmations.UseVisualStyleBackColor = True
        '
        'cbMooWhenDone
        '
        resources.ApplyResources(Me.cbMooWhenDone, "cbMooWhenDone")
        Me.cbMooWhenDone.Name = "cbMooWhenDone"
        Me.ttPreferences.SetToolTip(Me.cbMooWhenDone, resources.GetString("cbMooWhenDone.ToolTip"))
        Me.cbMooWhenDone.UseVisualStyleBackColor = True
        '
        'cbDisableArchiving
        '
        resources.ApplyResources(Me.cbDisableArchiving, "cbDisableArchiving")
        Me.cbDisableArchiving.Name = "cbDisableArchiving"
        Me.ttPreferences.SetToolTip(Me.cbDisableArchiving, resources.GetString("cbDisableArchiving.ToolTip"))
        Me.cbDisableArchiving.UseVisualStyleBackColor = True
        '
        'mainTab
        '
        Me.mainTab.Controls.Add(Me.tbGeneral)
        Me.mainTab.Controls.Add(Me.tbFile)
        Me.mainTab.Controls.Add(Me.tbRenaming)
        Me.mainTab.Controls.Add(Me.tbLinkages)
        Me.mainTab.Controls.Add(Me.tabParsing)
        Me.mainTab.Controls.Add(Me.tbData)
        Me.mainTab.Controls.Add(Me.tbCover)
        Me.mainTab.Controls.Add(Me.tbLanguage)
        Me.mainTab.Controls.Add(Me.tbAutoTag)
        Me.mainTab.Controls.Add(Me.tbUI)
        resources.ApplyResources(Me.mainTab, "mainTab")
        Me.mainTab.Name = "mainTab"
        Me.mainTab.SelectedIndex = 0
        '
        'tbRenaming
        '
        Me.tbRenaming.Controls.Add(Me.cbDontRemoveBrackets)
        Me.tbRenaming.Controls.Add(Me.cbCamelCase)
        Me.tbRenaming.Controls.Add(Me.tbInvalidCharReplacement)
        Me.tbRenaming.Controls.Add(Me.cbInvalidChars)
        Me.tbRenaming.Controls.Add(Me.cbStringSubstitution)
        Me.tbRenaming.Controls.Add(Me.dgvSubstitutions)
        Me.tbRenaming.Controls.Add(Me.tbEpisodeTitleTag)
        Me.tbRenaming.Controls.Add(Me.cbEpisodeTitleTagging)
        Me.tbRenaming.Controls.Add(Me.Label18)
        Me.tbRenaming.Controls.Add(Me.tbTVTitleTag)
        Me.tbRenaming.Controls.Add(Me.tbMovieTitleTag)
        Me.tbRenaming.Controls.Add(Me.cbTitleTV)
        Me.tbRenaming.Controls.Add(Me.cbTitleMovies)
        Me.tbRenaming.Controls.Add(Me.Label3)
        Me.tbRenaming.Controls.Add(Me.tbTagTVShow)
        Me.tbRenaming.Controls.Add(Me.tbTagMovie)
        Me.tbRenaming.Controls.Add(Me.cbTVShow)
        Me.tbRenaming.Controls.Add(Me.cbMovies)
        Me.tbRenaming.Controls.Add(Me.lblFileOrTitle)
        resources.ApplyResources(Me.tbRenaming, "tbRenaming")
        Me.tbRenaming.Name = "tbRenaming"
        Me.tbRenaming.UseVisualStyleBackColor = True
        '
        'cbDontRemoveBrackets
        '
        resources.ApplyResources(Me.cbDontRemoveBrackets, "cbDontRemoveBrackets")
        Me.cbDontRemoveBrackets.Name = "cbDontRemoveBrackets"
        Me.ttPreferences.SetToolTip(Me.cbDontRemoveBrackets, resources.GetString("cbDontRemoveBrackets.ToolTip"))
        Me.cbDontRemoveBrackets.UseVisualStyleBackColor = True
        '
        'cbCamelCase
        '
        resources.ApplyResources(Me.cbCamelCase, "cbCamelCase")
        Me.cbCamelCase.Name = "cbCamelCase"
        Me.ttPreferences.SetToolTip(Me.cbCamelCase, resources.GetString("cbCamelCase.ToolTip"))
        Me.cbCamelCase.UseVisualStyleBackColor = True
        '
        'tbInvalidCharReplacement
        '
        resources.ApplyResources(Me.tbInvalidCharReplacement, "tbInvalidCharReplacement")
        Me.tbInvalidCharReplacement.Name = "tbInvalidCharReplacement"
        '
        'cbInvalidChars
        '
        resources.ApplyResources(Me.cbInvalidChars, "cbInvalidChars")
        Me.cbInvalidChars.Name = "cbInvalidChars"
        Me.cbInvalidChars.UseVisualStyleBackColor = True
        '
        'cbStringSubstitution
        '
        resources.ApplyResources(Me.cbStringSubstitution, "cbStringSubstitution")
        Me.cbStringSubstitution.Name = "cbStringSubstitution"
        Me.cbStringSubstitution.UseVisualStyleBackColor = True
        '
        'dgvSubstitutions
        '
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Arial Narrow", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvSubstitutions.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.dgvSubstitutions.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvSubstitutions.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colString, Me.colReplacement})
        resources.ApplyResources(Me.dgvSubstitutions, "dgvSubstitutions")
        Me.dgvSubstitutions.Name = "dgvSubstitutions"
        '
        'colString
        '
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Arial Narrow", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.colString.DefaultCellStyle = DataGridViewCellStyle7
        resources.ApplyResources(Me.colString, "colString")
        Me.colString.Name = "colString"
        '
        'colReplacement
        '
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Arial Narrow", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.colReplacement.DefaultCellStyle = DataGridViewCellStyle8
        resources.ApplyResources(Me.colReplacement, "colReplacement")
        Me.colReplacement.Name = "colReplacement"
        '
        'tbEpisodeTitleTag
        '
        resources.ApplyResources(Me.tbEpisodeTitleTag, "tbEpisodeTitleTag")
        Me.tbEpisodeTitleTag.Name = "tbEpisodeTitleTag"
        '
        'cbEpisodeTitleTagging
        '
        resources.ApplyResources(Me.cbEpisodeTitleTagging, "cbEpisodeTitleTagging")
        Me.cbEpisodeTitleTagging.Name = "cbEpisodeTitleTagging"
        Me.cbEpisodeTitleTagging.UseVisualStyleBackColor = True
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        Me.ttPreferences.SetToolTip(Me.Label18, resources.GetString("Label18.ToolTip"))
        '
        'tbTVTitleTag
        '
        resources.ApplyResources(Me.tbTVTitleTag, "tbTVTitleTag")
        Me.tbTVTitleTag.Name = "tbTVTitleTag"
        '
        'tbMovieTitleTag
        '
        resources.ApplyResources(Me.tbMovieTitleTag, "tbMovieTitleTag")
        Me.tbMovieTitleTag.Name = "tbMovieTitleTag"
        '
        'cbTitleTV
        '
        resources.ApplyResources(Me.cbTitleTV, "cbTitleTV")
        Me.cbTitleTV.Name = "cbTitleTV"
        Me.cbTitleTV.UseVisualStyleBackColor = True
        '
        'cbTitleMovies
        '
        resources.ApplyResources(Me.cbTitleMovies, "cbTitleMovies")
        Me.cbTitleMovies.Name = "cbTitleMovies"
        Me.cbTitleMovies.UseVisualStyleBackColor = True
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.ttPreferences.SetToolTip(Me.Label3, resources.GetString("Label3.ToolTip"))
        '
        'tbTagTVShow
        '
        resources.ApplyResources(Me.tbTagTVShow, "tbTagTVShow")
        Me.tbTagTVShow.Name = "tbTagTVShow"
        '
        'tbTagMovie
        '
        resources.ApplyResources(Me.tbTagMovie, "tbTagMovie")
        Me.tbTagMovie.Name = "tbTagMovie"
        '
        'cbTVShow
        '
        resources.ApplyResources(Me.cbTVShow, "cbTVShow")
        Me.cbTVShow.Name = "cbTVShow"
        Me.cbTVShow.UseVisualStyleBackColor = True
        '
        'cbMovies
        '
        resources.ApplyResources(Me.cbMovies, "cbMovies")
        Me.cbMovies.Name = "cbMovies"
        Me.cbMovies.UseVisualStyleBackColor = True
        '
        'lblFileOrTitle
        '
        resources.ApplyResources(Me.lblFileOrTitle, "lblFileOrTitle")
        Me.lblFileOrTitle.Name = "lblFileOrTitle"
        Me.ttPreferences.SetToolTip(Me.lblFileOrTitle, resources.GetString("lblFileOrTitle.ToolTip"))
        '
        'tbLinkages
        '
        Me.tbLinkages.Controls.Add(Me.cbForceTVEpToShort)
        Me.tbLinkages.Controls.Add(Me.cbEpNameToTitle)
        Me.tbLinkages.Controls.Add(Me.cbEpNameToSubtitle)
        Me.tbLinkages.Controls.Add(Me.cbForceShortToTVSeriesDesc)
        Me.tbLinkages.Controls.Add(Me.cbDontWriteArtists)
        Me.tbLinkages.Controls.Add(Me.cbForceShowToArtist)
        Me.tbLinkages.Controls.Add(Me.cbLinkTitletoSortTitle)
        Me.tbLinkages.Controls.Add(Me.cbForceSeasonToDisc)
        Me.tbLinkages.Controls.Add(Me.cbForceLongToSubtitle)
        Me.tbLinkages.Controls.Add(Me.cbForceShortToSubtitle)
        Me.tbLinkages.Controls.Add(Me.cbLongToComment)
        Me.tbLinkages.Controls.Add(Me.Label17)
        Me.tbLinkages.Controls.Add(Me.Label16)
        Me.tbLinkages.Controls.Add(Me.cbLinkSortTitle)
        Me.tbLinkages.Controls.Add(Me.cbLinkEpisodetoTrack)
        Me.tbLinkages.Controls.Add(Me.cbLinkArtistsActors)
        Me.tbLinkages.Controls.Add(Me.cbShortToComment)
        Me.tbLinkages.Controls.Add(Me.cbForceLongToShort)
        Me.tbLinkages.Controls.Add(Me.cbShortToLong)
        resources.ApplyResources(Me.tbLinkages, "tbLinkages")
        Me.tbLinkages.Name = "tbLinkages"
        Me.tbLinkages.UseVisualStyleBackColor = True
        '
        'cbForceTVEpToShort
        '
        resources.ApplyResources(Me.cbForceTVEpToShort, "cbForceTVEpToShort")
        Me.cbForceTVEpToShort.Name = "cbForceTVEpToShort"
        Me.ttPreferences.SetToolTip(Me.cbForceTVEpToShort, resources.GetString("cbForceTVEpToShort.ToolTip"))
        Me.cbForceTVEpToShort.UseVisualStyleBackColor = True
        '
        'cbEpNameToTitle
        '
        resources.ApplyResources(Me.cbEpNameToTitle, "cbEpNameToTitle")
        Me.cbEpNameToTitle.Name = "cbEpNameToTitle"
        Me.ttPreferences.SetToolTip(Me.cbEpNameToTitle, resources.GetString("cbEpNameToTitle.ToolTip"))
        Me.cbEpNameToTitle.UseVisualStyleBackColor = True
        '
        'cbEpNameToSubtitle
        '
        resources.ApplyResources(Me.cbEpNameToSubtitle, "cbEpNameToSubtitle")
        Me.cbEpNameToSubtitle.Name = "cbEpNameToSubtitle"
        Me.ttPreferences.SetToolTip(Me.cbEpNameToSubtitle, resources.GetString("cbEpNameToSubtitle.ToolTip"))
        Me.cbEpNameToSubtitle.UseVisualStyleBackColor = True
        '
        'cbForceShortToTVSeriesDesc
        '
        resources.ApplyResources(Me.cbForceShortToTVSeriesDesc, "cbForceShortToTVSeriesDesc")
        Me.cbForceShortToTVSeriesDesc.Name = "cbForceShortToTVSeriesDesc"
        Me.ttPreferences.SetToolTip(Me.cbForceShortToTVSeriesDesc, resources.GetString("cbForceShortToTVSeriesDesc.ToolTip"))
        Me.cbForceShortToTVSeriesDesc.UseVisualStyleBackColor = True
        '
        'cbDontWriteArtists
        '
        resources.ApplyResources(Me.cbDontWriteArtists, "cbDontWriteArtists")
        Me.cbDontWriteArtists.Name = "cbDontWriteArtists"
        Me.ttPreferences.SetToolTip(Me.cbDontWriteArtists, resources.GetString("cbDontWriteArtists.ToolTip"))
        Me.cbDontWriteArtists.UseVisualStyleBackColor = True
        '
        'cbForceShowToArtist
        '
        resources.ApplyResources(Me.cbForceShowToArtist, "cbForceShowToArtist")
        Me.cbForceShowToArtist.Name = "cbForceShowToArtist"
        Me.ttPreferences.SetToolTip(Me.cbForceShowToArtist, resources.GetString("cbForceShowToArtist.ToolTip"))
        Me.cbForceShowToArtist.UseVisualStyleBackColor = True
        '
        'cbLinkTitletoSortTitle
        '
        resources.ApplyResources(Me.cbLinkTitletoSortTitle, "cbLinkTitletoSortTitle")
        Me.cbLinkTitletoSortTitle.Name = "cbLinkTitletoSortTitle"
        Me.ttPreferences.SetToolTip(Me.cbLinkTitletoSortTitle, resources.GetString("cbLinkTitletoSortTitle.ToolTip"))
        Me.cbLinkTitletoSortTitle.UseVisualStyleBackColor = True
        '
        'cbForceSeasonToDisc
        '
        resources.ApplyResources(Me.cbForceSeasonToDisc, "cbForceSeasonToDisc")
        Me.cbForceSeasonToDisc.Name = "cbForceSeasonToDisc"
        Me.ttPreferences.SetToolTip(Me.cbForceSeasonToDisc, resources.GetString("cbForceSeasonToDisc.ToolTip"))
        Me.cbForceSeasonToDisc.UseVisualStyleBackColor = True
        '
        'cbForceLongToSubtitle
        '
        resources.ApplyResources(Me.cbForceLongToSubtitle, "cbForceLongToSubtitle")
        Me.cbForceLongToSubtitle.Name = "cbForceLongToSubtitle"
        Me.ttPreferences.SetToolTip(Me.cbForceLongToSubtitle, resources.GetString("cbForceLongToSubtitle.ToolTip"))
        Me.cbForceLongToSubtitle.UseVisualStyleBackColor = True
        '
        'cbForceShortToSubtitle
        '
        resources.ApplyResources(Me.cbForceShortToSubtitle, "cbForceShortToSubtitle")
        Me.cbForceShortToSubtitle.Name = "cbForceShortToSubtitle"
        Me.ttPreferences.SetToolTip(Me.cbForceShortToSubtitle, resources.GetString("cbForceShortToSubtitle.ToolTip"))
        Me.cbForceShortToSubtitle.UseVisualStyleBackColor = True
        '
        'cbLongToComment
        '
        resources.ApplyResources(Me.cbLongToComment, "cbLongToComment")
        Me.cbLongToComment.Name = "cbLongToComment"
        Me.ttPreferences.SetToolTip(Me.cbLongToComment, resources.GetString("cbLongToComment.ToolTip"))
        Me.cbLongToComment.UseVisualStyleBackColor = True
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'cbLinkSortTitle
        '
        resources.ApplyResources(Me.cbLinkSortTitle, "cbLinkSortTitle")
        Me.cbLinkSortTitle.Name = "cbLinkSortTitle"
        Me.ttPreferences.SetToolTip(Me.cbLinkSortTitle, resources.GetString("cbLinkSortTitle.ToolTip"))
        Me.cbLinkSortTitle.UseVisualStyleBackColor = True
        '
        'cbLinkEpisodetoTrack
        '
        resources.ApplyResources(Me.cbLinkEpisodetoTrack, "cbLinkEpisodetoTrack")
        Me.cbLinkEpisodetoTrack.Name = "cbLinkEpisodetoTrack"
        Me.ttPreferences.SetToolTip(Me.cbLinkEpisodetoTrack, resources.GetString("cbLinkEpisodetoTrack.ToolTip"))
        Me.cbLinkEpisodetoTrack.UseVisualStyleBackColor = True
        '
        'cbLinkArtistsActors
        '
        resources.ApplyResources(Me.cbLinkArtistsActors, "cbLinkArtistsActors")
        Me.cbLinkArtistsActors.Name = "cbLinkArtistsActors"
        Me.ttPreferences.SetToolTip(Me.cbLinkArtistsActors, resources.GetString("cbLinkArtistsActors.ToolTip"))
        Me.cbLinkArtistsActors.UseVisualStyleBackColor = True
        '
        'cbShortToComment
        '
        resources.ApplyResources(Me.cbShortToComment, "cbShortToComment")
        Me.cbShortToComment.Name = "cbShortToComment"
        Me.ttPreferences.SetToolTip(Me.cbShortToComment, resources.GetString("cbShortToComment.ToolTip"))
        Me.cbShortToComment.UseVisualStyleBackColor = True
        '
        'cbForceLongToShort
        '
        resources.ApplyResources(Me.cbForceLongToShort, "cbForceLongToShort")
        Me.cbForceLongToShort.Name = "cbForceLongToShort"
        Me.ttPreferences.SetToolTip(Me.cbForceLongToShort, resources.GetString("cbForceLongToShort.ToolTip"))
        Me.cbForceLongToShort.UseVisualStyleBackColor = True
        '
        'cbShortToLong
        '
        resources.ApplyResources(Me.cbShortToLong, "cbShortToLong")
        Me.cbShortToLong.Name = "cbShortToLong"
        Me.ttPreferences.SetToolTip(Me.cbShortToLong, resources.GetString("cbShortToLong.ToolTip"))
        Me.cbShortToLong.UseVisualStyleBackColor = True
        '
        'tabParsing
        '
        Me.tabParsing.Controls.Add(Me.cbUseEpNameOverNumber)
        Me.tabParsing.Controls.Add(Me.btnMovieEditString)
        Me.tabParsing.Controls.Add(Me.btnMovieDeleteString)
        Me.tabParsing.Controls.Add(Me.btnMovieAddString)
        Me.tabParsing.Controls.Add(Me.Label14)
        Me.tabParsing.Controls.Add(Me.lbMovieRemoveStrings)
        Me.tabParsing.Controls.Add(Me.btnTVEditString)
        Me.tabParsing.Controls.Add(Me.btnTVDeleteString)
        Me.tabParsing.Controls.Add(Me.btnTVAddString)
        Me.tabParsing.Controls.Add(Me.Label9)
        Me.tabParsing.Controls.Add(Me.lbTVRemoveStrings)
        Me.tabParsing.Controls.Add(Me.cbStripArticlesForSort)
        Me.tabParsing.Controls.Add(Me.cbStripInfo)
        Me.tabParsing.Controls.Add(Me.btnMovieEdit)
        Me.tabParsing.Controls.Add(Me.btnTVEdit)
        Me.tabParsing.Controls.Add(Me.btnMovieDelete)
        Me.tabParsing.Controls.Add(Me.btnTVDelete)
        Me.tabParsing.Controls.Add(Me.btnMovieAdd)
        Me.tabParsing.Controls.Add(Me.btnTVAdd)
        Me.tabParsing.Controls.Add(Me.btnMovieDown)
        Me.tabParsing.Controls.Add(Me.btnMovieUp)
        Me.tabParsing.Controls.Add(Me.Label49)
        Me.tabParsing.Controls.Add(Me.lbMovieRegex)
        Me.tabParsing.Controls.Add(Me.btnTVDown)
        Me.tabParsing.Controls.Add(Me.btnTVUp)
        Me.tabParsing.Controls.Add(Me.Label48)
        Me.tabParsing.Controls.Add(Me.lbTVRegex)
        resources.ApplyResources(Me.tabParsing, "tabParsing")
        Me.tabParsing.Name = "tabParsing"
        Me.tabParsing.UseVisualStyleBackColor = True
        '
        'cbUseEpNameOverNumber
        '
        resources.ApplyResources(Me.cbUseEpNameOverNumber, "cbUseEpNameOverNumber")
        Me.cbUseEpNameOverNumber.Name = "cbUseEpNameOverNumber"
        Me.ttPreferences.SetToolTip(Me.cbUseEpNameOverNumber, resources.GetString("cbUseEpNameOverNumber.ToolTip"))
        Me.cbUseEpNameOverNumber.UseVisualStyleBackColor = True
        '
        'btnMovieEditString
        '
        resources.ApplyResources(Me.btnMovieEditString, "btnMovieEditString")
        Me.btnMovieEditString.Name = "btnMovieEditString"
        '
        'btnMovieDeleteString
        '
        resources.ApplyResources(Me.btnMovieDeleteString, "btnMovieDeleteString")
        Me.btnMovieDeleteString.Name = "btnMovieDeleteString"
        '
        'btnMovieAddString
        '
        resources.ApplyResources(Me.btnMovieAddString, "btnMovieAddString")
        Me.btnMovieAddString.Name = "btnMovieAddString"
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'lbMovieRemoveStrings
        '
        Me.lbMovieRemoveStrings.AllowDrop = True
        resources.ApplyResources(Me.lbMovieRemoveStrings, "lbMovieRemoveStrings")
        Me.lbMovieRemoveStrings.Name = "lbMovieRemoveStrings"
        Me.ttPreferences.SetToolTip(Me.lbMovieRemoveStrings, resources.GetString("lbMovieRemoveStrings.ToolTip"))
        '
        'btnTVEditString
        '
        resources.ApplyResources(Me.btnTVEditString, "btnTVEditString")
        Me.btnTVEditString.Name = "btnTVEditString"
        '
        'btnTVDeleteString
        '
        resources.ApplyResources(Me.btnTVDeleteString, "btnTVDeleteString")
        Me.btnTVDeleteString.Name = "btnTVDeleteString"
        '
        'btnTVAddString
        '
        resources.ApplyResources(Me.btnTVAddString, "btnTVAddString")
        Me.btnTVAddString.Name = "btnTVAddString"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'lbTVRemoveStrings
        '
        Me.lbTVRemoveStrings.AllowDrop = True
        resources.ApplyResources(Me.lbTVRemoveStrings, "lbTVRemoveStrings")
        Me.lbTVRemoveStrings.Name = "lbTVRemoveStrings"
        Me.ttPreferences.SetToolTip(Me.lbTVRemoveStrings, resources.GetString("lbTVRemoveStrings.ToolTip"))
        '
        'cbStripArticlesForSort
        '
        resources.ApplyResources(Me.cbStripArticlesForSort, "cbStripArticlesForSort")
        Me.cbStripArticlesForSort.Name = "cbStripArticlesForSort"
        Me.ttPreferences.SetToolTip(Me.cbStripArticlesForSort, resources.GetString("cbStripArticlesForSort.ToolTip"))
        Me.cbStripArticlesForSort.UseVisualStyleBackColor = True
        '
        'cbStripInfo
        '
        resources.ApplyResources(Me.cbStripInfo, "cbStripInfo")
        Me.cbStripInfo.Name = "cbStripInfo"
        Me.ttPreferences.SetToolTip(Me.cbStripInfo, resources.GetString("cbStripInfo.ToolTip"))
        Me.cbStripInfo.UseVisualStyleBackColor = True
        '
        'btnMovieEdit
        '
        resources.ApplyResources(Me.btnMovieEdit, "btnMovieEdit")
        Me.btnMovieEdit.Name = "btnMovieEdit"
        '
        'btnTVEdit
        '
        resources.ApplyResources(Me.btnTVEdit, "btnTVEdit")
        Me.btnTVEdit.Name = "btnTVEdit"
        '
        'btnMovieDelete
        '
        resources.ApplyResources(Me.btnMovieDelete, "btnMovieDelete")
        Me.btnMovieDelete.Name = "btnMovieDelete"
        '
        'btnTVDelete
        '
        resources.ApplyResources(Me.btnTVDelete, "btnTVDelete")
        Me.btnTVDelete.Name = "btnTVDelete"
        '
        'btnMovieAdd
        '
        resources.ApplyResources(Me.btnMovieAdd, "btnMovieAdd")
        Me.btnMovieAdd.Name = "btnMovieAdd"
        '
        'btnTVAdd
        '
        resources.ApplyResources(Me.btnTVAdd, "btnTVAdd")
        Me.btnTVAdd.Name = "btnTVAdd"
        '
        'btnMovieDown
        '
        resources.ApplyResources(Me.btnMovieDown, "btnMovieDown")
        Me.btnMovieDown.Name = "btnMovieDown"
        Me.btnMovieDown.UseVisualStyleBackColor = True
        '
        'btnMovieUp
        '
        resources.ApplyResources(Me.btnMovieUp, "btnMovieUp")
        Me.btnMovieUp.Name = "btnMovieUp"
        Me.btnMovieUp.UseVisualStyleBackColor = True
        '
        'Label49
        '
        resources.ApplyResources(Me.Label49, "Label49")
        Me.Label49.Name = "Label49"
        '
        'lbMovieRegex
        '
        Me.lbMovieRegex.AllowDrop = True
        resources.ApplyResources(Me.lbMovieRegex, "lbMovieRegex")
        Me.lbMovieRegex.Name = "lbMovieRegex"
        Me.ttPreferences.SetToolTip(Me.lbMovieRegex, resources.GetString("lbMovieRegex.ToolTip"))
        '
        'btnTVDown
        '
        resources.ApplyResources(Me.btnTVDown, "btnTVDown")
        Me.btnTVDown.Name = "btnTVDown"
        Me.btnTVDown.UseVisualStyleBackColor = True
        '
        'btnTVUp
        '
        resources.ApplyResources(Me.btnTVUp, "btnTVUp")
        Me.btnTVUp.Name = "btnTVUp"
        Me.btnTVUp.UseVisualStyleBackColor = True
        '
        'Label48
        '
        resources.ApplyResources(Me.Label48, "Label48")
        Me.Label48.Name = "Label48"
        '
        'lbTVRegex
        '
        Me.lbTVRegex.AllowDrop = True
        resources.ApplyResources(Me.lbTVRegex, "lbTVRegex")
        Me.lbTVRegex.Name = "lbTVRegex"
        Me.ttPreferences.SetToolTip(Me.lbTVRegex, resources.GetString("lbTVRegex.ToolTip"))
        '
        'tbCover
        '
        Me.tbCover.Controls.Add(Me.cbCoversInAllLanguages)
        Me.tbCover.Controls.Add(Me.Label20)
        Me.tbCover.Controls.Add(Me.Panel1)
        Me.tbCover.Controls.Add(Me.cbUseEpisodeCover)
        Me.tbCover.Controls.Add(Me.cbUseGenericNames)
        Me.tbCover.Controls.Add(Me.cbSaveCover)
        Me.tbCover.Controls.Add(Me.cbUseiTunesCover)
        Me.tbCover.Controls.Add(Me.cbWarnOnNotSquare)
        resources.ApplyResources(Me.tbCover, "tbCover")
        Me.tbCover.Name = "tbCover"
        Me.tbCover.UseVisualStyleBackColor = True
        '
        'cbCoversInAllLanguages
        '
        resources.ApplyResources(Me.cbCoversInAllLanguages, "cbCoversInAllLanguages")
        Me.cbCoversInAllLanguages.Name = "cbCoversInAllLanguages"
        Me.ttPreferences.SetToolTip(Me.cbCoversInAllLanguages, resources.GetString("cbCoversInAllLanguages.ToolTip"))
        Me.cbCoversInAllLanguages.UseVisualStyleBackColor = True
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.Name = "Label20"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnDontResize)
        Me.Panel1.Controls.Add(Me.rbSize)
        Me.Panel1.Controls.Add(Me.nudPercentage)
        Me.Panel1.Controls.Add(Me.Label19)
        Me.Panel1.Controls.Add(Me.tbHeight)
        Me.Panel1.Controls.Add(Me.rbPercentage)
        Me.Panel1.Controls.Add(Me.Label15)
        Me.Panel1.Controls.Add(Me.cbAspect)
        Me.Panel1.Controls.Add(Me.tbWidth)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'btnDontResize
        '
        resources.ApplyResources(Me.btnDontResize, "btnDontResize")
        Me.btnDontResize.Name = "btnDontResize"
        Me.btnDontResize.UseVisualStyleBackColor = True
        '
        'rbSize
        '
        resources.ApplyResources(Me.rbSize, "rbSize")
        Me.rbSize.Name = "rbSize"
        Me.rbSize.TabStop = True
        Me.rbSize.UseVisualStyleBackColor = True
        '
        'nudPercentage
        '
        resources.ApplyResources(Me.nudPercentage, "nudPercentage")
        Me.nudPercentage.Name = "nudPercentage"
        Me.nudPercentage.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.Name = "Label19"
        '
        'tbHeight
        '
        resources.ApplyResources(Me.tbHeight, "tbHeight")
        Me.tbHeight.Name = "tbHeight"
        '
        'rbPercentage
        '
        resources.ApplyResources(Me.rbPercentage, "rbPercentage")
        Me.rbPercentage.Name = "rbPercentage"
        Me.rbPercentage.TabStop = True
        Me.rbPercentage.UseVisualStyleBackColor = True
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'cbAspect
        '
        resources.ApplyResources(Me.cbAspect, "cbAspect")
        Me.cbAspect.Name = "cbAspect"
        Me.cbAspect.UseVisualStyleBackColor = True
        '
        'tbWidth
        '
        resources.ApplyResources(Me.tbWidth, "tbWidth")
        Me.tbWidth.Name = "tbWidth"
        '
        'cbUseEpisodeCover
        '
        resources.ApplyResources(Me.cbUseEpisodeCover, "cbUseEpisodeCover")
        Me.cbUseEpisodeCover.Name = "cbUseEpisodeCover"
        Me.cbUseEpisodeCover.UseVisualStyleBackColor = True
        '
        'cbUseGenericNames
        '
        resources.ApplyResources(Me.cbUseGenericNames, "cbUseGenericNames")
        Me.cbUseGenericNames.Name = "cbUseGenericNames"
        Me.ttPreferences.SetToolTip(Me.cbUseGenericNames, resources.GetString("cbUseGenericNames.ToolTip"))
        Me.cbUseGenericNames.UseVisualStyleBackColor = True
        '
        'cbSaveCover
        '
        resources.ApplyResources(Me.cbSaveCover, "cbSaveCover")
        Me.cbSaveCover.Name = "cbSaveCover"
        Me.ttPreferences.SetToolTip(Me.cbSaveCover, resources.GetString("cbSaveCover.ToolTip"))
        Me.cbSaveCover.UseVisualStyleBackColor = True
        '
        'cbUseiTunesCover
        '
        resources.ApplyResources(Me.cbUseiTunesCover, "cbUseiTunesCover")
        Me.cbUseiTunesCover.Name = "cbUseiTunesCover"
        Me.cbUseiTunesCover.UseVisualStyleBackColor = True
        '
        'cbWarnOnNotSquare
        '
        resources.ApplyResources(Me.cbWarnOnNotSquare, "cbWarnOnNotSquare")
        Me.cbWarnOnNotSquare.Name = "cbWarnOnNotSquare"
        Me.ttPreferences.SetToolTip(Me.cbWarnOnNotSquare, resources.GetString("cbWarnOnNotSquare.ToolTip"))
        Me.cbWarnOnNotSquare.UseVisualStyleBackColor = True
        '
        'tbLanguage
        '
        Me.tbLanguage.Controls.Add(Me.btnCustomRatings)
        Me.tbLanguage.Controls.Add(Me.btnDel)
        Me.tbLanguage.Controls.Add(Me.btnAdd)
        Me.tbLanguage.Controls.Add(Me.btnDown)
        Me.tbLanguage.Controls.Add(Me.btnUp)
        Me.tbLanguage.Controls.Add(Me.lbChosenRatings)
        Me.tbLanguage.Controls.Add(Me.cbSearchCountries)
        Me.tbLanguage.Controls.Add(Me.Label13)
        Me.tbLanguage.Controls.Add(Me.lbLanguage)
        Me.tbLanguage.Controls.Add(Me.Label12)
        Me.tbLanguage.Controls.Add(Me.lbRatings)
        Me.tbLanguage.Controls.Add(Me.Label5)
        resources.ApplyResources(Me.tbLanguage, "tbLanguage")
        Me.tbLanguage.Name = "tbLanguage"
        Me.tbLanguage.UseVisualStyleBackColor = True
        '
        'btnCustomRatings
        '
        resources.ApplyResources(Me.btnCustomRatings, "btnCustomRatings")
        Me.btnCustomRatings.Name = "btnCustomRatings"
        '
        'btnDel
        '
        resources.ApplyResources(Me.btnDel, "btnDel")
        Me.btnDel.Name = "btnDel"
        Me.btnDel.UseVisualStyleBackColor = True
        '
        'btnAdd
        '
        resources.ApplyResources(Me.btnAdd, "btnAdd")
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnDown
        '
        resources.ApplyResources(Me.btnDown, "btnDown")
        Me.btnDown.Name = "btnDown"
        Me.btnDown.UseVisualStyleBackColor = True
        '
        'btnUp
        '
        resources.ApplyResources(Me.btnUp, "btnUp")
        Me.btnUp.Name = "btnUp"
        Me.btnUp.UseVisualStyleBackColor = True
        '
        'lbChosenRatings
        '
        resources.ApplyResources(Me.lbChosenRatings, "lbChosenRatings")
        Me.lbChosenRatings.FormattingEnabled = True
        Me.lbChosenRatings.Name = "lbChosenRatings"
        '
        'cbSearchCountries
        '
        resources.ApplyResources(Me.cbSearchCountries, "cbSearchCountries")
        Me.cbSearchCountries.FormattingEnabled = True
        Me.cbSearchCountries.Name = "cbSearchCountries"
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'lbLanguage
        '
        resources.ApplyResources(Me.lbLanguage, "lbLanguage")
        Me.lbLanguage.FormattingEnabled = True
        Me.lbLanguage.Name = "lbLanguage"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'lbRatings
        '
        resources.ApplyResources(Me.lbRatings, "lbRatings")
        Me.lbRatings.FormattingEnabled = True
        Me.lbRatings.Name = "lbRatings"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'tbAutoTag
        '
        Me.tbAutoTag.Controls.Add(Me.cbDontWriteOnMultiple)
        Me.tbAutoTag.Controls.Add(Me.cbClearQAfterAutotagWrite)
        Me.tbAutoTag.Controls.Add(Me.cbOnlyUseFirstSource)
        Me.tbAutoTag.Controls.Add(Me.cbWriteAfterAutoTag)
        Me.tbAutoTag.Controls.Add(Me.cbExitAfterAutoTag)
        resources.ApplyResources(Me.tbAutoTag, "tbAutoTag")
        Me.tbAutoTag.Name = "tbAutoTag"
        Me.tbAutoTag.UseVisualStyleBackColor = True
        '
        'cbDontWriteOnMultiple
        '
        resources.ApplyResources(Me.cbDontWriteOnMultiple, "cbDontWriteOnMultiple")
        Me.cbDontWriteOnMultiple.Name = "cbDontWriteOnMultiple"
        Me.ttPreferences.SetToolTip(Me.cbDontWriteOnMultiple, resources.GetString("cbDontWriteOnMultiple.ToolTip"))
        Me.cbDontWriteOnMultiple.UseVisualStyleBackColor = True
        '
        'cbClearQAfterAutotagWrite
        '
        resources.ApplyResources(Me.cbClearQAfterAutotagWrite, "cbClearQAfterAutotagWrite")
        Me.cbClearQAfterAutotagWrite.Name = "cbClearQAfterAutotagWrite"
        Me.cbClearQAfterAutotagWrite.UseVisualStyleBackColor = True
        '
        'cbOnlyUseFirstSource
        '
        resources.ApplyResources(Me.cbOnlyUseFirstSource, "cbOnlyUseFirstSource")
        Me.cbOnlyUseFirstSource.Name = "cbOnlyUseFirstSource"
        Me.ttPreferences.SetToolTip(Me.cbOnlyUseFirstSource, resources.GetString("cbOnlyUseFirstSource.ToolTip"))
        Me.cbOnlyUseFirstSource.UseVisualStyleBackColor = True
        '
        'cbWriteAfterAutoTag
        '
        resources.ApplyResources(Me.cbWriteAfterAutoTag, "cbWriteAfterAutoTag")
        Me.cbWriteAfterAutoTag.Name = "cbWriteAfterAutoTag"
        Me.cbWriteAfterAutoTag.UseVisualStyleBackColor = True
        '
        'cbExitAfterAutoTag
        '
        resources.ApplyResources(Me.cbExitAfterAutoTag, "cbExitAfterAutoTag")
        Me.cbExitAfterAutoTag.Name = "cbExitAfterAutoTag"
        Me.cbExitAfterAutoTag.UseVisualStyleBackColor = True
        '
        'tbUI
        '
        Me.tbUI.Controls.Add(Me.nudMenuSize)
        Me.tbUI.Controls.Add(Me.Label22)
        Me.tbUI.Controls.Add(Me.btnSelectFont)
        Me.tbUI.Controls.Add(Me.cbShowCopy)
        Me.tbUI.Controls.Add(Me.cbShowArchive)
        Me.tbUI.Controls.Add(Me.cbShowPresets)
        Me.tbUI.Controls.Add(Me.cbShowFrameGrabber)
        Me.tbUI.Controls.Add(Me.cbShowIMDB)
        Me.tbUI.Controls.Add(Me.cbShowCheckAll)
        Me.tbUI.Controls.Add(Me.cbShowWrite)
        Me.tbUI.Controls.Add(Me.cbShowAutotag)
        Me.tbUI.Controls.Add(Me.cbShowWatch)
        Me.tbUI.Controls.Add(Me.Label21)
        Me.tbUI.Controls.Add(Me.cbShowOpenFile)
        resources.ApplyResources(Me.tbUI, "tbUI")
        Me.tbUI.Name = "tbUI"
        Me.tbUI.UseVisualStyleBackColor = True
        '
        'nudMenuSize
        '
        resources.ApplyResources(Me.nudMenuSize, "nudMenuSize")
        Me.nudMenuSize.Maximum = New Decimal(New Integer() {68, 0, 0, 0})
        Me.nudMenuSize.Minimum = New Decimal(New Integer() {17, 0, 0, 0})
        Me.nudMenuSize.Name = "nudMenuSize"
        Me.nudMenuSize.Value = New Decimal(New Integer() {17, 0, 0, 0})
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.Name = "Label22"
        '
        'btnSelectFont
        '
        resources.ApplyResources(Me.btnSelectFont, "btnSelectFont")
        Me.btnSelectFont.Name = "btnSelectFont"
        Me.btnSelectFont.UseVisualStyleBackColor = True
        '
        'cbShowCopy
        '
        resources.ApplyResources(Me.cbShowCopy, "cbShowCopy")
        Me.cbShowCopy.Name = "cbShowCopy"
        Me.cbShowCopy.UseVisualStyleBackColor = True
        '
        'cbShowArchive
        '
        resources.ApplyResources(Me.cbShowArchive, "cbShowArchive")
        Me.cbShowArchive.Name = "cbShowArchive"
        Me.cbShowArchive.UseVisualStyleBackColor = True
        '
        'cbShowPresets
        '
        resources.ApplyResources(Me.cbShowPresets, "cbShowPresets")
        Me.cbShowPresets.Name = "cbShowPresets"
        Me.cbShowPresets.UseVisualStyleBackColor = True
        '
        'cbShowFrameGrabber
        '
        resources.ApplyResources(Me.cbShowFrameGrabber, "cbShowFrameGrabber")
        Me.cbShowFrameGrabber.Name = "cbShowFrameGrabber"
        Me.cbShowFrameGrabber.UseVisualStyleBackColor = True
        '
        'cbShowIMDB
        '
        resources.ApplyResources(Me.cbShowIMDB, "cbShowIMDB")
        Me.cbShowIMDB.Name = "cbShowIMDB"
        Me.cbShowIMDB.UseVisualStyleBackColor = True
        '
        'cbShowCheckAll
        '
        resources.ApplyResources(Me.cbShowCheckAll, "cbShowCheckAll")
        Me.cbShowCheckAll.Name = "cbShowCheckAll"
        Me.cbShowCheckAll.UseVisualStyleBackColor = True
        '
        'cbShowWrite
        '
        resources.ApplyResources(Me.cbShowWrite, "cbShowWrite")
        Me.cbShowWrite.Name = "cbShowWrite"
        Me.cbShowWrite.UseVisualStyleBackColor = True
        '
        'cbShowAutotag
        '
        resources.ApplyResources(Me.cbShowAutotag, "cbShowAutotag")
        Me.cbShowAutotag.Name = "cbShowAutotag"
        Me.cbShowAutotag.UseVisualStyleBackColor = True
        '
        'cbShowWatch
        '
        resources.ApplyResources(Me.cbShowWatch, "cbShowWatch")
        Me.cbShowWatch.Name = "cbShowWatch"
        Me.cbShowWatch.UseVisualStyleBackColor = True
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'cbShowOpenFile
        '
        resources.ApplyResources(Me.cbShowOpenFile, "cbShowOpenFile")
        Me.cbShowOpenFile.Name = "cbShowOpenFile"
        Me.cbShowOpenFile.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        '
        'Preferences
        '
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.mainTab)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Preferences"
        Me.ShowInTaskbar = False
        Me.tbData.ResumeLayout(False)
        Me.tbData.PerformLayout()
        Me.tbFile.ResumeLayout(False)
        Me.tbFile.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.tbGeneral.ResumeLayout(False)
        Me.tbGeneral.PerformLayout()
        Me.mainTab.ResumeLayout(False)
        Me.tbRenaming.ResumeLayout(False)
        Me.tbRenaming.PerformLayout()
        CType(Me.dgvSubstitutions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbLinkages.ResumeLayout(False)
        Me.tbLinkages.PerformLayout()
        Me.tabParsing.ResumeLayout(False)
        Me.tabParsing.PerformLayout()
        Me.tbCover.ResumeLayout(False)
        Me.tbCover.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.nudPercentage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbLanguage.ResumeLayout(False)
        Me.tbLanguage.PerformLayout()
        Me.tbAutoTag.ResumeLayout(False)
        Me.tbAutoTag.PerformLayout()
        Me.tbUI.ResumeLayout(False)
        Me.tbUI.PerformLayout()
        CType(Me.nudMenuSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
