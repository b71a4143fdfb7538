' Lets the user keep a list of Outlook folders to monitor, each with a destination folder, a PDF
' output format, a file-name scheme of up to five fields joined by up to four separators, and an
' overwrite policy. On load, settings fill a form-local cMonitoredFolders from the string form of
' the global list, and all edits go into that local dictionary, keyed by folder path. Picking an
' Outlook folder or selecting a list entry fills the editor, with name drop-downs chosen by the
' folder's default item type, and UpdateEntry writes the entry back under its path. Save puts the
' local list in place of the global one, writes settings and offers to process items of newly
' added folders. Most handlers send errors through numbered line labels to the global error
' handler, passing Erl.
Imports PeldeNor.EmailToPDFHelper

Public Class fAuto
    ''' <summary>
    ''' Working list for this form, created in subGetSettings and set to Nothing after a save; its
    ''' dicList keys are folder paths, and the list box shows those same strings so selection and
    ''' removal can look entries up by text.
    ''' </summary>
    Public objMonitoredFolders As cMonitoredFolders

    ''' <summary>
    ''' Rebuilds the list box from dicList values, one item per folder path, in dictionary
    ''' enumeration order. When objMonitoredFolders is Nothing the existing items are left untouched
    ''' rather than cleared.
    ''' </summary>
    Public Sub subPopulateFoldersListView()
10:     On Error GoTo L0
20:     If Not objMonitoredFolders Is Nothing Then
30:         lvFolders.Items.Clear()
40:         If objMonitoredFolders.dicList.Count > 0 Then
                ' Entries that are Nothing are skipped, so the list can hold fewer items than the
                ' dictionary.
                Dim obj As EmailToPDFHelper.cMonitoredFolder
50:
60:
70:
80:             For Each obj In objMonitoredFolders.dicList.Values
90:                 If Not obj Is Nothing Then
100:                    lvFolders.Items.Add(obj.strFolderPath)
110:                End If
120:            Next obj
130:            obj = Nothing
140:        End If
150:    End If
160:    Exit Sub
L0:
170:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "subPopulateFoldersListView")
    End Sub

    ''' <summary>
    ''' Sets localized captions, creates a fresh working list, fills the format combo and loads the
    ''' global list through ToStringValues and FromString rather than holding the global object. The
    ''' combo's item order matters: its SelectedIndex is stored as intPDFType, so index 0 means
    ''' separate PDFs and 4 means PDF with original attachments. Each call adds the five format
    ''' items again.
    ''' </summary>
    Public Sub subGetSettings()
10:     On Error GoTo L0
20:     Me.Text = EmailToPDFHelper.mLanguages.LANG_AUTOMATIC_EXPORT
30:     FrameNewFolder.Text = EmailToPDFHelper.mLanguages.LANG_FrameNewFolder
40:     cmdPickFolder.Text = EmailToPDFHelper.mLanguages.LANG_SELECT_FOLDER
50:     cmdSave.Text = EmailToPDFHelper.mLanguages.LANG_SAVE
60:     cmdCancel.Text = EmailToPDFHelper.mLanguages.LANG_CANCEL
70:     frameNew.Text = EmailToPDFHelper.mLanguages.LANG_EXPORT_SETTINGS
80:     lblSelectedFolderMailbox.Text = EmailToPDFHelper.mLanguages.LANG_SELECTED_FOLDER_MAILBOX
90:
100:    lblDestinationFolder.Text = EmailToPDFHelper.mLanguages.LANG_DESTINATION_FOLDER
110:
120:
130:    lblSeparator.Text = EmailToPDFHelper.mLanguages.LANG_SEPARATOR
140:
150:    gbDocumentNaming.Text = EmailToPDFHelper.mLanguages.LANG_DOCUMENT_NAME
160:    lblConfirm.Text = EmailToPDFHelper.mLanguages.LANG_CONFIRM_TO_ADD_FOLDER
170:    cmdAddFolder.Text = EmailToPDFHelper.mLanguages.LANG_CONFIRM_AND_ADD
180:    frameFolders.Text = EmailToPDFHelper.mLanguages.LANG_lblMonitoredFoldersList

190:    objMonitoredFolders = New cMonitoredFolders

200:    With cmbFormat
210:        .Items.Add("Save as Separate PDFs")
220:        .Items.Add("Combine Attachments to One PDF")
230:        .Items.Add("Combine Email and Attachments to One PDF")
240:        .Items.Add("Save as PDF Portfolio")
250:        .Items.Add("Save as PDF with Original Attachments")
260:    End With

310:    If EmailToPDFHelper.mGlobal.objGlobalSettings IsNot Nothing Then
320:        If EmailToPDFHelper.mGlobal.objGlobalSettings.objMonitoredFolders IsNot Nothing Then
330:            objMonitoredFolders.FromString(EmailToPDFHelper.mGlobal.objGlobalSettings.objMonitoredFolders.ToStringValues)
340:        End If
350:    End If

360:    subPopulateFoldersListView()
370:    Exit Sub
L0:
380:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "subGetSettings")
    End Sub

    ''' <summary>
    ''' Adding and updating share UpdateEntry because entries are keyed by folder path.
    ''' </summary>
    Private Sub cmdAddFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddFolder.Click
        UpdateEntry()
    End Sub

    ''' <summary>
    ''' Validates the editor, then stores a new cMonitoredFolder under its path, replacing any entry
    ''' with the same path. An empty selected folder exits with no message; an empty destination or
    ''' all five name fields empty shows a warning and stores nothing. One filled field is enough,
    ''' e.g. only cboMail3 set passes.
    ''' </summary>
    Private Sub UpdateEntry()
