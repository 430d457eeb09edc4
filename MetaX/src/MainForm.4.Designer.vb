Option Compare Text

Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents cmnuEnlarge As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuCoverDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuSelectFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip3 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmnuShortDescPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip4 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmnuLongDescPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuShortDescCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuLongDescCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmbHD As System.Windows.Forms.ComboBox
    Friend WithEvents tbCNID As System.Windows.Forms.TextBox
    Friend WithEvents lblCategory As System.Windows.Forms.Label
    Friend WithEvents lbGenre As System.Windows.Forms.ListBox
    Friend WithEvents cmbCountry As System.Windows.Forms.ComboBox
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lbStatus As System.Windows.Forms.ListBox
    Friend WithEvents btnSort As System.Windows.Forms.Button
    Friend WithEvents cmnuImportNFO As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuImportXML As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbStudio As System.Windows.Forms.TextBox
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents tbCopyright As System.Windows.Forms.TextBox
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents tsbCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbAlbum As System.Windows.Forms.TextBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents tbAlbumArtist As System.Windows.Forms.TextBox
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents btnChapterDB As System.Windows.Forms.Button
    Friend WithEvents btnResize As System.Windows.Forms.Button
    Friend WithEvents btnChapterXML As System.Windows.Forms.Button
    Friend WithEvents tbEncodedBy As System.Windows.Forms.TextBox
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents accesibleMenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToggleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WriteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PreferencesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnChapTitles As System.Windows.Forms.Button
    Friend WithEvents btnEditGenres As System.Windows.Forms.Button
    Friend WithEvents AutoTimer As System.Windows.Forms.Timer
    Friend WithEvents tsbAutoTag As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbWatch As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmnuRenumber As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbChapFixedLen As System.Windows.Forms.TextBox
    Friend WithEvents btnChapFixedLen As System.Windows.Forms.Button
    Friend WithEvents btnChapEvenLen As System.Windows.Forms.Button
    Friend WithEvents btnOGG As System.Windows.Forms.Button
    Friend WithEvents btnLanguage As System.Windows.Forms.Button
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents btnSaveCoverAsFile As System.Windows.Forms.Button
    Friend WithEvents btnChapterExport As System.Windows.Forms.Button
    Friend WithEvents cmnuImportProfile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopyCover As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ni As System.Windows.Forms.NotifyIcon
    Friend WithEvents cbCover As ImageCheckbox
    Friend WithEvents cbGenre As ImageCheckbox
End Class
