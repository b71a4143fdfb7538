' Handlers for the settings form, grouped by feature. Checkboxes enable or disable the option
' controls that depend on them. The automation folder list is edited through the frmNewAutoFolder
' dialog, and Bates templates through frmBates and objGlobalSettings. Lists of PDFs to put at the
' beginning or end of a file can be filled, reordered and pruned. The shared OFD dialog picks
' signature, certificate and image files. Each list view row keeps a fixed column layout that the
' add and edit paths must agree on. Most handlers send runtime errors, with the numeric label from
' Erl(), to subGlobalErrorHandler under a routine name.
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.IO

Partial Public Class frmSettings
    Inherits System.Windows.Forms.Form

#Region "AutoPDF"


#End Region

#Region "Bates"



    ''' <summary>
    ''' The six page-number position options can be used only while page numbering is ticked;
    ''' unticking leaves their current choice untouched, just greyed out.
    ''' </summary>
    Private Sub chkAddPageNumber_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAddPageNumber.CheckedChanged
        optTopLeft.Enabled = chkAddPageNumber.Checked
        optTopCenter.Enabled = chkAddPageNumber.Checked
        optTopRight.Enabled = chkAddPageNumber.Checked
        optBottomLeft.Enabled = chkAddPageNumber.Checked
        optBottomCenter.Enabled = chkAddPageNumber.Checked
        optBottomRight.Enabled = chkAddPageNumber.Checked
    End Sub


#End Region

#Region "Support"

    ''' <summary>
    ''' Opens the knowledge-base page through ExecuteShell with an empty second argument; a shell
    ''' failure goes to the global handler rather than crashing the form.
    ''' </summary>
    Private Sub lblLearnAttachmentTypes_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblLearnAttachmentTypes.LinkClicked
0:      On Error GoTo Error_Handler

20:     Dim URL As String = "https://www.pdfconverter.example/kb/supported-types-of-files-for-direct-conversion-to-pdf/"
140:    ExecuteShell(URL, "")
150:    Exit Sub

Error_Handler:
160:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.lblLearnAttachmentTypes_LinkClicked")
    End Sub
    ''' <summary>
    ''' Shows frmNewAutoFolder in new-folder mode and, only on OK, appends one row to lvFolders:
    ''' text is the source folder with image key "folder", subitem 1 is the extension list joined
    ''' with commas by cSingleList, subitem 2 is the output folder, and the check state is the
    ''' active flag. EditFolder reads subitems by index 1 and 2, so this column order must not
    ''' change. Cancelling adds nothing.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
10:     On Error GoTo Error_Handler


100:    Dim fNew As New frmNewAutoFolder
110:    fNew.blnNewFolder = True
120:    If fNew.ShowDialog = DialogResult.OK Then
130:        Dim lviFolder As ListViewItem = Nothing
140:        With lvFolders
150:            lviFolder = .Items.Add(fNew.tbSourceFolder.Text, "folder")
160:            Dim clist As New cSingleList
170:            clist.FromListBox(fNew.lbExtensions)
180:            lviFolder.SubItems.Add(clist.ToStringValues(","))
190:            lviFolder.SubItems.Add(fNew.tbOutputFolder.Text)
200:            lviFolder.Checked = fNew.ckhActive.Checked
210:        End With
        End If
220:    fNew = Nothing
230:    Exit Sub

Error_Handler:
240:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.cmdAdd_Click")
    End Sub
    ''' <summary>
    ''' Loads the selected lvFolders row into the dialog's objAutomation, shows it in edit mode, and
    ''' on OK writes the values back into the same row with the same column layout cmdAdd_Click
    ''' uses. The comma separator used to split the extensions here must match the one used when
    ''' joining them, or the list round-trips as a single entry.
    ''' </summary>
    Private Sub EditFolder()
10:     On Error GoTo Error_Handler