10:
20:     On Error GoTo L0
        ' Red is set first so every validation warning shows red; the success path turns it green.
        lblWarning.ForeColor = Color.Red
30:     If txtSelectedFolder.Text = "" Then
40:         Exit Sub
        End If

60:     If txtDestinationFolder.Text = "" Then
70:         lblWarning.Text = EmailToPDFHelper.mLanguages.LANG_CHOOSE_VALID_FOLDER
80:         Exit Sub
        End If
100:    If cboMail1.Text = "" And cboMail2.Text = "" And cboMail3.Text = "" And cboMail4.Text = "" And cboMail5.Text = "" Then
110:        lblWarning.Text = EmailToPDFHelper.mLanguages.LANG_CHOOSE_ATLEAST_ONE_NAMING_SCHEME
120:        Exit Sub
        End If

140:    Dim objNew As New cMonitoredFolder
150:    With objNew
160:        .strFolderPath = txtSelectedFolder.Text
170:        .intPDFType = cmbFormat.SelectedIndex
180:        .strDestinationFolder = txtDestinationFolder.Text
190:        If txtSelectedFolder.Tag = "mailbox" Then
200:            .blnMailbox = True
210:        Else
220:            .blnMailbox = False
230:        End If
240:        .strName1 = cboMail1.Text
250:        .strName2 = cboMail2.Text
260:        .strName3 = cboMail3.Text
            ' Name fields and separators are copied as typed, empty ones included. The overwrite
            ' code becomes 0, 1 or 2 for the overwrite, rename-as-bak and keep options; if none is
            ' checked the field keeps its default. A path already present is removed before Add,
            ' since Add raises on a duplicate key.
            .strName4 = cboMail4.Text
            .strName5 = cboMail5.Text
270:        .strSeparator = cboSeparatorMail.Text
280:        .strSeparator2 = cboSeparatorMail2.Text
2701:       .strSeparator3 = cboSeparatorMail3.Text
2801:       .strSeparator4 = cboSeparatorMail4.Text

520:        If optOverwritePdf.Checked = True Then
530:            .intOverwritePdfOutput = 0
540:        ElseIf optRenameExistingFileAsBak.Checked = True Then
550:            .intOverwritePdfOutput = 1
560:        ElseIf optKeepExistingPdf.Checked = True Then
570:            .intOverwritePdfOutput = 2
580:        End If
340:    End With

350:    If objMonitoredFolders.dicList.ContainsKey(objNew.strFolderPath) Then
360:        objMonitoredFolders.dicList.Remove(objNew.strFolderPath)
370:    End If
380:    objMonitoredFolders.dicList.Add(objNew.strFolderPath, objNew)

390:    subPopulateFoldersListView()
        ' Stays disabled until one of the change handlers below re-enables it after a further
        ' edit.
        cmdAddFolder.Enabled = False
        lblWarning.ForeColor = Color.Green
        ' This success text is a fixed English string, not taken from mLanguages.
        lblWarning.Text = "Changes updated for the selected monitored folder."

