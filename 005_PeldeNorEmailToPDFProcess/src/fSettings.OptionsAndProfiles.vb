' Handles the option and profile controls of the settings form. Checkbox and option handlers
' switch dependent controls on or off to match their parent setting, and two pairs of button
' handlers keep lowercase extension lists. The other handlers manage watermark, security and Bates
' profiles, stored as files in the folder from mSecurityWatermark.GetTemplatesFolder and told
' apart by a .wprofile, .sprofile or .bprofile suffix. Each delete handler, and each new handler
' whose dialog returns OK, rebuilds the lists through LoadTemplatesToComboBox(True), which saves
' the chosen defaults into objGlobalSettings before clearing and sets them back afterwards.
' Numbered handlers pass Err details, Erl and their own name to
' mErrorHandling.subGlobalErrorHandler.
Imports PeldeNor.EmailToPDFHelper

Partial Public Class fSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The four attachment sub-options follow this checkbox. Only Enabled changes, so a disabled
    ''' option keeps its Checked value and shows it again when re-enabled.
    ''' </summary>
    Private Sub chkOutputAttachments_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkOutputAttachments.CheckedChanged
        If chkOutputAttachments.Checked Then
            chkExcludeInlineImages.Enabled = True
            chkExcludeHiddenAttachments.Enabled = True
            chkOverwriteFiles.Enabled = True
            chkExcludeAutoDocuments.Enabled = True
        Else
            chkExcludeInlineImages.Enabled = False
            chkExcludeHiddenAttachments.Enabled = False
            chkOverwriteFiles.Enabled = False
            chkExcludeAutoDocuments.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Enables or disables the same twelve controls in both branches: five save-mode option buttons
    ''' and seven exclusion or subfolder checkboxes. Any control added to one branch must also be
    ''' added to the other, or it will stay in the wrong state after a toggle.
    ''' </summary>
    Private Sub chkExportAttachmentsToPDF_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkExportAttachmentsToPDF.CheckedChanged
        If chkExportAttachmentsToPDF.Checked Then
            optSaveAsSeparatePDFs.Enabled = True
            optCombineAttachmentsIntoOnePDF.Enabled = True
            optSaveAsPdfOriginalAttachments.Enabled = True
            optCombineEmailAttachmentsIntoOnePDF.Enabled = True
            optSaveAsPDFPortfolio.Enabled = True
            chkExcludeAttachmentPDFs.Enabled = True
            chkOutputSubFolder.Enabled = True
            chkOutputSubFolderEmailToo.Enabled = True
            chkExcludeZIP.Enabled = True
            chkExcludeMSG.Enabled = True
            chkExcludeEML.Enabled = True
            chkIgnoreStylesInAttachment.Enabled = True

        Else
            optSaveAsPDFPortfolio.Enabled = False
            optSaveAsSeparatePDFs.Enabled = False
            optCombineAttachmentsIntoOnePDF.Enabled = False
            optSaveAsPdfOriginalAttachments.Enabled = False
            optCombineEmailAttachmentsIntoOnePDF.Enabled = False
            chkExcludeAttachmentPDFs.Enabled = False
            chkOutputSubFolder.Enabled = False
            chkOutputSubFolderEmailToo.Enabled = False
            chkExcludeZIP.Enabled = False
            chkExcludeMSG.Enabled = False
            chkExcludeEML.Enabled = False
            chkIgnoreStylesInAttachment.Enabled = False

        End If
    End Sub

    ''' <summary>
    ''' Only closes the form. Nothing here copies control values anywhere first.
    ''' </summary>
    Private Sub cmdExit_Click(sender As System.Object, e As System.EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Lowercases and trims the whole text, splits it on commas and trims each part. For example
    ''' "PDF, docx,pdf" becomes "pdf", "docx" and "pdf", and only the first two are added. Contains
    ''' compares exact strings, so lowercasing first is what makes "PDF" and "pdf" count as the same
    ''' entry. The text box is cleared only when at least one part was added. If every part was
    ''' already listed, the typed text stays.
    ''' </summary>
    Private Sub cmdAddNewExtension_Click(sender As System.Object, e As System.EventArgs) Handles cmdAddNewExtension.Click
10:     On Error GoTo ERROR_ROUTINE
        ' Holds the whole lowercased input, then is reused as the For Each loop variable once
        ' Split has taken that value.
        Dim strExtension As String
        ' Left untyped, so it takes the String array returned by Split.
        Dim vAllExtensions

30:     strExtension = LCase(Trim(Me.txtNewExtension.Text))

40:     If strExtension = "" Then Exit Sub

50:     vAllExtensions = Split(strExtension, ",")

60:     For Each strExtension In vAllExtensions

70:         If Me.lbExtensions.Items.Contains(Trim(strExtension)) = False Then

80:             Me.lbExtensions.Items.Add(Trim(strExtension))

90:             Me.txtNewExtension.Text = ""

100:        End If

110:    Next


130:    Exit Sub

' Any runtime error in the handler lands here. Erl gives the numbered label of the failing
' statement to the global handler.
ERROR_ROUTINE:
140:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cmdAddNewExtension_Click")

    End Sub

    ''' <summary>
    ''' Removes every selected entry by always taking SelectedItems(0) until none are left. Removing
    ''' an item also drops it from SelectedItems, so walking the selection with For Each or an index
    ''' would skip items or fail as the collection shrinks.
    ''' </summary>
    Private Sub cmdRemoveExtensions_Click(sender As System.Object, e As System.EventArgs) Handles cmdRemoveExtensions.Click
10:     On Error GoTo ERROR_ROUTINE

20:     If Me.lbExtensions.Items.Count = 0 Then Exit Sub

30:     If Me.lbExtensions.SelectedItems Is Nothing Then Exit Sub

40:     If Me.lbExtensions.SelectedItems.Count > 0 Then

50:         While Me.lbExtensions.SelectedItems.Count > 0

60:             Me.lbExtensions.Items.Remove(Me.lbExtensions.SelectedItems(0))

70:         End While

80:     End If

90:     Exit Sub

' Reports errors under this handler's name. The list may already have lost some of the selected
' items by then.
ERROR_ROUTINE:
100:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cmdRemoveExtensions_Click")

    End Sub

    ''' <summary>
    ''' Works like cmdAddNewExtension_Click but for the second extension list and text box. An entry
    ''' is checked only against lbExtensions2, so the same extension may sit in both lists.
    ''' </summary>
    Private Sub cmdAddNewExtension2_Click(sender As System.Object, e As System.EventArgs) Handles cmdAddNewExtension2.Click
10:     On Error GoTo ERROR_ROUTINE
        ' Reused as the loop variable after the split, as in the first add handler.
        Dim strExtension As String
        Dim vAllExtensions

30:     strExtension = LCase(Trim(Me.txtNewExtension2.Text))

40:     If strExtension = "" Then Exit Sub

50:     vAllExtensions = Split(strExtension, ",")

60:     For Each strExtension In vAllExtensions

70:         If Me.lbExtensions2.Items.Contains(Trim(strExtension)) = False Then

80:             Me.lbExtensions2.Items.Add(Trim(strExtension))

90:             Me.txtNewExtension2.Text = ""

100:        End If

110:    Next


130:    Exit Sub

ERROR_ROUTINE:
140:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cmdAddNewExtension2_Click")

    End Sub

    ''' <summary>
    ''' Works like cmdRemoveExtensions_Click for lbExtensions2, removing the first selected item
    ''' until the selection is empty.
    ''' </summary>
    Private Sub cmdRemoveExtensions2_Click(sender As System.Object, e As System.EventArgs) Handles cmdRemoveExtensions2.Click
10:     On Error GoTo ERROR_ROUTINE

20:     If Me.lbExtensions2.Items.Count = 0 Then Exit Sub

30:     If Me.lbExtensions2.SelectedItems Is Nothing Then Exit Sub

40:     If Me.lbExtensions2.SelectedItems.Count > 0 Then

50:         While Me.lbExtensions2.SelectedItems.Count > 0

60:             Me.lbExtensions2.Items.Remove(Me.lbExtensions2.SelectedItems(0))

70:         End While

80:     End If

90:     Exit Sub

ERROR_ROUTINE:
100:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cmdRemoveExtensions2_Click")

    End Sub

    ''' <summary>
    ''' Rebuilds the profile list boxes, used for editing, and the default-choice combo boxes from
    ''' the files in the templates folder. With blnReload True, the current combo texts are saved
    ''' first, because clearing Items can reset a combo's Text. The saved values are then applied
    ''' again at the end. Note that this also writes them into objGlobalSettings as the new
    ''' defaults.
    ''' </summary>
    Private Sub LoadTemplatesToComboBox(Optional blnReload As Boolean = False)
10:     On Error GoTo ERROR_ROUTINE
        Dim strFolder As String
        Dim strFile As String
        ' Set by mFileHandling.GetFileNameWithoutExtension for every file, including files that
        ' match no profile suffix and are then ignored.
        Dim strProfileName As String

20:     If blnReload = True Then
            'Store the chosen values
            'So that when we reload we can select the same values
30:         Call RememberChosenTemplateComboBoxesValues()
40:     End If
        'Clear the ComboBoxes
50:     Me.lbTemplatesWatermark.Items.Clear()
60:     Me.lbTemplatesSecurity.Items.Clear()
        ' The list boxes are cleared before the folder is checked. If no folder comes back, the
        ' lists stay empty rather than showing stale names.
        Me.lbTemplatesBates.Items.Clear()

80:     Me.cboTemplatesWatermark1.Items.Clear()

90:     Me.cboTemplatesSecurity1.Items.Clear()
        ' The combo boxes are cleared too, so each reload starts from nothing and no name appears
        ' twice.
        Me.cboTemplatesBates1.Items.Clear()
        'Find available Templates

170:    strFolder = fNZ(mSecurityWatermark.GetTemplatesFolder(), VariantType.Char)
        ' When the folder is empty, the method exits before the blank entries are added and before
        ' the defaults are set again. The combos are left with no items at all.
        If strFolder = "" Then Exit Sub

        'Add a Blank option for the chooser

190:    Me.cboTemplatesWatermark1.Items.Add(" ")

200:    Me.cboTemplatesSecurity1.Items.Add(" ")
        ' Each combo gets a single-space entry first, so "no profile" can be chosen. The default
        ' is only set back below when its trimmed text is not empty, so a saved blank choice
        ' leaves the combo as it is.
        Me.cboTemplatesBates1.Items.Add(" ")


        'Load ComboBoxes

290:    For Each strFile In My.Computer.FileSystem.GetFiles(strFolder)

300:        strProfileName = mFileHandling.GetFileNameWithoutExtension(strFile)

310:        If LCase(Strings.Right(strFile, Len(".wprofile"))) = ".wprofile" Then

370:            Me.cboTemplatesWatermark1.Items.Add(strProfileName)

400:            Me.lbTemplatesWatermark.Items.Add(strProfileName)

410:        ElseIf LCase(Strings.Right(strFile, Len(".sprofile"))) = ".sprofile" Then

420:            Me.cboTemplatesSecurity1.Items.Add(strProfileName)

450:            Me.lbTemplatesSecurity.Items.Add(strProfileName)
4101:       ElseIf LCase(Strings.Right(strFile, Len(".bprofile"))) = ".bprofile" Then

4201:           Me.cboTemplatesBates1.Items.Add(strProfileName)

4501:           Me.lbTemplatesBates.Items.Add(strProfileName)

460:        End If

470:    Next

480:    On Error Resume Next


520:    If Trim(objGlobalSettings.DefaultTemplateWatermark1) <> "" Then

530:        Me.cboTemplatesWatermark1.Text = objGlobalSettings.DefaultTemplateWatermark1

540:    End If

550:    If Trim(objGlobalSettings.DefaultTemplateSecurity1) <> "" Then

560:        Me.cboTemplatesSecurity1.Text = objGlobalSettings.DefaultTemplateSecurity1

570:    End If
5501:   If Trim(objGlobalSettings.DefaultTemplateBates1) <> "" Then

5601:       Me.cboTemplatesBates1.Text = objGlobalSettings.DefaultTemplateBates1

5701:   End If

        'Clear the error
760:    Err.Clear()

770:    Exit Sub

' Only failures before the defaults are set arrive here. Setting the combo texts runs under On
' Error Resume Next, and Err.Clear discards any error from it, so a saved name with no matching
' file is dropped silently.
ERROR_ROUTINE:
780:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSettings.LoadTemplatesToComboBox")

    End Sub

    ''' <summary>
    ''' Copies the three combo texts straight into objGlobalSettings. This is both the temporary
    ''' store used during a reload and the stored default choice, so calling it changes the defaults
    ''' even if the form is later closed.
    ''' </summary>
    Private Sub RememberChosenTemplateComboBoxesValues()
10:     On Error GoTo ERROR_ROUTINE

30:     objGlobalSettings.DefaultTemplateWatermark1 = Me.cboTemplatesWatermark1.Text

40:     objGlobalSettings.DefaultTemplateSecurity1 = Me.cboTemplatesSecurity1.Text
        ' The Bates default is saved beside the other two. All three must be saved before
        ' LoadTemplatesToComboBox clears the combos.
        objGlobalSettings.DefaultTemplateBates1 = Me.cboTemplatesBates1.Text

140:    Exit Sub

ERROR_ROUTINE:
150:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.RememberChosenTemplateComboBoxesValues")

    End Sub

    ''' <summary>
    ''' Asks for a name with a suggested default. InputBox returns an empty string both on Cancel
    ''' and on an empty entry, and either one ends the handler. The name goes to frmWatermark
    ''' through TemplateNameToEdit. The lists are rebuilt only when the dialog returns OK, using
    ''' reload mode so the current default choices stay selected.
    ''' </summary>
    Private Sub cbNewWatermark_Click(sender As System.Object, e As System.EventArgs) Handles cbNewWatermark.Click
10:     On Error GoTo ERROR_ROUTINE
        ' A new dialog instance is made on each click and released in the cleanup under On Error
        ' Resume Next, so a failing Close does not reach the error handler.
        Dim frmProfile As frmWatermark
20:     Dim strProfileToEdit As String = ""

30:     strProfileToEdit = InputBox("Enter a name for the Profile", "New Profile", "Profile1")
        ' No check is made against existing profile names, so a name already in the list is passed
        ' on unchanged.
        If strProfileToEdit = "" Then Exit Sub

40:     frmProfile = New frmWatermark

50:     frmProfile.TemplateNameToEdit = strProfileToEdit

60:     If frmProfile.ShowDialog = Windows.Forms.DialogResult.OK Then

            'reload the list of profiles

70:         Call LoadTemplatesToComboBox(True)

80:     End If

90:     On Error Resume Next
100:    frmProfile.Close()
110:    frmProfile = Nothing

120:    Err.Clear()

130:    Exit Sub

' Errors from the InputBox, from creating the dialog or from the reload land here. Errors in the
' cleanup do not, since it runs under On Error Resume Next.
ERROR_ROUTINE:
140:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cbNewWatermark_Click")


    End Sub

    ''' <summary>
    ''' Opens the profile selected in lbTemplatesWatermark for editing. With nothing selected,
    ''' SelectedItem is Nothing, which VB compares as equal to "", so the handler does nothing. The
    ''' lists are not rebuilt afterwards, whatever the dialog returns.
    ''' </summary>
    Private Sub cbEditWatermark_Click(sender As System.Object, e As System.EventArgs) Handles cbEditWatermark.Click
10:     On Error GoTo ERROR_ROUTINE
        ' Only created when a profile is selected, so the cleanup sits inside the same If.
        Dim frmProfile As frmWatermark
20:     Dim strProfileToEdit As String = ""

30:     strProfileToEdit = Me.lbTemplatesWatermark.SelectedItem

50:     If strProfileToEdit <> "" Then

60:         frmProfile = New frmWatermark

70:         frmProfile.TemplateNameToEdit = strProfileToEdit


90:         If frmProfile.ShowDialog = Windows.Forms.DialogResult.OK Then

                'We saved the profile
                'No action needed

100:        End If

110:        On Error Resume Next
120:        frmProfile.Close()
130:        frmProfile = Nothing

140:        Err.Clear()

150:    End If
160:    Exit Sub

ERROR_ROUTINE:
170:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cbEditWatermark_Click")

    End Sub

    ''' <summary>
    ''' Builds the file path as the cleaned templates folder, a backslash, the selected name and
    ''' ".wprofile". For example, folder C:\T and name Draft give C:\T\Draft.wprofile. This matches
    ''' the folder and suffix that LoadTemplatesToComboBox reads from. A missing file is skipped
    ''' without a message, and the lists are rebuilt either way.
    ''' </summary>
    Private Sub cbRemoveWatermark_Click(sender As System.Object, e As System.EventArgs) Handles cbRemoveWatermark.Click
10:     On Error GoTo ERROR_ROUTINE
20:     Dim strProfileToRemove As String = ""
30:     Dim strFile As String = ""

40:     strProfileToRemove = Me.lbTemplatesWatermark.SelectedItem

50:     If strProfileToRemove <> "" Then

60:         strFile = fncClearEndSlash(mSecurityWatermark.GetTemplatesFolder()) & "\" & strProfileToRemove & ".wprofile"

70:         If My.Computer.FileSystem.FileExists(strFile) = True Then

80:             My.Computer.FileSystem.DeleteFile(strFile)

90:         End If

            'reload the list of profiles

100:        Call LoadTemplatesToComboBox(True)

110:    End If

120:    Exit Sub

' A failed delete, such as a file that is locked or read-only, ends up here and the list rebuild
' is skipped.
ERROR_ROUTINE:
130:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cbRemoveWatermark_Click")

    End Sub

    ''' <summary>
    ''' The same edit flow as for watermarks, but with frmSecurity and the selection in
    ''' lbTemplatesSecurity. No reload follows the dialog.
    ''' </summary>
    Private Sub cbEditSecurity_Click(sender As System.Object, e As System.EventArgs) Handles cbEditSecurity.Click
10:     On Error GoTo ERROR_ROUTINE
        Dim frmProfile As frmSecurity
20:     Dim strProfileToEdit As String = ""

30:     strProfileToEdit = Me.lbTemplatesSecurity.SelectedItem

50:     If strProfileToEdit <> "" Then

60:         frmProfile = New frmSecurity

70:         frmProfile.TemplateNameToEdit = strProfileToEdit


90:         If frmProfile.ShowDialog = Windows.Forms.DialogResult.OK Then

                'We saved the profile
                'No action needed

100:        End If

110:        On Error Resume Next
120:        frmProfile.Close()
130:        frmProfile = Nothing

140:        Err.Clear()

150:    End If
160:    Exit Sub

ERROR_ROUTINE:
170:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cbEditSecurity_Click")


    End Sub

    ''' <summary>
    ''' The same new-profile flow as for watermarks, but with frmSecurity. The lists are rebuilt
    ''' only when the dialog returns OK.
    ''' </summary>
    Private Sub cbNewSecurity_Click(sender As System.Object, e As System.EventArgs) Handles cbNewSecurity.Click
10:     On Error GoTo ERROR_ROUTINE
        Dim frmProfile As frmSecurity
20:     Dim strProfileToEdit As String = ""

30:     strProfileToEdit = InputBox("Enter a name for the Profile", "New Profile", "Profile1")
        ' Cancel or an empty name ends the handler before any dialog is created.
        If strProfileToEdit = "" Then Exit Sub

40:     frmProfile = New frmSecurity

50:     frmProfile.TemplateNameToEdit = strProfileToEdit

60:     If frmProfile.ShowDialog = Windows.Forms.DialogResult.OK Then

            'reload the list of profiles

70:         Call LoadTemplatesToComboBox(True)

80:     End If

90:     On Error Resume Next
100:    frmProfile.Close()
110:    frmProfile = Nothing

120:    Err.Clear()

130:    Exit Sub

ERROR_ROUTINE:
140:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cbNewSecurity_Click")

    End Sub

    ''' <summary>
    ''' Deletes the selected security profile by the same path rule, using the ".sprofile" suffix,
    ''' then rebuilds every list with the defaults kept.
    ''' </summary>
    Private Sub cbRemoveSecurity_Click(sender As System.Object, e As System.EventArgs) Handles cbRemoveSecurity.Click
10:     On Error GoTo ERROR_ROUTINE
20:     Dim strProfileToRemove As String = ""
30:     Dim strFile As String = ""

40:     strProfileToRemove = Me.lbTemplatesSecurity.SelectedItem

50:     If strProfileToRemove <> "" Then

60:         strFile = fncClearEndSlash(mSecurityWatermark.GetTemplatesFolder()) & "\" & strProfileToRemove & ".sprofile"

70:         If My.Computer.FileSystem.FileExists(strFile) = True Then

80:             My.Computer.FileSystem.DeleteFile(strFile)

90:         End If

            'reload the list of profiles

100:        Call LoadTemplatesToComboBox(True)

110:    End If

120:    Exit Sub

ERROR_ROUTINE:
130:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cbRemoveSecurity_Click")

    End Sub


    ''' <summary>
    ''' The page-number group and the checkbox for appended PDFs are both tied to this one checkbox.
    ''' Either control is usable only while page numbers are turned on.
    ''' </summary>
    Private Sub chkAddPageNumber_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkAddPageNumber.CheckedChanged

        gbPageNumber.Enabled = chkAddPageNumber.Checked

        '10.0.118
        Me.chkPageNumberToAppendedPDF.Enabled = chkAddPageNumber.Checked

    End Sub
    ''' <summary>
    ''' The footer caption text box can only be edited while the caption option is checked.
    ''' </summary>
    Private Sub chkAddFooterCaption_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkAddFooterCaption.CheckedChanged

        tbFooterCaption.Enabled = chkAddFooterCaption.Checked

    End Sub

    ''' <summary>
    ''' Passes a fixed web address to ExecuteShell. Any error from ExecuteShell goes to the global
    ''' handler under this handler's name.
    ''' </summary>
    Private Sub lblLearnPDFPortfolio_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblLearnPDFPortfolio.LinkClicked
10:     On Error GoTo ERROR_ROUTINE
20:     Dim strURL As String = ""


        strURL = "https://www.peldenor.com/kb/what-is-a-pdf-portfolio/"

140:    ExecuteShell(strURL)

150:    Exit Sub

ERROR_ROUTINE:
160:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.lblLearnPDFPortfolio_LinkClicked")

    End Sub

    ''' <summary>
    ''' The five MSG conversion choices follow this checkbox. This handler does not look at
    ''' optConvertNewAttachmentToPdfNothing, so that handler has to keep both rules in line.
    ''' </summary>
    Private Sub chkConvertMsgToPdf_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkConvertMsgToPdf.CheckedChanged
10:     On Error GoTo ERROR_ROUTINE

20:     optMsgSaveAsPdfPortfolio.Enabled = chkConvertMsgToPdf.Checked
30:     optMsgOwnPDFs.Enabled = chkConvertMsgToPdf.Checked
40:     optMsgOnePDF.Enabled = chkConvertMsgToPdf.Checked
50:     optMsgIgnoreAttachments.Enabled = chkConvertMsgToPdf.Checked
60:     optMsgPrompt.Enabled = chkConvertMsgToPdf.Checked

70:     Exit Sub

ERROR_ROUTINE:
80:     mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.chkConvertMsgToPdf_CheckedChanged")

    End Sub

    ''' <summary>
    ''' The three ZIP conversion choices follow this checkbox, the same way the MSG choices follow
    ''' chkConvertMsgToPdf.
    ''' </summary>
    Private Sub chkConvertZipToPdf_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkConvertZipToPdf.CheckedChanged
10:     On Error GoTo ERROR_ROUTINE

20:     optZipOwnPDFs.Enabled = chkConvertZipToPdf.Checked
30:     optZipOnePDF.Enabled = chkConvertZipToPdf.Checked
40:     optZipPrompt.Enabled = chkConvertZipToPdf.Checked

50:     Exit Sub

ERROR_ROUTINE:
60:     mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.chkConvertZipToPdf_CheckedChanged")

    End Sub

    ''' <summary>
    ''' When "nothing" is chosen, both converter checkboxes and all eight of their sub-options are
    ''' disabled. Otherwise each sub-option is enabled only if its own checkbox is checked.
    ''' Disabling a checkbox leaves its Checked value unchanged, so its CheckedChanged handler never
    ''' runs. That is why the sub-options are set here too. For example, with "nothing" cleared, MSG
    ''' checked and ZIP unchecked, the five MSG choices turn on and the three ZIP choices stay off.
    ''' </summary>
    Private Sub optConvertNewAttachmentToPdfNothing_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles optConvertNewAttachmentToPdfNothing.CheckedChanged
10:     On Error GoTo ERROR_ROUTINE

20:     chkConvertZipToPdf.Enabled = Not (optConvertNewAttachmentToPdfNothing.Checked)
30:     chkConvertMsgToPdf.Enabled = Not (optConvertNewAttachmentToPdfNothing.Checked)

40:     optMsgSaveAsPdfPortfolio.Enabled = Not (optConvertNewAttachmentToPdfNothing.Checked) And chkConvertMsgToPdf.Checked
50:     optMsgOwnPDFs.Enabled = Not (optConvertNewAttachmentToPdfNothing.Checked) And chkConvertMsgToPdf.Checked
60:     optMsgOnePDF.Enabled = Not (optConvertNewAttachmentToPdfNothing.Checked) And chkConvertMsgToPdf.Checked
70:     optMsgIgnoreAttachments.Enabled = Not (optConvertNewAttachmentToPdfNothing.Checked) And chkConvertMsgToPdf.Checked
80:     optMsgPrompt.Enabled = Not (optConvertNewAttachmentToPdfNothing.Checked) And chkConvertMsgToPdf.Checked

90:     optZipOwnPDFs.Enabled = Not (optConvertNewAttachmentToPdfNothing.Checked) And chkConvertZipToPdf.Checked
100:    optZipOnePDF.Enabled = Not (optConvertNewAttachmentToPdfNothing.Checked) And chkConvertZipToPdf.Checked
110:    optZipPrompt.Enabled = Not (optConvertNewAttachmentToPdfNothing.Checked) And chkConvertZipToPdf.Checked
120:    Exit Sub

ERROR_ROUTINE:
130:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.optConvertNewAttachmentToPdfNothing_CheckedChanged")

    End Sub

    ''' <summary>
    ''' Opens a second fixed web address through ExecuteShell, with the same error reporting as the
    ''' portfolio link.
    ''' </summary>
    Private Sub lblLearnAttachmentTypes_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblLearnAttachmentTypes.LinkClicked
        On Error GoTo ERROR_ROUTINE


20:     Dim strURL As String = ""

        strURL = "https://www.peldenor.com/kb/what-are-the-types-of-attachment-i-can-produce-pdf-documents-from/"

140:    ExecuteShell(strURL)

150:    Exit Sub

ERROR_ROUTINE:
160:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.lblLearnAttachmentTypes_LinkClicked")

    End Sub

    ''' <summary>
    ''' The suffix text box can only be edited while the flag-as-completed option is checked.
    ''' </summary>
    Private Sub chkFlagOriginalEmailAsCompleted_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkFlagOriginalEmailAsCompleted.CheckedChanged

        tbFowardedSuffix.Enabled = chkFlagOriginalEmailAsCompleted.Checked

    End Sub

    ''' <summary>
    ''' The page-count combo box is usable only while the two-pages option is checked.
    ''' </summary>
    Private Sub chk2PagesPDF_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chk2PagesPDF.CheckedChanged

        Me.cmbPages.Enabled = Me.chk2PagesPDF.Checked

    End Sub

    ''' <summary>
    ''' Uses the list view item's index directly as the tab index. The items in lvMains must stay in
    ''' the same order as the pages in tabMains, and there must be no more items than tabs.
    ''' </summary>
    Private Sub lvMains_ItemSelectionChanged(sender As System.Object, e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lvMains.ItemSelectionChanged

        'Change tab to selected
        Me.tabMains.SelectedIndex = e.ItemIndex

    End Sub

    ''' <summary>
    ''' The same edit flow as for the other profile types, but with frmBates and the selection in
    ''' lbTemplatesBates. No reload follows the dialog.
    ''' </summary>
    Private Sub cbEditBates_Click(sender As System.Object, e As System.EventArgs) Handles cbEditBates.Click
10:     On Error GoTo ERROR_ROUTINE
        Dim frmProfile As frmBates
20:     Dim strProfileToEdit As String = ""

30:     strProfileToEdit = Me.lbTemplatesBates.SelectedItem

50:     If strProfileToEdit <> "" Then

60:         frmProfile = New frmBates

70:         frmProfile.TemplateNameToEdit = strProfileToEdit


90:         If frmProfile.ShowDialog = Windows.Forms.DialogResult.OK Then

                'We saved the profile
                'No action needed

100:        End If

110:        On Error Resume Next
120:        frmProfile.Close()
130:        frmProfile = Nothing

140:        Err.Clear()

150:    End If
160:    Exit Sub

ERROR_ROUTINE:
170:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cbEditBates_Click")

    End Sub

    ''' <summary>
    ''' The same new-profile flow, but with frmBates. Only an OK result rebuilds the lists.
    ''' </summary>
    Private Sub cbNewBates_Click(sender As System.Object, e As System.EventArgs) Handles cbNewBates.Click
10:     On Error GoTo ERROR_ROUTINE
        Dim frmProfile As frmBates
20:     Dim strProfileToEdit As String = ""

30:     strProfileToEdit = InputBox("Enter a name for the Profile", "New Profile", "Profile1")
        If strProfileToEdit = "" Then Exit Sub

40:     frmProfile = New frmBates

50:     frmProfile.TemplateNameToEdit = strProfileToEdit

60:     If frmProfile.ShowDialog = Windows.Forms.DialogResult.OK Then

            'reload the list of profiles

70:         Call LoadTemplatesToComboBox(True)

80:     End If

90:     On Error Resume Next
100:    frmProfile.Close()
110:    frmProfile = Nothing

120:    Err.Clear()

130:    Exit Sub

ERROR_ROUTINE:
140:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cbNewBates_Click")

    End Sub
    ''' <summary>
    ''' Deletes the selected Bates profile using the ".bprofile" suffix, then rebuilds the lists in
    ''' reload mode. A file that does not exist is skipped without a message.
    ''' </summary>
    Private Sub cbDeleteBates_Click(sender As System.Object, e As System.EventArgs) Handles cbDeleteBates.Click
10:     On Error GoTo ERROR_ROUTINE
20:     Dim strProfileToRemove As String = ""
30:     Dim strFile As String = ""

40:     strProfileToRemove = Me.lbTemplatesBates.SelectedItem

50:     If strProfileToRemove <> "" Then

60:         strFile = fncClearEndSlash(mSecurityWatermark.GetTemplatesFolder()) & "\" & strProfileToRemove & ".bprofile"

70:         If My.Computer.FileSystem.FileExists(strFile) = True Then

80:             My.Computer.FileSystem.DeleteFile(strFile)

90:         End If

            'reload the list of profiles

100:        Call LoadTemplatesToComboBox(True)

110:    End If

120:    Exit Sub

' A failed delete is reported here, and the list rebuild is skipped.
ERROR_ROUTINE:
130:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.cbDeleteBates_Click")

    End Sub
End Class