20:     Dim selItem As ListViewItem = Nothing
        ' SelectedItems(0) raises an error when no row is selected; resuming past it leaves
        ' selItem as Nothing, so the whole edit is skipped instead of reaching the global handler.
        On Error Resume Next
30:     selItem = lvFolders.SelectedItems(0)
        ' Clear the swallowed error and restore normal handling before any real work, so later
        ' failures are still reported.
        Err.Clear()
        On Error GoTo Error_Handler
40:     If selItem Is Nothing = False Then
50:         Dim frm As New frmNewAutoFolder
60:         frm.blnNewFolder = False
70:         With frm.objAutomation
80:             .SourceFolder = selItem.Text
90:             .Extensions.FromString(selItem.SubItems(1).Text, ",")
100:            .OutputFolder = selItem.SubItems(2).Text

120:            .IsActive = selItem.Checked

130:        End With
140:        If frm.ShowDialog = DialogResult.OK Then
150:            With lvFolders
160:                selItem.Text = frm.tbSourceFolder.Text
170:                Dim clist As New cSingleList
180:                clist.FromListBox(frm.lbExtensions)
190:                selItem.SubItems(1).Text = clist.ToStringValues(",")
200:                selItem.SubItems(2).Text = frm.tbOutputFolder.Text
                    'add boolean item / active!
360:                selItem.Checked = frm.ckhActive.Checked
370:            End With
380:        End If
390:        frm = Nothing
400:    End If
410:    selItem = Nothing
420:    Exit Sub
Error_Handler:
430:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.EditFolder")
    End Sub
    ''' <summary>
    ''' The Edit button shares EditFolder, which does nothing when no folder row is selected.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        EditFolder()
    End Sub
    ''' <summary>
    ''' Asks for confirmation and then removes only the first selected row, even if several are
    ''' selected; with no selection no prompt appears.
    ''' </summary>
    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
10:     On Error GoTo Error_Handler
20:     If lvFolders.SelectedItems Is Nothing = False Then
30:         If lvFolders.SelectedItems.Count > 0 Then
40:             If MsgBox("Are you sure you want to remove this folder from PDF automation?", vbYesNo + vbInformation) = MsgBoxResult.Yes Then
50:                 lvFolders.SelectedItems(0).Remove()
60:             End If