400:    Exit Sub
L0:
410:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAuto.cmdAddFolder.Click")
    End Sub

    ''' <summary>
    ''' Chooses the output folder. Cancelling the dialog or an empty path leaves the editor
    ''' unchanged; a chosen path also re-enables the add button and clears the warning.
    ''' </summary>
    Private Sub cmdBrowseFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowseFolder.Click
10:     On Error GoTo L0
20:
30:     FBD.Description = EmailToPDFHelper.mLanguages.LANG_CHOOSE_FOLDER_TO_STORE
40:     FBD.ShowNewFolderButton = True
50:     If FBD.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
60:     Dim strPath As String = FBD.SelectedPath
70:     If strPath <> "" Then
80:         txtDestinationFolder.Text = strPath
            cmdAddFolder.Enabled = True
            lblWarning.Text = ""
90:     End If
100:    Exit Sub
L0:
110:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAuto.cmdBrowseFolder_Click")
    End Sub

    ''' <summary>
    ''' Closes without writing, so edits to the working list are dropped; only cmdSave replaces the
    ''' global list.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Empties the editor, including the name and separator item lists, so fields from a previously
    ''' picked folder type do not remain before LoadDynamicNamesDropDowns refills them. Resume Next
    ''' lets each step run even if an earlier one fails.
    ''' </summary>
    Private Sub ResetFields()
10:     On Error Resume Next
20:     cboMail1.Text = ""
30:     cboMail2.Text = ""
40:     cboMail3.Text = ""
        cboMail4.Text = ""
        cboMail5.Text = ""

50:     cboSeparatorMail.Text = ""

60:     cboSeparatorMail2.Text = ""
        cboSeparatorMail3.Text = ""
        cboSeparatorMail4.Text = ""

70:     cboMail1.Items.Clear()
80:     cboMail2.Items.Clear()
90:     cboMail3.Items.Clear()
        cboMail4.Items.Clear()
        cboMail5.Items.Clear()

100:    cboSeparatorMail.Items.Clear()

110:    cboSeparatorMail2.Items.Clear()
        cboSeparatorMail3.Items.Clear()
        cboSeparatorMail4.Items.Clear()

