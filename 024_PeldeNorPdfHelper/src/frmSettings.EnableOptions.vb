' Keeps dependent settings controls usable only while the checkbox that governs them is on, by
' copying each governing control's checked state onto its dependents' Enabled property. The
' handlers share nothing but the form's controls. Each one runs only when its own control raises
' its event, so the dependents follow the governing checkbox only after it changes.
Partial Public Class frmSettings
    Inherits System.Windows.Forms.Form

#Region "Controls Click Events"
    ''' <summary>
    ''' CheckState is converted with CBool, so Unchecked (0) disables the algorithm and scope
    ''' options, while both Checked (1) and Indeterminate (2) enable them.
    ''' </summary>
    Private Sub chkAdvancedEncryptionSettings_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAdvancedEncryptionSettings.CheckedChanged
10:     On Error GoTo ErrorHandler

20:     optRC4_40.Enabled = CBool(chkAdvancedEncryptionSettings.CheckState)
        optRC4_128.Enabled = CBool(chkAdvancedEncryptionSettings.CheckState)

30:     optAES_128.Enabled = CBool(chkAdvancedEncryptionSettings.CheckState)
        optAES_256.Enabled = CBool(chkAdvancedEncryptionSettings.CheckState)

70:     lblEncryptionAlgorithm.Enabled = CBool(chkAdvancedEncryptionSettings.CheckState)

3490:   optEncryptAll.Enabled = CBool(chkAdvancedEncryptionSettings.CheckState)
3500:   optEncryptContent.Enabled = CBool(chkAdvancedEncryptionSettings.CheckState)
3510:   optEncryptMetadata.Enabled = CBool(chkAdvancedEncryptionSettings.CheckState)
3520:   optEncryptEmbeddedFiles.Enabled = CBool(chkAdvancedEncryptionSettings.CheckState)

110:    Exit Sub
' Erl reports the nearest numeric label reached before the failure, so an error on the unlabelled
' RC4-128 assignment is reported as 20.
ErrorHandler:
120:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.chkApplyPdfCompression_CheckedChanged")
    End Sub

    ''' <summary>
    ''' The caption text and its header or footer placement are enabled together, so a placement can
    ''' be chosen only while a caption is requested.
    ''' </summary>
    Private Sub chkAddTitleCaption_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAddTitleCaption.CheckedChanged
        tbTitleCaption.Enabled = chkAddTitleCaption.Checked
        optTitleCaptionHeader.Enabled = chkAddTitleCaption.Checked
        optTitleCaptionFooter.Enabled = chkAddTitleCaption.Checked
    End Sub

    Private Sub chkPrintFileNameInHeader_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPrintFileNameInHeader.CheckedChanged
        optFileNameTop.Enabled = chkPrintFileNameInHeader.Checked
        optFileNameBottom.Enabled = chkPrintFileNameInHeader.Checked
    End Sub

    ''' <summary>
    ''' Only the path text is cleared here.
    ''' </summary>
    Private Sub cbDeleteSignatureFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cbDeleteSignatureFile.Click
        tbSignaturePath.Text = ""
    End Sub

    ''' <summary>
    ''' Add, Edit and Remove are enabled or disabled as one group.
    ''' </summary>
    Private Sub chkEnableAutomation_CheckedChanged(sender As Object, e As EventArgs) Handles chkEnableAutomation.CheckedChanged
        cmdAdd.Enabled = chkEnableAutomation.Checked
        cmdEdit.Enabled = chkEnableAutomation.Checked
        cmdRemove.Enabled = chkEnableAutomation.Checked
    End Sub
#End Region

End Class
