''' <summary>
''' A dialog for editing PDF security settings: an open password, a permissions password and eight
''' permission flags, kept as named templates in objGlobalSettings.Securitys.dicList. The caller
''' sets blnSettingsMode and TemplateNameToEdit before the form loads. In settings mode the form
''' edits or creates one named template. Otherwise the user picks or types a template in
''' cboTemplates, and that choice is remembered in the UI settings. On load, the form copies
''' PDFSecurity into the controls and then syncs which controls are enabled. On save, it validates
''' the input and writes through SaveSecurityTemplate, which adds or replaces the dictionary entry
''' and persists every template. After an OK result, callers read PDFSecurity and
''' TemplateNameToEdit.
''' </summary>
Public Class frmSecurity
    ''' <summary>
    ''' Holds the settings shown or produced by the form. It is replaced by Load, by a combo
    ''' selection and by every SaveSecurityTemplate call, so after Cancel it holds whatever the last
    ''' of these put there.
    ''' </summary>
    Public PDFSecurity As New cSecurity
    ''' <summary>
    ''' Must be set before the form loads, because both frmSecurity_Load and cmdSave_Click branch on
    ''' it.
    ''' </summary>
    Public blnSettingsMode As Boolean = False
    ''' <summary>
    ''' In settings mode, an empty value means a new template, and a non-empty value locks the name
    ''' box and loads that entry. Each successful save overwrites it with the name that was saved.
    ''' </summary>
    Public TemplateNameToEdit As String = ""

    ''' <summary>
    ''' Checks run in a fixed order, and each failure shows lblWarning and returns without a
    ''' DialogResult, so the dialog stays open. Empty passwords are rejected only when their
    ''' checkbox is checked, while identical trimmed passwords (for example "abc" and "abc") are
    ''' rejected even if the permissions box is unchecked. Settings mode needs only a template name.
    ''' The other mode also needs at least one password option, records the chosen name as the
    ''' remembered selection, and rebuilds PDFSecurity from the controls without a TemplateName.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click

10:     On Error GoTo ErrorHandler

220:    If Trim(tbOpenPassword.Text) = "" And chkRequireOpenPassword.Checked = True Then
230:        lblWarning.Text = "Document Open Password cannot be empty!"
240:        Exit Sub
        End If

260:    If Trim(tbPermissionsPassword.Text) = "" And chkRestrictPDF.Checked = True Then
270:        lblWarning.Text = "Permissions Password cannot be empty!"
280:        Exit Sub
        End If

140:    If Trim(tbOpenPassword.Text) <> "" Then
150:        If Trim(tbOpenPassword.Text) = Trim(tbPermissionsPassword.Text) Then
160:            lblWarning.Text = "The Document Open Password and Permissions Password cannot be the same!"
170:            Exit Sub
            End If
190:
        End If

20:     If blnSettingsMode Then
30:         If Trim(tbTemplateName.Text) = "" Then
40:             lblWarning.Text = "Enter a template name to continue!"
50:             Exit Sub
            End If

80:         TemplateNameToEdit = Trim(tbTemplateName.Text)

1501:       SaveSecurityTemplate(TemplateNameToEdit)

1601:
        Else
1701:       If Trim(cboTemplates.Text) <> "" Then

1801:           If chkRequireOpenPassword.Checked = False And chkRestrictPDF.Checked = False Then
1901:               lblWarning.Text = "You need to enable at least a Document Open Password or Permissions Password or both to continue!"
200:                Exit Sub
                End If

300:            mSettings.objUISettings.SelectedTemplate_Security = Trim(cboTemplates.Text)

310:            mSettings.objUISettings.SaveUITemplates()

330:            TemplateNameToEdit = Trim(cboTemplates.Text)

400:            SaveSecurityTemplate(TemplateNameToEdit)

410:
            Else
420:            lblWarning.Text = "Choose an existing profile or type in a new name to continue"
430:            Exit Sub
            End If


450:        PDFSecurity = New cSecurity
460:        PDFSecurity.blnOpenPassword = chkRequireOpenPassword.Checked
470:        PDFSecurity.strOpenPassword = tbOpenPassword.Text
480:        PDFSecurity.blnPermissionsPassword = chkRestrictPDF.Checked
490:        PDFSecurity.strPermissionsPassword = tbPermissionsPassword.Text
500:        PDFSecurity.blnAllowQualityPrint = chkAllowQualityPrint.Checked
510:        PDFSecurity.blnAllowPrinting = chkAllowPrinting.Checked
520:        PDFSecurity.blnAllowChanges = chkAllowChanges.Checked
530:        PDFSecurity.blnAllowCopy = chkAllowCopy.Checked
540:        PDFSecurity.blnAllowAnnotation = chkAllowAnnotation.Checked
550:        PDFSecurity.blnAllowAssembly = chkAllowAssembly.Checked
560:        PDFSecurity.blnAllowAccessibility = chkAllowAccessibility.Checked
570:        PDFSecurity.blnAllowFormFilling = chkAllowFormFilling.Checked


580:
        End If

590:    Me.DialogResult = Windows.Forms.DialogResult.OK
600:    Exit Sub

' Erl reports the numeric label of the failing line, so the labels identify where the error
' happened.
ErrorHandler:
610:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSecurity.cmdSave_Click")

    End Sub


    ''' <summary>
    ''' Returns Cancel without touching the stored templates. Any templates already saved or removed
    ''' with the template buttons stay saved.
    ''' </summary>
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Fires only when Checked actually changes, which is why Load and LoadSettingsFromParameters
    ''' also call OpenPasswordControls directly.
    ''' </summary>
    Private Sub chkRequireOpenPassword_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkRequireOpenPassword.CheckedChanged
        OpenPasswordControls(chkRequireOpenPassword.Checked)
    End Sub

    ''' <summary>
    ''' Only the Enabled state changes. The text is kept, and it is still copied into PDFSecurity
    ''' and checked by cmdSave_Click when the box is disabled.
    ''' </summary>
    Private Sub OpenPasswordControls(ByVal blnEnable As Boolean)
        tbOpenPassword.Enabled = blnEnable
        lblOpenPassword.Enabled = blnEnable
        lblOpenPasswordInfo.Enabled = blnEnable
        pb1.Enabled = blnEnable
    End Sub

    Private Sub chkRestrictPDF_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRestrictPDF.CheckedChanged
        MasterPasswordControls(chkRestrictPDF.Checked)
    End Sub

    ''' <summary>
    ''' All eight permission checkboxes and the permissions password follow chkRestrictPDF. Their
    ''' values are kept and saved even while disabled.
    ''' </summary>
    Private Sub MasterPasswordControls(ByVal blnEnable As Boolean)
        lblPermissionsPassword.Enabled = blnEnable
        lblPermissionsPasswordInfo.Enabled = blnEnable
        chkAllowPrinting.Enabled = blnEnable
        chkAllowChanges.Enabled = blnEnable
        chkAllowCopy.Enabled = blnEnable
        tbPermissionsPassword.Enabled = blnEnable
        pb2.Enabled = blnEnable
        chkAllowQualityPrint.Enabled = blnEnable
        chkAllowAnnotation.Enabled = blnEnable
        chkAllowAssembly.Enabled = blnEnable
        chkAllowAccessibility.Enabled = blnEnable
        chkAllowFormFilling.Enabled = blnEnable
    End Sub

    ''' <summary>
    ''' The two panels are stacked at the same spot, and only the one for the current mode is shown.
    ''' The non-settings branch tries, in order: the remembered UI selection, the global default
    ''' template (using PDFParameters.PDFSecurity), and then objUISettings or PDFParameters
    ''' depending on blnInitializePDFSecurity. After that, PDFSecurity is copied into the controls.
    ''' PDFSecurity must not be Nothing at that point, or the copy goes to ErrorHandler.
    ''' </summary>
    Private Sub frmSecurity_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