120:    txtSelectedFolder.Text = ""
130:    cmbFormat.SelectedIndex = 0
140:    txtDestinationFolder.Text = ""
150:    txtSelectedFolder.Tag = ""
180:
190:    Err.Clear()
    End Sub

    ''' <summary>
    ''' Only enables or disables the settings frame; the default False disables it.
    ''' </summary>
    Public Sub subResize(Optional blnShowSettings As Boolean = False)
        If blnShowSettings = False Then
            frameNew.Enabled = False
            Exit Sub
        End If

        frameNew.Enabled = True
    End Sub

    ''' <summary>
    ''' Asks the helper for an Outlook folder. Cancel (Nothing) resets the editor and disables it;
    ''' otherwise the editor is reset, filled for the new folder and switched back to add mode.
    ''' </summary>
    Private Sub cmdPickFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPickFolder.Click
10:     On Error GoTo L0

        Dim objFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
        Dim strFolderPath As String = ""
20:     objFolder = EmailToPDFHelper.mOutlookCode.funcPickOutlookFolder(Me)
30:     If objFolder Is Nothing Then
40:         ResetFields()
50:         txtSelectedFolder.Text = ""
60:         txtSelectedFolder.Tag = ""
70:         subResize()
80:     Else

            ' From here on an error moves to the next statement instead of jumping to L0.
            On Error Resume Next
            strFolderPath = objFolder.FolderPath
            Err.Clear()
            ' FolderPath may be empty or may have failed above; the full path is then built from
            ' the folder and the current namespace.
            If strFolderPath = "" Then
                strFolderPath = EmailToPDFHelper.mOutlookCode.funcGetFullFolderPath(objFolder, EmailToPDFHelper.mOutlookCode.ounCurrNameSpace)
            End If

130:        ResetFields()
140:        txtSelectedFolder.Text = strFolderPath
150:        txtSelectedFolder.Tag = "publicfolder"
160:        LoadDynamicNamesDropDowns(objFolder)
170:        subResize(True)
            ' Restores the add-mode captions, which selecting a list entry switches to update
            ' wording.
            lblConfirm.Text = EmailToPDFHelper.mLanguages.LANG_CONFIRM_TO_ADD_FOLDER
            cmdAddFolder.Text = EmailToPDFHelper.mLanguages.LANG_CONFIRM_AND_ADD
180:
190:
200:
        End If
210:    objFolder = Nothing
220:    Exit Sub
L0:
230:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "ucFolderMonitoring.cmdPickFolder.Click")
    End Sub

    ''' <summary>
    ''' Fills the four separator combos, then fills all five name combos with the field list that
    ''' fits the folder's DefaultItemType: mail and post folders share the mail fields, appointments
    ''' and tasks have their own. Other item types leave the name combos unfilled. Existing items
    ''' are not cleared here; cmdPickFolder clears them first through ResetFields.
    ''' </summary>
    Private Sub LoadDynamicNamesDropDowns(ByVal objFolder As Microsoft.Office.Interop.Outlook.MAPIFolder)
10:     On Error GoTo L1
20:     If Not objFolder Is Nothing Then

30:         EmailToPDFHelper.mDeriveNameFromOutlookItem.LoadComboSeparator(cboSeparatorMail)

40:         EmailToPDFHelper.mDeriveNameFromOutlookItem.LoadComboSeparator(cboSeparatorMail2)
            EmailToPDFHelper.mDeriveNameFromOutlookItem.LoadComboSeparator(cboSeparatorMail3)
            EmailToPDFHelper.mDeriveNameFromOutlookItem.LoadComboSeparator(cboSeparatorMail4)

50:         Select Case objFolder.DefaultItemType
                Case Microsoft.Office.Interop.Outlook.OlItemType.olMailItem, Microsoft.Office.Interop.Outlook.OlItemType.olPostItem
60:                 EmailToPDFHelper.mDeriveNameFromOutlookItem.LoadComboMailFields(cboMail1)
70:                 EmailToPDFHelper.mDeriveNameFromOutlookItem.LoadComboMailFields(cboMail2)
80:                 EmailToPDFHelper.mDeriveNameFromOutlookItem.LoadComboMailFields(cboMail3)
                    EmailToPDFHelper.mDeriveNameFromOutlookItem.LoadComboMailFields(cboMail4)
                    EmailToPDFHelper.mDeriveNameFromOutlookItem.LoadComboMailFields(cboMail5)
90:             Case Microsoft.Office.Interop.Outlook.OlItemType.olAppointmentItem
100:                EmailToPDFHelper.mDeriveNameFromOutlookItem.LoadComboAppointmentFields(cboMail1)
110:                EmailToPDFHelper.mDeriveNameFromOutlookItem.LoadComboAppointmentFields(cboMail2)
120:                EmailToPDFHelper.mDeriveNameFromOutlookItem.LoadComboAppointmentFields(cboMail3)
                    EmailToPDFHelper.mDeriveNameFromOutlookItem.LoadComboAppointmentFields(cboMail4)
                    EmailToPDFHelper.mDeriveNameFromOutlookItem.LoadComboAppointmentFields(cboMail5)
130:            Case Microsoft.Office.Interop.Outlook.OlItemType.olTaskItem
140:                EmailToPDFHelper.mDeriveNameFromOutlookItem.LoadComboTaskFields(cboMail1)
150:                EmailToPDFHelper.mDeriveNameFromOutlookItem.LoadComboTaskFields(cboMail2)
160:                EmailToPDFHelper.mDeriveNameFromOutlookItem.LoadComboTaskFields(cboMail3)
                    EmailToPDFHelper.mDeriveNameFromOutlookItem.LoadComboTaskFields(cboMail4)
                    EmailToPDFHelper.mDeriveNameFromOutlookItem.LoadComboTaskFields(cboMail5)
170:        End Select
        End If
180:    Exit Sub
L1:
190:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Auto.LoadDynamicNamesDropDowns")
    End Sub
    ''' <summary>
    ''' Removes the selected entry from the list box and the working dictionary, using the item text
    ''' as key. With nothing selected, the lookup raises under Resume Next, strKey stays empty and
    ''' nothing is removed. Selecting index 0 afterwards fires SelectedIndexChanged, which loads
    ''' that entry into the editor. The change reaches settings only on Save.
    ''' </summary>
    Private Sub cmdRemoveFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveFolder.Click
10:     On Error GoTo L0
20:
30:     If lvFolders.Items.Count > 0 Then
40:         On Error Resume Next
50:         Dim strKey As String = lvFolders.Items(lvFolders.SelectedIndex)
60:         If strKey <> "" Then
70:             lvFolders.Items.RemoveAt(lvFolders.SelectedIndex)
80:             objMonitoredFolders.dicList.Remove(strKey)
90:             If lvFolders.Items.Count > 0 Then
100:                lvFolders.SelectedIndex = 0
110:            End If
120:        End If
130:    End If
140:    Exit Sub
L0:
150:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "ucFolderMonitoring.cmdRemoveFolder.Click")
    End Sub

    ''' <summary>
    ''' Collects entries whose paths are not yet in the global list before replacing it; after the
    ''' swap the comparison would find none. Example: global holds A, local holds A and B, so only B
    ''' is offered for processing. The global list is then replaced and written, the form hidden,
    ''' fProcessAllItems shown modally if PromptToProcess returns True, the stop flag cleared and
    ''' monitoring refreshed before closing.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
10:     On Error GoTo L0
20:
30:     Dim objNewFoldersList As New cMonitoredFolders
40:     For Each obj As EmailToPDFHelper.cMonitoredFolder In objMonitoredFolders.dicList.Values
50:         If Not EmailToPDFHelper.mGlobal.objGlobalSettings.objMonitoredFolders.dicList.ContainsKey(obj.strFolderPath) Then
60:             objNewFoldersList.dicList.Add(obj.strFolderPath, obj)
70:         End If
80:     Next obj

90:     EmailToPDFHelper.mGlobal.objGlobalSettings.objMonitoredFolders = objMonitoredFolders
100:    EmailToPDFHelper.mGlobal.objGlobalSettings.WriteSettings()

110:    Me.Hide()

120:    If objNewFoldersList.dicList.Count > 0 Then
130:        Dim objFrm As New fProcessAllItems
140:        objFrm.objNewFoldersList = objNewFoldersList

150:        If objFrm.PromptToProcess = True Then
160:            objFrm.ShowDialog()
170:        Else
180:            objFrm = Nothing
190:        End If
200:    End If

210:    mVariables.blnStopProcessing = False
220:    RefreshMonitorMailFolders()
230:    objMonitoredFolders = Nothing
240:    Me.Close()
250:    Exit Sub
L0:
260:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAuto.cmdSave.Click")
    End Sub

    ''' <summary>
    ''' Loads settings and keeps the editor disabled until a folder is picked or an entry selected;
    ''' also clears the stop-processing flag.
    ''' </summary>
    Private Sub fAuto_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
10:     On Error GoTo L0
20:     subGetSettings()
30:     frameNew.Enabled = False
40:     subResize()
50:     mVariables.blnStopProcessing = False
60:     Exit Sub
L0:
70:     mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAuto.Form_Load")
    End Sub

    ''' <summary>
    ''' Loads the selected entry into the editor in update mode.
    ''' </summary>
    Private Sub lvFolders_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvFolders.SelectedIndexChanged