70:         End If
80:     End If
90:     Exit Sub
Error_Handler:
100:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.cmdRemove_Click")
    End Sub

    ''' <summary>
    ''' Both the upgrade link and the purchase link open the same PurchaseUrl target.
    ''' </summary>
    Private Sub lblUpgradeNow_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblUpgradeNow.LinkClicked
        PurchaseUrl()
    End Sub
    ''' <summary>
    ''' Runs the upgrade check on demand, passing False to subCheckUpgrade.
    ''' </summary>
    Private Sub chkNewUpdate_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles chkNewUpdate.LinkClicked
        subCheckUpgrade(False)
    End Sub

    ''' <summary>
    ''' Same action as lblUpgradeNow_LinkClicked.
    ''' </summary>
    Private Sub lblPurchase_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblPurchase.LinkClicked
        PurchaseUrl()
    End Sub

    ''' <summary>
    ''' Opens the help PDF through OpenHelpPDFFile.
    ''' </summary>
    Private Sub lblHelp_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblHelp.LinkClicked
        OpenHelpPDFFile()
    End Sub

    ''' <summary>
    ''' Opens the FAQ page through KbUrl.
    ''' </summary>
    Private Sub lblFAQs_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblFAQs.LinkClicked
        KbUrl()
    End Sub

    ''' <summary>
    ''' Opens the product home page through ProductUrl.
    ''' </summary>
    Private Sub lblHomePage_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblHomePage.LinkClicked
        ProductUrl()
    End Sub


    ''' <summary>
    ''' Shows the license dialog modally, then closes it with errors ignored, because it may already
    ''' be closed by then. Afterwards it refreshes cmdSave from blnEval and the purchase link from
    ''' blnRegistered, so the form reflects any licensing change made in the dialog. No handler is
    ''' active until the Resume Next, so an error while creating or showing the dialog reaches the
    ''' caller.
    ''' </summary>
    Private Sub cmdLicense_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLicense.Click
20:     Dim fLicense As New fLicense
30:     fLicense.ShowDialog()
40:     On Error Resume Next
50:     fLicense.Close()
60:     fLicense = Nothing
70:     Err.Clear()
80:     cmdSave.Enabled = blnEval
90:     lblPurchase.Visible = Not blnRegistered

110:    Exit Sub
    End Sub
#End Region

#Region "BATES"

    ''' <summary>
    ''' CStr of a missing selection gives an empty string, so with no template selected nothing
    ''' opens. The chosen name goes to frmBates in settings mode. The dialog result is not acted on
    ''' and the list is not reloaded here, so a rename inside frmBates is not reflected until the
    ''' list is next loaded. The dialog is then closed and disposed with errors ignored.
    ''' </summary>
    Private Sub cbEditBates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbEditBates.Click
10:     On Error GoTo Error_Handler
20:     Dim strTemplateName As String = ""

30:     strTemplateName = CStr(lbTemplatesBates.SelectedItem)


50:     If strTemplateName <> "" Then
60:         Dim f As New frmBates
70:         f.TemplateNameToEdit = strTemplateName
80:         f.blnSettingsMode = True
90:         If f.ShowDialog = DialogResult.OK Then

100:        End If

110:        On Error Resume Next
120:        f.Close()
125:        f.Dispose()
130:        f = Nothing
140:        Err.Clear()

150:    End If
160:    Exit Sub
Error_Handler:
170:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.cbEditBates_Click")
    End Sub

    ''' <summary>
    ''' An empty TemplateNameToEdit makes frmBates create a new template. The template list is
    ''' reloaded only when the dialog returns OK, so a cancelled dialog leaves the list box as it
    ''' was.
    ''' </summary>
    Private Sub cbNewBates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbNewBates.Click
10:     On Error GoTo Error_Handler


20:     Dim f As New frmBates
30:     f.TemplateNameToEdit = ""
40:     f.blnSettingsMode = True
50:     If f.ShowDialog = DialogResult.OK Then
60:         LoadTemplatesToComboBox(True)
70:     End If

80:     On Error Resume Next
90:     f.Close()
95:     f.Dispose()
100:    f = Nothing
110:    Err.Clear()
120:    Exit Sub
Error_Handler:
130:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.cbNewBates_Click")
    End Sub


    ''' <summary>
    ''' Deletes the selected template without a confirmation prompt. The dictionary entry is removed
    ''' and saved through SaveBatesTemplates only when the name exists as a key. The list is
    ''' reloaded in either case, so the list box always ends up matching
    ''' objGlobalSettings.Bates.dicList.
    ''' </summary>
    Private Sub cbDeleteBates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDeleteBates.Click
10:     On Error GoTo Error_Handler
20:     Dim strTemplateName As String = ""
40:     strTemplateName = CStr(lbTemplatesBates.SelectedItem)

50:     If strTemplateName <> "" Then
70:         If objGlobalSettings.Bates.dicList.ContainsKey(strTemplateName) Then

80:             objGlobalSettings.Bates.dicList.Remove(strTemplateName)
81:             objGlobalSettings.SaveBatesTemplates()
90:         End If

100:        LoadTemplatesToComboBox(True)

110:    End If

120:    Exit Sub
Error_Handler:
130:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.cbDeleteBates_Click")
    End Sub