10:     On Error GoTo ErrorHandler

20:     PanelCurrentTemplate.Left = PanelLoadTemplate.Left
30:     PanelCurrentTemplate.Top = PanelLoadTemplate.Top

40:     If blnSettingsMode = False Then
50:         PanelLoadTemplate.Visible = True
60:         PanelCurrentTemplate.Visible = False
            ' The combo is filled before its Text is set from the remembered or default name, so
            ' that name can match a listed item.
            objGlobalSettings.Securitys.ToComboBox(cboTemplates, True)

80:         mSettings.objUISettings.ReadUITemplates()

90:         If Trim(mSettings.objUISettings.SelectedTemplate_Security) <> "" Then
100:            On Error Resume Next
110:            cboTemplates.Text = Trim(mSettings.objUISettings.SelectedTemplate_Security)

120:            Err.Clear()

                ' On Error Resume Next, set above, is still in effect here. If the remembered name
                ' is no longer in the dictionary, PDFSecurity keeps its earlier value.
                If objGlobalSettings.Securitys.dicList.ContainsKey(cboTemplates.Text) Then
                    PDFSecurity = objGlobalSettings.Securitys.dicList.Item(cboTemplates.Text)
                End If

140:
            End If

150:        If Trim(cboTemplates.Text) = "" Then
160:            If Trim(objGlobalSettings.DefaultTemplateSecurity) <> "" Then
170:                PDFSecurity = PDFParameters.PDFSecurity
180:                On Error Resume Next
190:                cboTemplates.Text = Trim(objGlobalSettings.DefaultTemplateSecurity)
200:                Err.Clear()
210:                On Error GoTo ErrorHandler