10:
20:
30:     On Error Resume Next
40:     Dim strKey As String = lvFolders.Items(lvFolders.SelectedIndex)
        ' An index of -1 or a missing key raises under Resume Next and leaves strKey or objNew
        ' Nothing, so the method exits or skips the load. Any overwrite code other than 0 or 1
        ' checks the keep option. If the stored path no longer resolves to a folder, the name
        ' combos are not refilled but their texts are still set. Naming texts are set after the
        ' drop-downs load, and errors there are ignored. Setting the format and text fields fires
        ' the change handlers, which re-enable the add button.
        Dim objNew As EmailToPDFHelper.cMonitoredFolder
50:     Err.Clear()
60:     If strKey = "" Then
            Exit Sub
        End If

70:     On Error Resume Next
80:     objNew = objMonitoredFolders.dicList(strKey)
90:     Err.Clear()
100:    On Error GoTo L0
110:    If Not objNew Is Nothing Then
120:        lblConfirm.Text = EmailToPDFHelper.mLanguages.LANG_CLICK_UPDATE_INFO
130:        cmdAddFolder.Text = EmailToPDFHelper.mLanguages.LANG_UPDATE_CHANGES
140:        With objNew
150:            txtSelectedFolder.Text = .strFolderPath
160:            cmbFormat.SelectedIndex = .intPDFType
170:            txtDestinationFolder.Text = .strDestinationFolder
180:            If .blnMailbox = True Then
190:                txtSelectedFolder.Tag = "mailbox"
200:            Else
210:                txtSelectedFolder.Tag = "publicfolder"
220:            End If


1400:           If .intOverwritePdfOutput = 0 Then
1410:               optOverwritePdf.Checked = True
1420:           ElseIf .intOverwritePdfOutput = 1 Then
1430:               optRenameExistingFileAsBak.Checked = True
1440:           Else
1450:               optKeepExistingPdf.Checked = True
1460:           End If