#End Region

    ''' <summary>
    ''' Maps the list item index straight to the tab index, so the nth item of lvMains must stand
    ''' for the nth tab page. ItemSelectionChanged also fires when an item loses selection, which
    ''' briefly switches to that item's tab before the newly selected one.
    ''' </summary>
    Private Sub lvMains_ItemSelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lvMains.ItemSelectionChanged
        tabMain.SelectedIndex = e.ItemIndex
    End Sub


    ''' <summary>
    ''' OFD is shared with the other file pickers, so its filter is set again on every call;
    ''' FilterIndex 1 preselects PFX. The path is stored only if the chosen file exists.
    ''' </summary>
    Private Sub cbChooseSignatureFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbChooseSignatureFile.Click
10:     On Error GoTo Error_Handler

20:     OFD.Filter = "PFX file (*.pfx)|*.pfx|PKCS 12 file (*.p12)|*.p12|Supported Types|*.pfx;*.p12"
30:     OFD.FilterIndex = 1
40:     If OFD.ShowDialog() = DialogResult.OK Then
50:         If My.Computer.FileSystem.FileExists(OFD.FileName) Then
60:             tbSignaturePath.Text = OFD.FileName
70:         End If
80:     End If
90:     Exit Sub
Error_Handler:
100:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.cbChooseSignatureFile_Click")
    End Sub

    ''' <summary>
    ''' Adds each chosen PDF to lbBOF, keyed by its full path, showing the file name with image key
    ''' "pdf". The key check skips files already listed, so picking the same file twice adds one
    ''' row. FileNames also holds the single path when only one file is chosen.
    ''' </summary>
    Private Sub cmdAddBof_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddBof.Click
10:     On Error GoTo Error_Handler
20:     With OFD
60:         .Filter = "PDF Files (*.pdf)|*.pdf"
70:         .FileName = ""
80:         If .ShowDialog() = DialogResult.OK Then
110:            If .FileNames.Length > 0 Then
120:                For Each fil As String In .FileNames
121:                    If lbBOF.Items.ContainsKey(fil) = False Then
122:                        Dim it As ListViewItem = lbBOF.Items.Add(fil, fncGetFileName(fil), "pdf")
                            ' The second column shows the file's folder.
                            it.SubItems.Add(fncGetFolderPath(fil))
                        End If

170:                Next
1701:           End If
180:        End If
        End With
130:    Exit Sub
Error_Handler:
140:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileOI.cmdAddBof_Click")
    End Sub

    ''' <summary>
    ''' Same as cmdAddBof_Click, but for lbEOF; the full-path key is what the up and down buttons
    ''' preserve when they swap rows.
    ''' </summary>
    Private Sub cmdAddEof_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddEof.Click
10:     On Error GoTo Error_Handler
20:     With OFD
60:         .Filter = "PDF Files (*.pdf)|*.pdf"
70:         .FileName = ""
80:         If .ShowDialog() = DialogResult.OK Then
110:            If .FileNames.Length > 0 Then
120:                For Each fil As String In .FileNames
121:                    If lbEOF.Items.ContainsKey(fil) = False Then
122:                        Dim it As ListViewItem = lbEOF.Items.Add(fil, fncGetFileName(fil), "pdf")
                            it.SubItems.Add(fncGetFolderPath(fil))
                        End If

170:                Next
1701:           End If
180:        End If
        End With
130:    Exit Sub
Error_Handler:
140:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileOI.cmdAddEof_Click")
    End Sub

    ''' <summary>
    ''' Removes every selected row from lbBOF. The loop re-reads SelectedItems(0) because each
    ''' removal shrinks the selection collection, which rules out walking it with For Each; an empty
    ''' list or no selection returns at once.
    ''' </summary>
    Private Sub cbRemoveBof_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbRemoveBof.Click
10:     On Error GoTo Error_Handler
20:     If lbBOF.Items.Count = 0 Then Exit Sub
30:     If lbBOF.SelectedItems Is Nothing Then Exit Sub
40:     If lbBOF.SelectedItems.Count > 0 Then
50:         While lbBOF.SelectedItems.Count > 0
60:             lbBOF.Items.Remove(lbBOF.SelectedItems(0))
70:         End While
80:     End If

90:     Exit Sub
Error_Handler:
100:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.cbRemoveBof")
    End Sub

    ''' <summary>
    ''' Same removal loop as cbRemoveBof_Click, applied to lbEOF.
    ''' </summary>
    Private Sub cbRemoveEof_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbRemoveEof.Click