220:
                Else
230:                If blnInitializePDFSecurity = False Then
240:                    PDFSecurity = objUISettings.PDFSecurity
250:
                    Else
260:                    PDFSecurity = PDFParameters.PDFSecurity
270:
                    End If


280:
                End If

380:
            End If



390:
        Else
400:        PanelLoadTemplate.Visible = False
410:        PanelCurrentTemplate.Visible = True
420:        tbTemplateName.Text = TemplateNameToEdit
430:        If TemplateNameToEdit <> "" Then
440:            tbTemplateName.ReadOnly = True
450:            tbTemplateName.BackColor = Color.PaleGoldenrod
460:            lblSecurity.Text = "Edit Security"
470:
            Else
480:            lblSecurity.Text = "New Security"
490:
            End If

710:        If objGlobalSettings.Securitys.dicList.ContainsKey(TemplateNameToEdit) Then
720:            PDFSecurity = objGlobalSettings.Securitys.dicList.Item(TemplateNameToEdit)
730:
            End If

550:
        End If

560:    chkRequireOpenPassword.Checked = PDFSecurity.blnOpenPassword
570:    tbOpenPassword.Text = PDFSecurity.strOpenPassword
580:    chkRestrictPDF.Checked = PDFSecurity.blnPermissionsPassword
590:    tbPermissionsPassword.Text = PDFSecurity.strPermissionsPassword
600:    chkAllowQualityPrint.Checked = PDFSecurity.blnAllowQualityPrint
610:    chkAllowPrinting.Checked = PDFSecurity.blnAllowPrinting
620:    chkAllowChanges.Checked = PDFSecurity.blnAllowChanges
630:    chkAllowCopy.Checked = PDFSecurity.blnAllowCopy
640:    chkAllowAnnotation.Checked = PDFSecurity.blnAllowAnnotation
650:    chkAllowAssembly.Checked = PDFSecurity.blnAllowAssembly
660:    chkAllowAccessibility.Checked = PDFSecurity.blnAllowAccessibility
670:    chkAllowFormFilling.Checked = PDFSecurity.blnAllowFormFilling


680:    OpenPasswordControls(chkRequireOpenPassword.Checked)
690:    MasterPasswordControls(chkRestrictPDF.Checked)

700:    If blnSettingsMode Then
7101:       If TemplateNameToEdit = "" Then
7201:           LoadDefaultparametersToControls()
7301:
            End If
740:        tbTemplateName.Focus()
        Else
            ' If no template name was resolved, the defaults replace whatever PDFSecurity had just
            ' put into the controls. For example, with no remembered selection and no default, the
            ' form opens with the open password required and empty, and all permissions allowed.
            If cboTemplates.Text = "" Then
                LoadDefaultparametersToControls()
            End If


750:
        End If

760:    Exit Sub

