Partial Class frmSettings
  Inherits System.Windows.Forms.Form

  Friend WithEvents cboPaperSize As System.Windows.Forms.ComboBox
  Friend WithEvents tabAutomation As System.Windows.Forms.TabPage
  Friend WithEvents cmdRemove As System.Windows.Forms.Button
  Private WithEvents lvFolders As System.Windows.Forms.ListView

  Friend WithEvents colFolder As System.Windows.Forms.ColumnHeader
  Friend WithEvents colExtensions As System.Windows.Forms.ColumnHeader
  Friend WithEvents colOutputFolder As System.Windows.Forms.ColumnHeader
  Friend WithEvents cmdEdit As System.Windows.Forms.Button
  Friend WithEvents cmdAdd As System.Windows.Forms.Button
  Friend WithEvents chkEnableAutomation As System.Windows.Forms.CheckBox
  Friend WithEvents chkWatermarkAutoPdf As System.Windows.Forms.CheckBox
  Friend WithEvents chkSecurityAutoPdf As System.Windows.Forms.CheckBox
  Friend WithEvents cboDateFormat As System.Windows.Forms.ComboBox
  Friend WithEvents lblDateFormatToUse As System.Windows.Forms.Label
  Friend WithEvents lblUpgradeRequired As System.Windows.Forms.Label
  Friend WithEvents lblUpgradeNow As System.Windows.Forms.LinkLabel
  Friend WithEvents cmdLicense As System.Windows.Forms.Button
  Friend WithEvents lblPurchase As System.Windows.Forms.LinkLabel
  Friend WithEvents lblFAQs As System.Windows.Forms.LinkLabel
  Friend WithEvents lblHelp As System.Windows.Forms.LinkLabel
  Friend WithEvents lblHomePage As System.Windows.Forms.LinkLabel
  Friend WithEvents chkNewUpdate As System.Windows.Forms.LinkLabel
  Friend WithEvents chkInsertFolderTitleInPDF As System.Windows.Forms.CheckBox
  Friend WithEvents chkEmbedUnsupportedFilesInOriginalFormat As System.Windows.Forms.CheckBox
  Friend WithEvents chkDiscardMessageHeaders As System.Windows.Forms.CheckBox
  Friend WithEvents cboPDFNamingScheme As System.Windows.Forms.ComboBox
  Friend WithEvents Label6 As System.Windows.Forms.Label
  Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
  Friend WithEvents optFileNameTop As System.Windows.Forms.RadioButton
  Friend WithEvents optFileNameBottom As System.Windows.Forms.RadioButton
  Friend WithEvents chkIncludeSubFolders As System.Windows.Forms.CheckBox
  Friend WithEvents tabBates As System.Windows.Forms.TabPage
  Friend WithEvents lvMains As System.Windows.Forms.ListView
  Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
  Friend WithEvents chkBatesAutoPdf As System.Windows.Forms.CheckBox
  Friend WithEvents chkBatesPdfAppended As System.Windows.Forms.CheckBox
  Friend WithEvents chkBatesPdfEmailed As System.Windows.Forms.CheckBox
  Friend WithEvents chkBatesPdfFileSystem As System.Windows.Forms.CheckBox
  Friend WithEvents cbDeleteBates As System.Windows.Forms.Button
  Friend WithEvents cbNewBates As System.Windows.Forms.Button
  Friend WithEvents cbEditBates As System.Windows.Forms.Button
  Friend WithEvents lbTemplatesBates As System.Windows.Forms.ListBox
  Friend WithEvents Label9 As System.Windows.Forms.Label
  Friend WithEvents cboTemplatesBates As System.Windows.Forms.ComboBox
  Friend WithEvents optBottomRight As System.Windows.Forms.RadioButton
  Friend WithEvents optBottomLeft As System.Windows.Forms.RadioButton
  Friend WithEvents optTopLeft As System.Windows.Forms.RadioButton
  Friend WithEvents optTopRight As System.Windows.Forms.RadioButton
  Friend WithEvents optBottomCenter As System.Windows.Forms.RadioButton
  Friend WithEvents optTopCenter As System.Windows.Forms.RadioButton
  Friend WithEvents tabDigitalSignature As System.Windows.Forms.TabPage
  Friend WithEvents GroupBox21 As System.Windows.Forms.GroupBox
  Friend WithEvents lblSignaturePassword As System.Windows.Forms.Label
  Friend WithEvents tbSignaturePassword As System.Windows.Forms.TextBox
  Friend WithEvents lblChoosePFX As System.Windows.Forms.Label
  Friend WithEvents cbChooseSignatureFile As System.Windows.Forms.Button
  Friend WithEvents tbSignaturePath As System.Windows.Forms.TextBox
  Friend WithEvents tabCompression As System.Windows.Forms.TabPage
  Friend WithEvents tabOverwrite As System.Windows.Forms.TabPage
  Friend WithEvents tabMergingPdfs As System.Windows.Forms.TabPage

End Class