10:     On Error GoTo Error_Handler
20:     If lbEOF.Items.Count = 0 Then Exit Sub
30:     If lbEOF.SelectedItems Is Nothing Then Exit Sub

40:     If lbEOF.SelectedItems.Count > 0 Then
50:         While lbEOF.SelectedItems.Count > 0
60:             lbEOF.Items.Remove(lbEOF.SelectedItems(0))
70:         End While
80:     End If
90:     Exit Sub
Error_Handler:
100:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.cbRemoveEof")
    End Sub

    ''' <summary>
    ''' Moves the single selected lbBOF row down one place by swapping clones of it and its
    ''' neighbour. It does nothing with zero or several rows selected, or when the last row is
    ''' selected. The Name keys are saved first and reassigned after the swap so each full-path key
    ''' stays with its own row. Example: rows A, B, C with A selected give indexFrom 0 and item2 B;
    ''' position 1 gets a copy of A with A's name and position 0 a copy of B with B's name, giving
    ''' B, A, C with A still selected.
    ''' </summary>
    Private Sub cbDownBof_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDownBof.Click
10:     On Error GoTo Error_Handler
20:     If lbBOF.SelectedIndices.Count = 0 Then
30:         Exit Sub
        ElseIf lbBOF.SelectedIndices.Count > 1 Then
50:         Exit Sub
        End If

70:     Dim indexFrom As Integer = lbBOF.SelectedIndices(0)
80:     If indexFrom = lbBOF.Items.Count - 1 Then
90:         Exit Sub
        End If

110:    'Retrieves the item that needs to be moved.
120:
130:
140:    Dim item2 As ListViewItem = lbBOF.Items(indexFrom + 1)
150:    Dim itemNameOriginal As String = item2.Name
160:    Dim itemNameNext As String = lbBOF.Items(indexFrom).Name
170:    lbBOF.Items(indexFrom + 1) = CType(lbBOF.Items(indexFrom).Clone(), ListViewItem)
180:    lbBOF.Items(indexFrom) = CType(item2.Clone(), ListViewItem)
190:    lbBOF.Items(indexFrom + 1).Name = itemNameNext
200:    lbBOF.Items(indexFrom).Name = itemNameOriginal
210:    lbBOF.Items(indexFrom + 1).Focused = True
220:    lbBOF.Items(indexFrom + 1).Selected = True
230:    lbBOF.Select()

240:    Exit Sub
Error_Handler:
250:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmOrder.cbDownBof_Click")
    End Sub

    ''' <summary>
    ''' Mirror of cbDownBof_Click moving the selected row up one place: with A, B, C and B selected
    ''' the result is B, A, C. It returns at once when the first row is selected.
    ''' </summary>
    Private Sub cbUpBof_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbUpBof.Click
10:     On Error GoTo Error_Handler
20:     If lbBOF.SelectedIndices.Count = 0 Then
30:         Exit Sub
        ElseIf lbBOF.SelectedIndices.Count > 1 Then
50:         Exit Sub
        End If

70:     Dim indexFrom As Integer = lbBOF.SelectedIndices(0)
80:     If indexFrom = 0 Then
90:         Exit Sub
        End If
110:    'Retrieves the item that needs to be moved.
120:
130:
140:    Dim item2 As ListViewItem = lbBOF.Items(indexFrom - 1)
150:    Dim itemNameOriginal As String = item2.Name
160:    Dim itemNameNext As String = lbBOF.Items(indexFrom).Name
170:    lbBOF.Items(indexFrom - 1) = CType(lbBOF.Items(indexFrom).Clone(), ListViewItem)
180:    lbBOF.Items(indexFrom) = CType(item2.Clone(), ListViewItem)
190:    lbBOF.Items(indexFrom - 1).Name = itemNameNext
200:    lbBOF.Items(indexFrom).Name = itemNameOriginal
210:    lbBOF.Items(indexFrom - 1).Focused = True
220:    lbBOF.Items(indexFrom - 1).Selected = True
230:    lbBOF.Select()