ErrorHandler:
770:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSecurity.frmSecurity_Load")
    End Sub

    ''' <summary>
    ''' Sets the defaults: an open password required but still blank, no permissions password, and
    ''' every permission allowed. Changing a Checked value fires the CheckedChanged handlers, which
    ''' update the enabled state. Saving these defaults fails until an open password is typed.
    ''' </summary>
    Private Sub LoadDefaultparametersToControls()

10:     On Error GoTo ErrorHandler

20:     chkRequireOpenPassword.Checked = True
30:     tbOpenPassword.Text = ""
40:     chkRestrictPDF.Checked = False
50:     tbPermissionsPassword.Text = ""
        chkAllowQualityPrint.Checked = True
60:     chkAllowPrinting.Checked = True
70:     chkAllowChanges.Checked = True
80:     chkAllowCopy.Checked = True
90:     chkAllowAnnotation.Checked = True
100:    chkAllowAssembly.Checked = True
110:    chkAllowAccessibility.Checked = True
120:    chkAllowFormFilling.Checked = True

130:    Exit Sub

ErrorHandler:
140:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSecurity_LoadDefaultparametersToControls")

    End Sub

    ''' <summary>
    ''' A name found in the dictionary is loaded into the controls. A typed name that is not found
    ''' leaves the controls as they are, but still enables Save and Remove. An empty selection
    ''' resets the controls to the defaults and disables both buttons.
    ''' </summary>
    Private Sub cboTemplates_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTemplates.SelectedIndexChanged

10:     On Error GoTo ErrorHandler

20:     Dim strTemplate As String = ""
30:
40:     strTemplate = Trim(cboTemplates.Text)
50:
60:     If objGlobalSettings.Securitys.dicList.ContainsKey(strTemplate) Then
70:         PDFSecurity = objGlobalSettings.Securitys.dicList.Item(strTemplate)
80:         LoadSettingsFromParameters(PDFSecurity)
90:         lblWarning.Text = "'" & strTemplate & "' loaded!"

100:
        End If

110:    If Trim(strTemplate) <> "" Then
120:        cbSaveTemplate.Enabled = True
130:        cbRemove.Enabled = True
140:
        Else
            LoadDefaultparametersToControls()
150:        cbSaveTemplate.Enabled = False
160:        cbRemove.Enabled = False

170:
        End If

180:    Exit Sub

ErrorHandler:
190:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSecurity.cboTemplates_SelectedIndexChanged")
    End Sub

    ''' <summary>
    ''' Saves the current control values as a new template under the entered name. It then refills
    ''' the combo and selects the new entry.
    ''' </summary>
    Private Sub cbNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbNew.Click
        On Error GoTo ErrorHandler

        Dim strTemplateName As String = ""

10:     strTemplateName = InputBox("Enter a name for the Profile", "New Profile", "Profile1")

20:     If strTemplateName = "" Then
            ' InputBox returns an empty string when the user cancels, so Cancel and an empty name
            ' both end here.
            Exit Sub
        End If

40:     If objGlobalSettings.Securitys.dicList.ContainsKey(strTemplateName) Then
50:         MsgBox("A Profile with the same name already exists!" & vbCrLf & "Please try with another name")
            ' Existing names are refused here, because SaveSecurityTemplate would silently
            ' overwrite them.
            Exit Sub
        End If

70:     SaveSecurityTemplate(strTemplateName)
80:     lblWarning.Text = "Profile Created!"
90:     objGlobalSettings.Securitys.ToComboBox(cboTemplates, True)
100:    cboTemplates.Text = strTemplateName
        Exit Sub

ErrorHandler:
800:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSecurity.cbNew_Click")
    End Sub

    ''' <summary>
    ''' Only overwrites a template that already exists. A typed name that is not in the dictionary
    ''' does nothing, and cbNew is the button that creates templates.
    ''' </summary>
    Private Sub cbSaveTemplate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSaveTemplate.Click
        On Error GoTo ErrorHandler
        Dim strTemplateName As String = ""

10:     strTemplateName = Trim(cboTemplates.Text)

30:     If objGlobalSettings.Securitys.dicList.ContainsKey(strTemplateName) Then

50:         SaveSecurityTemplate(strTemplateName)
60:         lblWarning.Text = "Profile Saved!"

        End If

70:     Exit Sub

