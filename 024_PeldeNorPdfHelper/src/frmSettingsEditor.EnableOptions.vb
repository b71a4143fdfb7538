' Keeps groups of option controls usable only while the checkbox that governs them is ticked. Each
' CheckedChanged handler copies that checkbox's Checked value into Enabled on its dependent
' controls. Only Enabled changes, so a greyed-out choice keeps its Checked state and cmdSave still
' writes it. None of the handlers read sender or e, so frmSettingsEditor_Load can call them with
' Nothing to sync the controls once the stored values are loaded.
Partial Public Class frmSettingsEditor
    Inherits System.Windows.Forms.Form

#Region "GUI-EVENT-PROCEDURES"

    Private Sub chkAdvancedEncryptionSettings_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAdvancedEncryptionSettings.CheckedChanged
10:     On Error GoTo ErrorHandler

20:     optRC4_40.Enabled = chkAdvancedEncryptionSettings.Checked
        optRC4_128.Enabled = chkAdvancedEncryptionSettings.Checked

30:     optAES_128.Enabled = chkAdvancedEncryptionSettings.Checked
        optAES_256.Enabled = chkAdvancedEncryptionSettings.Checked

70:     lblEncryptionAlgorithm.Enabled = chkAdvancedEncryptionSettings.Checked
3490:   optEncryptAll.Enabled = chkAdvancedEncryptionSettings.Checked
3500:   optEncryptContent.Enabled = chkAdvancedEncryptionSettings.Checked
3510:   optEncryptMetadata.Enabled = chkAdvancedEncryptionSettings.Checked
3520:   optEncryptEmbeddedFiles.Enabled = chkAdvancedEncryptionSettings.Checked

110:    Exit Sub
' Erl gives the most recent numbered label reached before the error, so a failure on the
' unlabelled line after 20 is reported as 20.
ErrorHandler:
120:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.chkApplyPdfCompression_CheckedChanged")
    End Sub

    Private Sub chkAddTitleCaption_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAddTitleCaption.CheckedChanged
        tbTitleCaption.Enabled = chkAddTitleCaption.Checked
        ' The header and footer options keep their Checked state while disabled, so the title
        ' caption location is still saved from them.
        optTitleCaptionHeader.Enabled = chkAddTitleCaption.Checked
        optTitleCaptionFooter.Enabled = chkAddTitleCaption.Checked
    End Sub

    Private Sub chkPrintFileNameInHeader_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPrintFileNameInHeader.CheckedChanged
        optFileNameTop.Enabled = chkPrintFileNameInHeader.Checked
        optFileNameBottom.Enabled = chkPrintFileNameInHeader.Checked
    End Sub

    Private Sub cbDeleteSignatureFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDeleteSignatureFile.Click
        ' With the path empty, both signature checks in cmdSave_Click are skipped, because each
        ' runs only when the trimmed path is non-empty.
        tbSignaturePath.Text = ""
    End Sub

    Private Sub lvMains_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvMains.SelectedIndexChanged
    End Sub

#End Region

End Class