250:    Exit Sub
Error_Handler:
260:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmOrder.cbUpBof_Click")
    End Sub

    ''' <summary>
    ''' Same swap as cbDownBof_Click, applied to lbEOF.
    ''' </summary>
    Private Sub cbDownEof_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDownEof.Click
10:     On Error GoTo Error_Handler
20:     If lbEOF.SelectedIndices.Count = 0 Then
30:         Exit Sub
        ElseIf lbEOF.SelectedIndices.Count > 1 Then
50:         Exit Sub
        End If

70:     Dim indexFrom As Integer = lbEOF.SelectedIndices(0)
80:     If indexFrom = lbEOF.Items.Count - 1 Then
90:         Exit Sub
        End If

110:    'Retrieves the item that needs to be moved.
120:
130:
140:    Dim item2 As ListViewItem = lbEOF.Items(indexFrom + 1)
150:    Dim itemNameOriginal As String = item2.Name
160:    Dim itemNameNext As String = lbEOF.Items(indexFrom).Name
170:    lbEOF.Items(indexFrom + 1) = CType(lbEOF.Items(indexFrom).Clone(), ListViewItem)
180:    lbEOF.Items(indexFrom) = CType(item2.Clone(), ListViewItem)
190:    lbEOF.Items(indexFrom + 1).Name = itemNameNext
200:    lbEOF.Items(indexFrom).Name = itemNameOriginal
210:    lbEOF.Items(indexFrom + 1).Focused = True
220:    lbEOF.Items(indexFrom + 1).Selected = True
230:    lbEOF.Select()

240:    Exit Sub
Error_Handler:
250:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmOrder.cbDownEof_Click")
    End Sub

    ''' <summary>
    ''' Same swap as cbUpBof_Click, applied to lbEOF.
    ''' </summary>
    Private Sub cbUpEof_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbUpEof.Click
10:     On Error GoTo Error_Handler
20:     If lbEOF.SelectedIndices.Count = 0 Then
30:         Exit Sub
        ElseIf lbEOF.SelectedIndices.Count > 1 Then
50:         Exit Sub
        End If

70:     Dim indexFrom As Integer = lbEOF.SelectedIndices(0)
80:     If indexFrom = 0 Then
90:         Exit Sub
        End If

110:    'Retrieves the item that needs to be moved.
120:
130:
140:    Dim item2 As ListViewItem = lbEOF.Items(indexFrom - 1)
150:    Dim itemNameOriginal As String = item2.Name
160:    Dim itemNameNext As String = lbEOF.Items(indexFrom).Name
170:    lbEOF.Items(indexFrom - 1) = CType(lbEOF.Items(indexFrom).Clone(), ListViewItem)
180:    lbEOF.Items(indexFrom) = CType(item2.Clone(), ListViewItem)
190:    lbEOF.Items(indexFrom - 1).Name = itemNameNext
200:    lbEOF.Items(indexFrom).Name = itemNameOriginal
210:    lbEOF.Items(indexFrom - 1).Focused = True
220:    lbEOF.Items(indexFrom - 1).Selected = True
230:    lbEOF.Select()