ErrorHandler:
80:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSecurity.cbSaveTemplate_Click")
    End Sub

    ''' <summary>
    ''' Removes the template and persists the list at once. It then clears the global default and
    ''' the remembered UI selection when either names this template, saving each one. Those clears
    ''' run even if the name was not in the dictionary.
    ''' </summary>
    Private Sub cbRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbRemove.Click
        On Error GoTo ErrorHandler

        Dim strTemplate As String = ""

10:     strTemplate = Trim(cboTemplates.Text)

30:     If objGlobalSettings.Securitys.dicList.ContainsKey(strTemplate) Then
            objGlobalSettings.Securitys.dicList.Remove(strTemplate)
            objGlobalSettings.SaveSecurityTemplates()

        End If


50:     objGlobalSettings.Securitys.ToComboBox(cboTemplates, True)
60:     cboTemplates.Text = ""

130:    If objGlobalSettings.DefaultTemplateSecurity = strTemplate Then
140:        objGlobalSettings.DefaultTemplateSecurity = ""
150:        objGlobalSettings.WriteSettings()
160:
        End If

170:    If objUISettings.SelectedTemplate_Security = strTemplate Then
180:        objUISettings.SelectedTemplate_Security = ""
190:        objUISettings.SaveUITemplates()
200:
        End If

70:     Exit Sub

ErrorHandler:
80:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSecurity.cbRemove_Click")

    End Sub

    ''' <summary>
    ''' Every call builds a fresh cSecurity from the controls instead of editing the object
    ''' PDFSecurity held, and makes it the new PDFSecurity. The dictionary write is an upsert, so
    ''' Add is reached only for a name not yet present. The full template set is then persisted.
    ''' </summary>
    Private Sub SaveSecurityTemplate(ByVal strTemplate As String)
10:     On Error GoTo ErrorHandler

        PDFSecurity = New cSecurity

        PDFSecurity.TemplateName = strTemplate
50:     PDFSecurity.blnOpenPassword = chkRequireOpenPassword.Checked
60:     PDFSecurity.strOpenPassword = tbOpenPassword.Text
70:     PDFSecurity.blnPermissionsPassword = chkRestrictPDF.Checked
80:     PDFSecurity.strPermissionsPassword = tbPermissionsPassword.Text
90:     PDFSecurity.blnAllowQualityPrint = chkAllowQualityPrint.Checked
100:    PDFSecurity.blnAllowPrinting = chkAllowPrinting.Checked
110:    PDFSecurity.blnAllowChanges = chkAllowChanges.Checked
120:    PDFSecurity.blnAllowCopy = chkAllowCopy.Checked
130:    PDFSecurity.blnAllowAnnotation = chkAllowAnnotation.Checked
140:    PDFSecurity.blnAllowAssembly = chkAllowAssembly.Checked
150:    PDFSecurity.blnAllowAccessibility = chkAllowAccessibility.Checked
160:    PDFSecurity.blnAllowFormFilling = chkAllowFormFilling.Checked

        If objGlobalSettings.Securitys.dicList.ContainsKey(PDFSecurity.TemplateName) Then
            objGlobalSettings.Securitys.dicList(PDFSecurity.TemplateName) = PDFSecurity
        Else
            objGlobalSettings.Securitys.dicList.Add(PDFSecurity.TemplateName, PDFSecurity)
        End If

        ' Writes all templates, not only the one just changed.
        objGlobalSettings.SaveSecurityTemplates()

570:    Exit Sub

ErrorHandler:
580:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSecurity.SaveTemplate")

    End Sub

    ''' <summary>
    ''' The parameter shadows the PDFSecurity field, so the With block reads only the object passed
    ''' in and never reassigns the field.
    ''' </summary>
    Private Sub LoadSettingsFromParameters(ByVal PDFSecurity As cSecurity)
        On Error GoTo ErrorHandler

20:     With PDFSecurity
30:         chkRequireOpenPassword.Checked = .blnOpenPassword
40:         tbOpenPassword.Text = .strOpenPassword
50:         chkRestrictPDF.Checked = .blnPermissionsPassword
60:         tbPermissionsPassword.Text = .strPermissionsPassword
            ' The enabled state is resynced explicitly afterwards, because CheckedChanged does not
            ' fire when a Checked value stays the same.
            chkAllowQualityPrint.Checked = .blnAllowQualityPrint
70:         chkAllowPrinting.Checked = .blnAllowPrinting
80:         chkAllowChanges.Checked = .blnAllowChanges
90:         chkAllowCopy.Checked = .blnAllowCopy
100:        chkAllowAnnotation.Checked = .blnAllowAnnotation
110:        chkAllowAssembly.Checked = .blnAllowAssembly
120:        chkAllowAccessibility.Checked = .blnAllowAccessibility
130:        chkAllowFormFilling.Checked = .blnAllowFormFilling
140:
        End With

150:    OpenPasswordControls(chkRequireOpenPassword.Checked)
160:    MasterPasswordControls(chkRestrictPDF.Checked)


600:    Exit Sub

ErrorHandler:
610:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSecurity.LoadSettingsFromParameters")
    End Sub
End Class