260:
270:            On Error Resume Next
280:            Dim objFolder As Microsoft.Office.Interop.Outlook.MAPIFolder = EmailToPDFHelper.mOutlookCode.funcFolderFromPath(.strFolderPath, False)
290:            Err.Clear()
300:            If Not objFolder Is Nothing Then
310:                LoadDynamicNamesDropDowns(objFolder)
320:            End If
330:            objFolder = Nothing

340:            On Error Resume Next
350:            cboMail1.Text = .strName1
360:            cboMail2.Text = .strName2
370:            cboMail3.Text = .strName3
                cboMail4.Text = .strName4
                cboMail5.Text = .strName5
380:            cboSeparatorMail.Text = .strSeparator
390:            cboSeparatorMail2.Text = .strSeparator2
3801:           cboSeparatorMail3.Text = .strSeparator3
3901:           cboSeparatorMail4.Text = .strSeparator4
400:            Err.Clear()
410:        End With
420:        subResize(True)
430:    End If
440:    Exit Sub
L0:
450:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmAuto.lvFolders.Click")
    End Sub
    ''' <summary>
    ''' Empty handler; selection changes are handled in SelectedIndexChanged.
    ''' </summary>
    Private Sub lvFolders_SelectedValueChanged(sender As Object, e As EventArgs) Handles lvFolders.SelectedValueChanged
    End Sub
    ''' <summary>
    ''' This and each handler below mark the editor as changed: any field edit re-enables the add
    ''' button and clears the warning, undoing the disabled state UpdateEntry leaves after a
    ''' successful save.
    ''' </summary>
    Private Sub cmbFormat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFormat.SelectedIndexChanged
        cmdAddFolder.Enabled = True
        lblWarning.Text = ""
    End Sub
    Private Sub txtDestinationFolder_TextChanged(sender As Object, e As EventArgs) Handles txtDestinationFolder.TextChanged
        cmdAddFolder.Enabled = True
        lblWarning.Text = ""
    End Sub
    Private Sub cboMail1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboMail1.SelectedIndexChanged
        cmdAddFolder.Enabled = True
        lblWarning.Text = ""
    End Sub
    Private Sub cboSeparatorMail_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSeparatorMail.SelectedIndexChanged
        cmdAddFolder.Enabled = True
        lblWarning.Text = ""
    End Sub
    Private Sub cboMail2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboMail2.SelectedIndexChanged
        cmdAddFolder.Enabled = True
        lblWarning.Text = ""
    End Sub
    Private Sub cboSeparatorMail2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSeparatorMail2.SelectedIndexChanged
        cmdAddFolder.Enabled = True
        lblWarning.Text = ""
    End Sub

    Private Sub cboMail3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboMail3.SelectedIndexChanged
        cmdAddFolder.Enabled = True
        lblWarning.Text = ""
    End Sub

    Private Sub cboSeparatorMail3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSeparatorMail3.SelectedIndexChanged
        cmdAddFolder.Enabled = True
        lblWarning.Text = ""
    End Sub
    Private Sub cboMail4_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboMail4.SelectedIndexChanged
        cmdAddFolder.Enabled = True
        lblWarning.Text = ""
    End Sub
    Private Sub cboSeparatorMail4_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSeparatorMail4.SelectedIndexChanged
        cmdAddFolder.Enabled = True
        lblWarning.Text = ""
    End Sub
    Private Sub cboMail5_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboMail5.SelectedIndexChanged
        cmdAddFolder.Enabled = True
        lblWarning.Text = ""
    End Sub
    Private Sub optOverwritePdf_CheckedChanged(sender As Object, e As EventArgs) Handles optOverwritePdf.CheckedChanged
        cmdAddFolder.Enabled = True
        lblWarning.Text = ""
    End Sub
    Private Sub optRenameExistingFileAsBak_CheckedChanged(sender As Object, e As EventArgs) Handles optRenameExistingFileAsBak.CheckedChanged
        cmdAddFolder.Enabled = True
        lblWarning.Text = ""
    End Sub
    Private Sub optKeepExistingPdf_CheckedChanged(sender As Object, e As EventArgs) Handles optKeepExistingPdf.CheckedChanged
        cmdAddFolder.Enabled = True
        lblWarning.Text = ""
    End Sub
End Class