250:    Exit Sub
Error_Handler:
260:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.cbUpEof_Click")

    End Sub

    ''' <summary>
    ''' Works at most once while blnResetCounter is False; after the user confirms, the flag stays
    ''' True and later clicks do nothing. The counter box is set to the Start At value, converted to
    ''' an integer through fNZ, minus one. Example: Start At 100 shows 99 in the counter.
    ''' </summary>
    Private Sub cbResetCounter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbResetCounter.Click
10:     On Error GoTo Error_Handler
20:     If blnResetCounter = False Then
30:         Dim response As MsgBoxResult = MsgBox("Are you sure you want to reset the current counter of file Identifier to the specified Start At value?", vbQuestion + vbYesNo, TOOLBARNAME)
40:         If response = MsgBoxResult.Yes Then
50:             blnResetCounter = True
60:             tbCounter.Text = fNZ(tbStart.Text, VariantType.Integer) - 1
70:         End If
80:     End If
90:     Exit Sub
Error_Handler:
100:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmSettings.cbResetCounter_Click")

    End Sub

    ''' <summary>
    ''' Numeric-only typing for the counter goes through the shared AllowOnlyNumericInTextBox
    ''' helper, as it does for the size, start and digits boxes.
    ''' </summary>
    Private Sub tbCounter_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbCounter.KeyPress
        AllowOnlyNumericInTextBox(e.KeyChar)


    End Sub

    ''' <summary>
    ''' Every unique-identifier control, including the counter and its reset button, is usable only
    ''' while the identifier option is ticked.
    ''' </summary>
    Private Sub chkUniqueIdentifier_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUniqueIdentifier.CheckedChanged
        optFirstPage.Enabled = chkUniqueIdentifier.Checked
        optAllPages.Enabled = chkUniqueIdentifier.Checked
        tbDigits.Enabled = chkUniqueIdentifier.Checked
        tbStart.Enabled = chkUniqueIdentifier.Checked
        tbPrefix.Enabled = chkUniqueIdentifier.Checked
        tbSuffix.Enabled = chkUniqueIdentifier.Checked
        cboFonts.Enabled = chkUniqueIdentifier.Checked
        cboSize.Enabled = chkUniqueIdentifier.Checked
        optIdentifierTopLeft.Enabled = chkUniqueIdentifier.Checked
        optIdentifierTopCenter.Enabled = chkUniqueIdentifier.Checked
        optIdentifierTopRight.Enabled = chkUniqueIdentifier.Checked
        optIdentifierBottomLeft.Enabled = chkUniqueIdentifier.Checked
        optIdentifierBottomCenter.Enabled = chkUniqueIdentifier.Checked
        optIdentifierBottomRight.Enabled = chkUniqueIdentifier.Checked
        tbCounter.Enabled = chkUniqueIdentifier.Checked
        cbResetCounter.Enabled = chkUniqueIdentifier.Checked
    End Sub

    ''' <summary>
    ''' The font size combo accepts typed digits only.
    ''' </summary>
    Private Sub cboSize_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cboSize.KeyPress
        AllowOnlyNumericInTextBox(e.KeyChar)
    End Sub

    ''' <summary>
    ''' Start At must stay numeric because cbResetCounter_Click converts it with fNZ.
    ''' </summary>
    Private Sub tbStart_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbStart.KeyPress
        AllowOnlyNumericInTextBox(e.KeyChar)
    End Sub

    ''' <summary>
    ''' The digit count box accepts typed digits only.
    ''' </summary>
    Private Sub tbDigits_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbDigits.KeyPress
        AllowOnlyNumericInTextBox(e.KeyChar)
    End Sub

    ''' <summary>
    ''' Clears the certificate path without asking; the file itself is untouched.
    ''' </summary>
    Private Sub cmdDeleteCRTfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteCRTfile.Click
        tbCRTFile.Text = ""
    End Sub

    ''' <summary>
    ''' Every signature control, including the certificate file controls and the four signing-scope
    ''' checkboxes, follows the Add Signature checkbox.
    ''' </summary>
    Private Sub chkAddSignature_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAddSignature.CheckedChanged
        Dim blnEnable As Boolean = chkAddSignature.Checked
        tbSignaturePath.Enabled = blnEnable
        cbChooseSignatureFile.Enabled = blnEnable
        cbDeleteSignatureFile.Enabled = blnEnable
        tbSignaturePassword.Enabled = blnEnable
        tbSignatureImagePath.Enabled = blnEnable
        cbChooseImageFile.Enabled = blnEnable
        cbDeleteImageFile.Enabled = blnEnable
        tbReason.Enabled = blnEnable
        tbLocation.Enabled = blnEnable
        chkImprintDateToSignature.Enabled = blnEnable
        tbCRTFile.Enabled = blnEnable
        cmdChooseCRTfile.Enabled = blnEnable
        cmdDeleteCRTfile.Enabled = blnEnable

        chkSignaturePdfFileSystem.Enabled = blnEnable
        chkSignaturePdfAppended.Enabled = blnEnable
        chkSignaturePdfEmailed.Enabled = blnEnable
        chkSignatureAutoPdf.Enabled = blnEnable
    End Sub

    ''' <summary>
    ''' Clears the image path, the preview and the size text together so they cannot disagree; the
    ''' size label keeps its visibility but shows nothing.
    ''' </summary>
    Private Sub cbDeleteImageFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDeleteImageFile.Click
        tbSignatureImagePath.Text = ""
        logoSignature.ImageLocation = ""
        lblSignatureLogoSize.Text = ""


    End Sub

    ''' <summary>
    ''' OFD is shared, so the certificate filter is set again each time; the path is stored only if
    ''' the file exists.
    ''' </summary>
    Private Sub cmdChooseCRTfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChooseCRTfile.Click
10:     On Error GoTo Error_Handler


20:     OFD.Filter = "Certificate file (*.crt)|*.crt"
30:     OFD.FilterIndex = 1
40:     If OFD.ShowDialog() = DialogResult.OK Then
50:         If My.Computer.FileSystem.FileExists(OFD.FileName) Then
60:             tbCRTFile.Text = OFD.FileName
70:         End If
80:     End If

90:     Exit Sub


Error_Handler:
100:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.cmdChooseCRTfile_Click")
    End Sub

    ''' <summary>
    ''' Orientation and paper size can be edited only while overriding page setup is ticked.
    ''' </summary>
    Private Sub chkOverwritePageSetup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOverwritePageSetup.CheckedChanged
        On Error GoTo Error_Handler

