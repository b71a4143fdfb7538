Partial Class frmShellOptions
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblSingle As System.Windows.Forms.Label
    Friend WithEvents optSingleSameFolder As System.Windows.Forms.RadioButton
    Friend WithEvents optSingleCustomFolder As System.Windows.Forms.RadioButton
    Friend WithEvents panelSingleFile As System.Windows.Forms.Panel
    Friend WithEvents panelMultipleFiles As System.Windows.Forms.Panel
    Friend WithEvents lblMultiple As System.Windows.Forms.Label
    Friend WithEvents optMultipleSeparateCustomFolder As System.Windows.Forms.RadioButton
    Friend WithEvents optSingleAsEmailAttachment As System.Windows.Forms.RadioButton
    Friend WithEvents optMultipleOnePDFSameFolder As System.Windows.Forms.RadioButton
    Friend WithEvents optMultipleSeparatePDFSameFolder As System.Windows.Forms.RadioButton
    Friend WithEvents il16 As System.Windows.Forms.ImageList
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents optSingleConvertedSubFolder As System.Windows.Forms.RadioButton
    Friend WithEvents optMultipleSeparateConvertedSubFolder As System.Windows.Forms.RadioButton
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog
    Friend WithEvents FBD As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents optMultipleOnePDFEmailAttachment As System.Windows.Forms.RadioButton
    Friend WithEvents optMultipleSeparateEmailAttachment As System.Windows.Forms.RadioButton
    Friend WithEvents tbOnePDFName As System.Windows.Forms.TextBox
    Friend WithEvents optMultipleOnePDFCustomFolder As System.Windows.Forms.RadioButton
    Friend WithEvents optMultipleOnePDFConvertedSubfolder As System.Windows.Forms.RadioButton
    Friend WithEvents ilFiles As System.Windows.Forms.ImageList
    Friend WithEvents optSingleXSubFolder As System.Windows.Forms.RadioButton
    Friend WithEvents lvFiles As System.Windows.Forms.ListView
    Friend WithEvents lblFiles As System.Windows.Forms.Label
    Friend WithEvents cbAdd As System.Windows.Forms.Button
    Friend WithEvents cbRemove As System.Windows.Forms.Button
    Friend WithEvents cbDown As System.Windows.Forms.Button
    Friend WithEvents cbUp As System.Windows.Forms.Button
    Friend WithEvents lblDivider As System.Windows.Forms.Label
    Friend WithEvents panelZip As System.Windows.Forms.Panel
    Friend WithEvents optMultipleOnePDFEmailAttachmentZIP As System.Windows.Forms.RadioButton
    Friend WithEvents optMultipleSeparateEmailAttachmentZIP As System.Windows.Forms.RadioButton
    Friend WithEvents optMultipleOnePDFCustomFolderZIP As System.Windows.Forms.RadioButton
    Friend WithEvents optMultipleOnePDFXSubfolderZIP As System.Windows.Forms.RadioButton
    Friend WithEvents optMultipleSeparateXSubFolderZIP As System.Windows.Forms.RadioButton
    Friend WithEvents optMultipleOnePDFSameFolderZIP As System.Windows.Forms.RadioButton
    Friend WithEvents optMultipleSeparatePDFSameFolderZIP As System.Windows.Forms.RadioButton
    Friend WithEvents lblZip As System.Windows.Forms.Label
    Friend WithEvents optMultipleSeparateCustomFolderZIP As System.Windows.Forms.RadioButton
    Friend WithEvents chkShowOutput As System.Windows.Forms.CheckBox
    Friend WithEvents lblWarningMultiple As System.Windows.Forms.Label
    Friend WithEvents tbSinglePDFName As System.Windows.Forms.TextBox
    Friend WithEvents tbOnePDFNameZIP As System.Windows.Forms.TextBox
    Friend WithEvents cmdSecurity As System.Windows.Forms.Button
    Friend WithEvents cmdWatermark As System.Windows.Forms.Button
    Friend WithEvents panelTIFF As System.Windows.Forms.Panel
    Friend WithEvents tbOnePDFNameTIFF As System.Windows.Forms.TextBox
    Friend WithEvents optMultipleOnePDFEmailAttachmentTIFF As System.Windows.Forms.RadioButton

End Class
