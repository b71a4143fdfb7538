Partial Class frmSettings
    Inherits System.Windows.Forms.Form

    Friend WithEvents optIdentifierTopLeft As RadioButton
    Friend WithEvents optIdentifierTopRight As RadioButton
    Friend WithEvents optIdentifierBottomLeft As RadioButton
    Friend WithEvents optIdentifierTopCenter As RadioButton
    Friend WithEvents cboFonts As ComboBox
    Friend WithEvents lblFont As Label
    Friend WithEvents cboSize As ComboBox
    Friend WithEvents tbSuffix As TextBox
    Friend WithEvents lblSuffix As Label
    Friend WithEvents tbPrefix As TextBox
    Friend WithEvents lblPrefix As Label
    Friend WithEvents lblPlacement As Label
    Friend WithEvents tbStart As TextBox
    Friend WithEvents lblStart As Label
    Friend WithEvents chkFlattenFormFields As CheckBox
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents optMboxEmbedAttachments As RadioButton
    Friend WithEvents Label20 As Label
    Friend WithEvents optMboxIgnoreAttachments As RadioButton
    Friend WithEvents optMboxOwnPdf As RadioButton
    Friend WithEvents optMboxOnePdf As RadioButton
    Friend WithEvents optMboxMergeAllWithoutAttachments As RadioButton
    Friend WithEvents optMboxMergeAllWithAttachmentsEmbedded As RadioButton
    Friend WithEvents optMboxMergeAllWithAttachments As RadioButton
    Friend WithEvents chkRetainExistingBookmarksInCombinedPdf As CheckBox
    Friend WithEvents chkWin11ClassicMenu As CheckBox
    Friend WithEvents chkIncludeBCC As CheckBox
    Friend WithEvents chkIncludeCC As CheckBox
End Class