1150:   optOrientationPortrait.Enabled = chkOverwritePageSetup.Checked
1160:   optOrientationLandscape.Enabled = chkOverwritePageSetup.Checked
1170:   cboPaperSize.Enabled = chkOverwritePageSetup.Checked

130:    Exit Sub
Error_Handler:
140:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.chkOverwritePageSetup_CheckedChanged")

    End Sub

    ''' <summary>
    ''' The DPI list is usable only while the image DPI option is ticked.
    ''' </summary>
    Private Sub chkEnableImageDpi_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnableImageDpi.CheckedChanged
        cboImageDPI.Enabled = chkEnableImageDpi.Checked
    End Sub

    ''' <summary>
    ''' FilterIndex 3 preselects PNG. Setting ImageLocation loads the preview, and the size label
    ''' then shows the PictureBox's own Width and Height, so it matches the image only if the
    ''' control sizes itself to the picture. The label is made visible here because
    ''' cbDeleteImageFile_Click only blanks its text.
    ''' </summary>
    Private Sub cbChooseImageFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbChooseImageFile.Click
10:     On Error GoTo Error_Handler


20:     OFD.Filter = "GIF Image (*.gif)|*.gif|JPEG Image (*.jpg)|*.jpg|PNG Image (*.png)|*.png|All Image Files|*.gif;*.jpg;*.png"
30:     OFD.FilterIndex = 3
40:     If OFD.ShowDialog() = DialogResult.OK Then
50:         If My.Computer.FileSystem.FileExists(OFD.FileName) Then
60:             tbSignatureImagePath.Text = OFD.FileName

70:             logoSignature.ImageLocation = tbSignatureImagePath.Text
80:             lblSignatureLogoSize.Text = logoSignature.Width & " x " & logoSignature.Height
81:             lblSignatureLogoSize.Visible = True
90:         End If
100:    End If

110:    Exit Sub


Error_Handler:
120:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.cbChooseImageFile_Click")
    End Sub


End Class
