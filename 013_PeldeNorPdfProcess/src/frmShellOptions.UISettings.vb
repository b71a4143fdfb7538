' Loads and saves the per-mode choices of the conversion options form. The load handler uses the
' global flags to pick one of four modes: multi-page TIFF, zip, single file or several files. It
' reads that mode's stored settings, shows only that mode's panel at the top left and checks the
' radio button at the stored index; SaveUISettings later turns the checked button back into an
' index for the same mode. The order of each radio array in the load handler must match the If
' chain in SaveUISettings, because the index is the only link between them, and a stored index
' outside the array leaves every button unchecked. The load handler sets strChosenFilePathTT from
' the first queued file before SetupCaptions builds tooltips from it, and calls ShowFiles before
' GetFilesDisplay counts the lvFiles items.
Imports System.IO
Imports System.Windows.Forms
Imports System.ComponentModel
Imports PeldeNor.PdfHelper

Partial Public Class frmShellOptions
    Inherits Form

    ''' <summary>
    ''' Shows the options of the mode (one file, a zip, a multi-page TIFF, or several files) with
    ''' the choice saved last time checked, then the queued files, the default templates, the
    ''' tooltips and the licence state. The choices are listed in the order SaveUISettings numbers
    ''' them.
    ''' </summary>
    Private Sub frmShellOptions_Load(sender As Object, e As EventArgs) Handles Me.Load
10:     On Error GoTo ErrorHandler
20:     Dim panelMode As Panel
30:     Dim optChoices() As RadioButton
40:     Dim intChoice As Integer

50:     If blnSingleFileMode And blnMultiPagesTiffFileGlobal Then
60:         mSettings.objUISettings.ReadUITiffFile()
70:         panelMode = panelTIFF
80:         optChoices = {optMultipleSeparatePDFSameFolderTIFF, optMultipleSeparateXSubFolderTIFF, optMultipleSeparateEmailAttachmentTIFF, optMultipleSeparateCustomFolderTIFF,
                          optMultipleOnePDFSameFolderTIFF, optMultipleOnePDFXSubfolderTIFF, optMultipleOnePDFEmailAttachmentTIFF, optMultipleOnePDFCustomFolderTIFF}
90:         intChoice = mSettings.objUISettings.TiffFile_Choice
100:    ElseIf blnSingleFileMode And blnZipFile Then
110:        mSettings.objUISettings.ReadUIZipFile()
120:        panelMode = panelZip
130:        optChoices = {optMultipleSeparatePDFSameFolderZIP, optMultipleSeparateXSubFolderZIP, optMultipleSeparateEmailAttachmentZIP, optMultipleSeparateCustomFolderZIP,
                          optMultipleOnePDFSameFolderZIP, optMultipleOnePDFXSubfolderZIP, optMultipleOnePDFEmailAttachmentZIP, optMultipleOnePDFCustomFolderZIP}
140:        intChoice = mSettings.objUISettings.ZipFile_Choice
150:    ElseIf blnSingleFileMode Then
160:        mSettings.objUISettings.ReadUISingleFile()
170:        panelMode = panelSingleFile
180:        optChoices = {optSingleSameFolder, optSingleConvertedSubFolder, optSingleXSubFolder, optSingleCustomFolder, optSingleAsEmailAttachment}
190:        intChoice = mSettings.objUISettings.SingleFile_Choice
200:    Else
210:        mSettings.objUISettings.ReadUIMultipleFiles()
220:        panelMode = panelMultipleFiles
230:        optChoices = {optMultipleSeparatePDFSameFolder, optMultipleSeparateConvertedSubFolder, optMultipleSeparateEmailAttachment, optMultipleSeparateCustomFolder,
                          optMultipleOnePDFSameFolder, optMultipleOnePDFConvertedSubfolder, optMultipleOnePDFEmailAttachment, optMultipleOnePDFCustomFolder}
240:        intChoice = mSettings.objUISettings.MultipleFiles_Choice
250:        tbOnePDFName.Text = mSettings.objUISettings.MultipleFiles_MergedDocName
260:        chkShowOutput.Checked = mSettings.objUISettings.intShow_Output_Folder <> 0
262:        colFileName.Width = mSettings.objUISettings.MultipleFiles_Col_Name
264:        colSize.Width = mSettings.objUISettings.MultipleFiles_Col_Size
266:        colModified.Width = mSettings.objUISettings.MultipleFiles_Col_Modified
268:        colFolder.Width = mSettings.objUISettings.MultipleFiles_Col_Folder
270:    End If

280:    For Each panelOption As Panel In {panelSingleFile, panelMultipleFiles, panelZip, panelTIFF}
290:        panelOption.Visible = panelOption Is panelMode
300:    Next
310:    panelMode.Location = New Point(0, 0)
320:    If intChoice >= 0 And intChoice < optChoices.Length Then optChoices(intChoice).Checked = True

330:    If mSettings.PDFParameters.dicFiles.Count > 0 Then strChosenFilePathTT = mSettings.PDFParameters.dicFiles.First.Key
340:    ShowFiles()
350:    tsQueue.Text = GetFilesDisplay()
360:    ApplyDefaultTemplatesToPDFParameters()
370:    SetupCaptions()
        ' As after the licence dialog: converting needs the licence or the trial.
372:    cmdSave.Enabled = blnEval
374:    lblPurchase.Visible = Not blnRegistered
380:    Exit Sub
' Any error in the numbered statements above jumps here and skips the remaining load steps. Erl()
' returns the numeric label of the statement that failed, which is why each statement carries one.
' The last argument names the form and method for the report.
ErrorHandler:
390:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.frmShellOptions_Load")
    End Sub

    ''' <summary>
    ''' Sets every tooltip of the form across all four panels, whether or not they are shown. The
    ''' folder and file name come from strChosenFilePathTT, so the load handler must set it first.
    ''' The PDF names come from the name text boxes through EnsurePDFExtension. Each text is built
    ''' once, at the time of the call, so editing a name box later leaves the old name in its
    ''' tooltip until this runs again. Subfolder texts pass the folder through fncClearEndSlash
    ''' before a backslash and either "Converted" or the name GetFileNameWithoutExtension gave for
    ''' the chosen file is appended.
    ''' </summary>
    Private Sub SetupCaptions()
10:     On Error GoTo ErrorHandler
20:     Dim strFolderDir As String = ""
30:     Dim strFileName As String = ""
40:     strFolderDir = mFileHandling.fncGetFolderPath(strChosenFilePathTT)
50:     strFileName = mFileHandling.GetFileNameWithoutExtension(strChosenFilePathTT)
60:     With TT
70:         .SetToolTip(cbAdd, "Add files from disk To the queue For PDF conversion")
80:         .SetToolTip(cbRemove, "Remove the selected files from the queue")
90:         .SetToolTip(cbUp, "Move the selected files up one level In the queue")
100:        .SetToolTip(cbDown, "Move the selected files down one level In the queue")
110:        .SetToolTip(lvFiles, "The queue list With the chosen files For PDF conversion")
120:        .SetToolTip(cmdSecurity, "Click this To apply security features To PDF output such As Password, PDF restrictions etc.")
130:        .SetToolTip(cmdWatermark, "Click this To apply watermark text Or logo To your PDF output")
150:        .SetToolTip(llRemoveSecurity, "Remove the security features from this PDF Action Plan")
160:        .SetToolTip(llRemoveWatermark, "Remove the watermark features from this PDF Action Plan")
180:        .SetToolTip(cmdSettings, "Click this To control PDF output And tweak settings")
190:        .SetToolTip(cmdAbout, "Click this To show the About dialog box")
200:        .SetToolTip(cmdLicense, "Click this To show the license dialog information")
210:        .SetToolTip(cmdSave, "Click this To Continue With the Action Plan")
220:        .SetToolTip(cmdExit, "Cancel this Action plan And Exit the Application")
230:        .SetToolTip(chkShowOutput, "Check this Option To show the Output folder that contains the newly produced PDFs")
240:        .SetToolTip(lblHomePage, "Click To go To the product webpage Of " + TOOLBARNAME)
250:        .SetToolTip(lblFAQs, "Click to go to the KB articles site for " + TOOLBARNAME)
260:        .SetToolTip(lblHelp, "Click to open the 'Help Manual' for " + TOOLBARNAME)
270:        .SetToolTip(lblPurchase, "Click to purchase a License of " + TOOLBARNAME)
280:        .SetToolTip(optSingleSameFolder, "Choose this to output the PDF '" & mFileHandling.EnsurePDFExtension(tbSinglePDFName.Text) & "' in the same folder '" & strFolderDir & "'")
290:        .SetToolTip(tbSinglePDFName, "Customize the PDF output file name")
300:        .SetToolTip(optSingleConvertedSubFolder, "Choose this to output the PDF '" & mFileHandling.EnsurePDFExtension(tbSinglePDFName.Text) & "' in '" & fncClearEndSlash(strFolderDir) & "\Converted' subfolder")
310:        .SetToolTip(optSingleXSubFolder, "Choose this to output the PDF '" & mFileHandling.EnsurePDFExtension(tbSinglePDFName.Text) & "' in '" & fncClearEndSlash(strFolderDir) & "\" & strFileName & "' subfolder")
320:        .SetToolTip(optSingleCustomFolder, "Choose this to output the PDF in a Custom folder location of your choosing")
330:        .SetToolTip(optSingleAsEmailAttachment, "Choose this to Email '" & mFileHandling.EnsurePDFExtension(tbSinglePDFName.Text) & "' as Attachment")
340:        .SetToolTip(optMultipleSeparatePDFSameFolder, "Choose this to output the PDF of each of chosen file in the same folder '" & strFolderDir & "'")
350:        .SetToolTip(optMultipleSeparateConvertedSubFolder, "Choose this to output the PDF of each of chosen file in the  '" & fncClearEndSlash(strFolderDir) & "\Converted' subfolder")
360:        .SetToolTip(optMultipleSeparateEmailAttachment, "Choose this to Email each of the chosen file as PDF attachments")
370:        .SetToolTip(optMultipleSeparateCustomFolder, "Choose this to output the PDFs of all the chosen files to a Custom folder location of your choosing")
380:        .SetToolTip(optMultipleOnePDFSameFolder, "Choose this to output One PDF '" & mFileHandling.EnsurePDFExtension(tbOnePDFName.Text) & "' file in the same folder '" & strFolderDir & "'")
390:        .SetToolTip(optMultipleOnePDFConvertedSubfolder, "Choose this to output One PDF '" & mFileHandling.EnsurePDFExtension(tbOnePDFName.Text) & "' file in '" & fncClearEndSlash(strFolderDir) & "\Converted' subfolder")
400:        .SetToolTip(optMultipleOnePDFEmailAttachment, "Choose this to Email One PDF '" & mFileHandling.EnsurePDFExtension(tbOnePDFName.Text) & "' file as Attachment")
410:        .SetToolTip(optMultipleOnePDFCustomFolder, "Choose this to output the One PDF file in a Custom folder location of your choosing")
420:        .SetToolTip(tbOnePDFName, "Customize the One PDF output file name")
430:        .SetToolTip(optMultipleSeparatePDFSameFolderZIP, "Choose this to output the PDF of each of the file of the ZIP in the same folder '" & strFolderDir & "'")
440:        .SetToolTip(optMultipleSeparateXSubFolderZIP, "Choose this to output the PDF of each of the file of the ZIP in the  '" & fncClearEndSlash(strFolderDir) & "\" & strFileName & "' subfolder")
450:        .SetToolTip(optMultipleSeparateEmailAttachmentZIP, "Choose this to Email each of the file of the ZIP as PDF attachments")
460:        .SetToolTip(optMultipleSeparateCustomFolderZIP, "Choose this to output the PDFs of all the files of the ZIP to a Custom folder location of your choosing")
470:        .SetToolTip(optMultipleOnePDFSameFolderZIP, "Choose this to output One PDF '" & mFileHandling.EnsurePDFExtension(tbOnePDFNameZIP.Text) & "' file of the ZIP in the same folder '" & strFolderDir & "'")
480:        .SetToolTip(optMultipleOnePDFXSubfolderZIP, "Choose this to output One PDF '" & mFileHandling.EnsurePDFExtension(tbOnePDFNameZIP.Text) & "' file of the ZIP in '" & fncClearEndSlash(strFolderDir) & "\" & strFileName & "' subfolder")
490:        .SetToolTip(optMultipleOnePDFEmailAttachmentZIP, "Choose this to Email One PDF '" & mFileHandling.EnsurePDFExtension(tbOnePDFNameZIP.Text) & "' file of the ZIP as Attachment")
500:        .SetToolTip(optMultipleOnePDFCustomFolderZIP, "Choose this to output the One PDF file of the ZIP in a Custom folder location of your choosing")
510:        .SetToolTip(tbOnePDFNameZIP, "Customize the One PDF output file name of the ZIP")
520:        .SetToolTip(optMultipleSeparatePDFSameFolderTIFF, "Choose this to output the PDF of each of the TIFF page in the same folder '" & strFolderDir & "'")
530:        .SetToolTip(optMultipleSeparateXSubFolderTIFF, "Choose this to output the PDF of each of the TIFF page in the  '" & fncClearEndSlash(strFolderDir) & "\" & strFileName & "' subfolder")
540:        .SetToolTip(optMultipleSeparateEmailAttachmentTIFF, "Choose this to Email each of the TIFF page as PDF attachments")
550:        .SetToolTip(optMultipleSeparateCustomFolderTIFF, "Choose this to output the PDFs of all the TIFF pages to a Custom folder location of your choosing")
560:        .SetToolTip(optMultipleOnePDFSameFolderTIFF, "Choose this to output One PDF '" & mFileHandling.EnsurePDFExtension(tbOnePDFNameTIFF.Text) & "' file of the TIFF in the same folder '" & strFolderDir & "'")
570:        .SetToolTip(optMultipleOnePDFXSubfolderTIFF, "Choose this to output One PDF '" & mFileHandling.EnsurePDFExtension(tbOnePDFNameTIFF.Text) & "' file of the TIFF in '" & fncClearEndSlash(strFolderDir) & "\" & strFileName & "' subfolder")
580:        .SetToolTip(optMultipleOnePDFEmailAttachmentTIFF, "Choose this to Email One PDF '" & mFileHandling.EnsurePDFExtension(tbOnePDFNameTIFF.Text) & "' file of the TIFF as Attachment")
590:        .SetToolTip(optMultipleOnePDFCustomFolderTIFF, "Choose this to output the One PDF file of the TIFF in a Custom folder location of your choosing")
600:        .SetToolTip(tbOnePDFNameTIFF, "Customize the One PDF output file name of the TIFF")
610:    End With
620:    Exit Sub
' An error while building any tooltip jumps here. The controls after the failing SetToolTip call
' keep whatever tooltip they had before.
ErrorHandler:
630:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.SetupCaptions")
    End Sub

    ''' <summary>
    ''' Applies the global default watermark, security and Bates templates to
    ''' mSettings.PDFParameters, in that order and each by the same steps. A default name that is
    ''' blank after Trim changes nothing except hiding the matching remove link. Otherwise the named
    ''' template, or a new object when the name is not in the list, is set on PDFParameters. The
    ''' Is...Applied check then picks the status strip text, the image key and whether the remove
    ''' link shows. With a blank name the status item keeps the text it already had.
    ''' </summary>
    Private Sub ApplyDefaultTemplatesToPDFParameters()
10:     On Error GoTo ErrorHandler
20:     'apply the default template Watermark to the PDFParameter Object
30:     If Trim(mGlobal.objGlobalSettings.DefaultTemplateWatermark) <> "" Then
40:         Dim objWatermark As cWatermark = Nothing
            ' ContainsKey guards the indexer, which would throw for a missing key. The lookup uses
            ' the stored name untrimmed while the labels show it trimmed, so a name with stray
            ' spaces must match a key with those same spaces.
            If mGlobal.objGlobalSettings.Watermarks.dicList.ContainsKey(mGlobal.objGlobalSettings.DefaultTemplateWatermark) Then
                objWatermark = mGlobal.objGlobalSettings.Watermarks.dicList(mGlobal.objGlobalSettings.DefaultTemplateWatermark)
            Else
                'no watermark
                objWatermark = New cWatermark
            End If
50:         mSettings.PDFParameters.PDFWatermark = objWatermark
60:         If IsWatermarkApplied() Then
70:             tsWatermarkApplied.ImageKey = "WatermarkApplied"
80:             tsWatermarkApplied.Text = "Watermark Applied" & " (" & Trim(mGlobal.objGlobalSettings.DefaultTemplateWatermark) & ")"
                ' With a default template named Draft, the status item reads "Watermark Applied
                ' (Draft)" and the link reads "Remove Draft".
                llRemoveWatermark.Text = "Remove " + Trim(mGlobal.objGlobalSettings.DefaultTemplateWatermark)
90:             llRemoveWatermark.Visible = True
100:        Else
110:            tsWatermarkApplied.ImageKey = "NoWatermark"
120:            tsWatermarkApplied.Text = "No Watermark"
130:            llRemoveWatermark.Visible = False
140:        End If
150:    Else
160:        llRemoveWatermark.Visible = False
170:    End If
        'apply the default template Security to the PDFParameter Object
180:    If Trim(mGlobal.objGlobalSettings.DefaultTemplateSecurity) <> "" Then
190:        Dim objSecurity As cSecurity = Nothing
            ' Same lookup as for the watermark, against the security list. A missing name gives a
            ' new cSecurity, and IsPasswordApplied then chooses between the "Password Applied" and
            ' "No Password Set" states.
            If mGlobal.objGlobalSettings.Securitys.dicList.ContainsKey(mGlobal.objGlobalSettings.DefaultTemplateSecurity) Then
                objSecurity = mGlobal.objGlobalSettings.Securitys.dicList(mGlobal.objGlobalSettings.DefaultTemplateSecurity)
            Else
                'no security
                objSecurity = New cSecurity
            End If
200:        mSettings.PDFParameters.PDFSecurity = objSecurity
210:        If IsPasswordApplied() Then
220:            tsPasswordApplied.Text = "Password Applied" & " (" & Trim(mGlobal.objGlobalSettings.DefaultTemplateSecurity) & ")"
230:            tsPasswordApplied.ImageKey = "PasswordApplied"
                ' A default security template named Confidential gives "Password Applied
                ' (Confidential)" in the status strip and "Remove Confidential" on the link.
                llRemoveSecurity.Text = "Remove " + Trim(mGlobal.objGlobalSettings.DefaultTemplateSecurity)
240:            llRemoveSecurity.Visible = True
250:        Else
260:            tsPasswordApplied.Text = "No Password Set"
270:            tsPasswordApplied.ImageKey = "NoPassword"
280:            llRemoveSecurity.Visible = False
290:        End If
300:    Else
310:        llRemoveSecurity.Visible = False
320:    End If

        'Bates
1801:   If Trim(mGlobal.objGlobalSettings.DefaultTemplateBates) <> "" Then
1901:       Dim objBate As cBate = Nothing
            ' Bates follows the same pattern with its own list, and the result goes to
            ' PDFParameters.PDFBates. A name missing from the list gives a new cBate.
            If mGlobal.objGlobalSettings.Bates.dicList.ContainsKey(mGlobal.objGlobalSettings.DefaultTemplateBates) Then
                objBate = mGlobal.objGlobalSettings.Bates.dicList(mGlobal.objGlobalSettings.DefaultTemplateBates)
            Else
                'no Bates
                objBate = New cBate
            End If
2001:       mSettings.PDFParameters.PDFBates = objBate
2101:       If IsBatesApplied() Then
                ' ImageKey picks the status item's image by name from the strip's image list. It
                ' is set both before and after the text, both times to the same key.
                tsBatesApplied.ImageKey = "BatesApplied"
2201:           tsBatesApplied.Text = "Bates Applied" & " (" & Trim(mGlobal.objGlobalSettings.DefaultTemplateBates) & ")"
2301:           tsBatesApplied.ImageKey = "BatesApplied"
                ' For a default Bates template named Case001, the status item shows "Bates Applied
                ' (Case001)" and the link shows "Remove Case001".
                llRemoveBates.Text = "Remove " + Trim(mGlobal.objGlobalSettings.DefaultTemplateBates)
2401:           llRemoveBates.Visible = True
2501:       Else
                ' When IsBatesApplied is false, even with a named default, the status item
                ' switches to the NoBates image with "No Bates Set" and the remove link is hidden.
                tsBatesApplied.ImageKey = "NoBates"
2601:           tsBatesApplied.Text = "No Bates Set"
2701:           tsBatesApplied.ImageKey = "NoBates"
2801:           llRemoveBates.Visible = False
2901:       End If
3001:   Else
3101:       llRemoveBates.Visible = False
3201:   End If

480:    Exit Sub
' An error ends the method, so templates later in the order are not applied. For example, a
' failure while setting up security leaves the Bates parameters and labels as they were.
ErrorHandler:
490:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.ApplyDefaultTemplatesToPDFParameters")
    End Sub

    ''' <summary>
    ''' Writes the form's state into mSettings.objUISettings and saves only the current mode's
    ''' group. Watermark, security and Bates come from PDFParameters only when their initialised
    ''' flags are set. Each If chain numbers the checked button in the order of the load handler's
    ''' arrays: checking optMultipleOnePDFXSubfolderZIP stores 5, and the next load checks element 5
    ''' of the ZIP array, the same button. If none is checked, 0 is stored. Only custom-folder
    ''' choices store a folder. Multiple-files mode also keeps the merged name, column widths, form
    ''' size and show-output flag, where CInt(True) stores -1, which the load handler's &lt;&gt; 0
    ''' test reads back as checked.
    ''' </summary>
    Private Sub SaveUISettings()
10:     On Error GoTo ErrorHandler
20:     Dim iChoice As Integer = 0

        'watermark
30:     If mSettings.blnInitializedPDFWatermark = True Then
40:         mSettings.objUISettings.PDFWatermark = mSettings.PDFParameters.PDFWatermark
50:     Else
60:         mSettings.objUISettings.PDFWatermark = mSettings.objUISettings.PDFWatermark
70:     End If
        'Security
80:     If blnInitializePDFSecurity Then
90:         mSettings.objUISettings.PDFSecurity = mSettings.PDFParameters.PDFSecurity
100:    Else
110:        mSettings.objUISettings.PDFSecurity = mSettings.objUISettings.PDFSecurity
120:    End If
801:    If mSettings.blnInitializedPDFBates = True Then
901:        mSettings.objUISettings.PDFBates = mSettings.PDFParameters.PDFBates
1001:   Else
1101:       mSettings.objUISettings.PDFBates = mSettings.objUISettings.PDFBates
1201:   End If
        'single file mode
180:    If blnSingleFileMode Then
            'single file single pdf output option
190:        If blnMultiPagesTiffFileGlobal Then
                'tiff options
200:            If optMultipleSeparatePDFSameFolderTIFF.Checked Then
210:                iChoice = 0
220:            ElseIf optMultipleSeparateXSubFolderTIFF.Checked Then
230:                iChoice = 1
240:            ElseIf optMultipleSeparateEmailAttachmentTIFF.Checked Then
250:                iChoice = 2
260:            ElseIf optMultipleSeparateCustomFolderTIFF.Checked Then
270:                iChoice = 3
280:                mSettings.objUISettings.TiffFile_CustomFolder = FBD.SelectedPath
290:            ElseIf optMultipleOnePDFSameFolderTIFF.Checked Then
300:                iChoice = 4
310:            ElseIf optMultipleOnePDFXSubfolderTIFF.Checked Then
320:                iChoice = 5
330:            ElseIf optMultipleOnePDFEmailAttachmentTIFF.Checked Then
340:                iChoice = 6
350:            ElseIf optMultipleOnePDFCustomFolderTIFF.Checked Then
360:                iChoice = 7
370:            End If
380:            mSettings.objUISettings.TiffFile_Choice = iChoice
390:            mSettings.objUISettings.SaveUITiffFile()
400:        ElseIf blnZipFile Then
                'zip options
410:            If optMultipleSeparatePDFSameFolderZIP.Checked Then
420:                iChoice = 0
430:            ElseIf optMultipleSeparateXSubFolderZIP.Checked Then
440:                iChoice = 1
450:            ElseIf optMultipleSeparateEmailAttachmentZIP.Checked Then
460:                iChoice = 2
470:            ElseIf optMultipleSeparateCustomFolderZIP.Checked Then
480:                iChoice = 3
490:                mSettings.objUISettings.ZipFile_CustomFolder = FBD.SelectedPath
500:            ElseIf optMultipleOnePDFSameFolderZIP.Checked Then
510:                iChoice = 4
520:            ElseIf optMultipleOnePDFXSubfolderZIP.Checked Then
530:                iChoice = 5
540:            ElseIf optMultipleOnePDFEmailAttachmentZIP.Checked Then
550:                iChoice = 6
560:            ElseIf optMultipleOnePDFCustomFolderZIP.Checked Then
570:                iChoice = 7
580:            End If
590:            mSettings.objUISettings.ZipFile_Choice = iChoice
600:            mSettings.objUISettings.SaveUIZipFile()
610:        Else
                'OUTPUT OPTION
620:            If optSingleSameFolder.Checked Then
630:                iChoice = 0
640:            ElseIf optSingleConvertedSubFolder.Checked Then
650:                iChoice = 1
660:            ElseIf optSingleXSubFolder.Checked Then
670:                iChoice = 2
680:            ElseIf optSingleCustomFolder.Checked Then
690:                iChoice = 3
700:                mSettings.objUISettings.SingleFile_CustomFolder = mFileHandling.fncGetFolderPath(SFD.FileName)
710:            ElseIf optSingleAsEmailAttachment.Checked Then
720:                iChoice = 4
730:            End If
740:            mSettings.objUISettings.SingleFile_Choice = iChoice
750:            mSettings.objUISettings.SaveUISingleFile()
760:        End If
770:    Else
            'multiple file mode
780:        mSettings.objUISettings.MultipleFiles_MergedDocName = tbOnePDFName.Text
790:        If optMultipleSeparatePDFSameFolder.Checked Then
800:            iChoice = 0
810:        ElseIf optMultipleSeparateConvertedSubFolder.Checked Then
820:            iChoice = 1
830:        ElseIf optMultipleSeparateEmailAttachment.Checked Then
840:            iChoice = 2
850:        ElseIf optMultipleSeparateCustomFolder.Checked Then
860:            iChoice = 3
870:            mSettings.objUISettings.MultipleFiles_CustomFolder = FBD.SelectedPath
880:        ElseIf optMultipleOnePDFSameFolder.Checked Then
890:            iChoice = 4
900:        ElseIf optMultipleOnePDFConvertedSubfolder.Checked Then
910:            iChoice = 5
920:        ElseIf optMultipleOnePDFEmailAttachment.Checked Then
930:            iChoice = 6
940:        ElseIf optMultipleOnePDFCustomFolder.Checked Then
950:            iChoice = 7
960:        End If
970:        mSettings.objUISettings.MultipleFiles_Choice = iChoice

            'list columns
980:        mSettings.objUISettings.MultipleFiles_Col_Name = lvFiles.Columns("colFileName").Width
990:        mSettings.objUISettings.MultipleFiles_Col_Folder = lvFiles.Columns("colFolder").Width
1000:       mSettings.objUISettings.MultipleFiles_Col_Size = lvFiles.Columns("colSize").Width
1010:       mSettings.objUISettings.MultipleFiles_Col_Modified = lvFiles.Columns("colModified").Width

            'form width
1120:       mSettings.objUISettings.Form_Width = Me.Width
            'form height
1130:       mSettings.objUISettings.Form_Height = Me.Height
1140:       mSettings.objUISettings.intShow_Output_Folder = CInt(chkShowOutput.Checked)
1150:       mSettings.objUISettings.SaveUIMultipleFiles()
1160:   End If

1170:   Exit Sub
' An error part way through skips the current mode's Save call. Values already written into
' objUISettings stay in memory, but this method does not persist them.
ErrorHandler:
1180:   subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.SaveUISettings")
    End Sub

    ''' <summary>
    ''' Builds the queue summary for the status strip from the current number of items in lvFiles,
    ''' so it reflects the list only as it stands when called. 0 gives "No Files In the queue", 1
    ''' gives "1 File In the queue" and 3 gives "3 Files In the queue". It also updates two labels
    ''' as a side effect: with 3 items, lblMultiple reads "Multiple Files To PDF (3)" and lblFiles
    ''' reads "3 Files In the Queue".
    ''' </summary>
    Private Function GetFilesDisplay() As String
10:     On Error GoTo ErrorHandler
20:     Dim strTemp As String = ""
30:     Dim cnt As Integer = lvFiles.Items.Count
40:     If cnt = 0 Then
50:         strTemp = "No Files In the queue"
60:     ElseIf cnt = 1 Then
70:         strTemp = cnt & " File In the queue"
80:     Else
90:         strTemp = cnt & " Files In the queue"
100:    End If
110:    lblMultiple.Text = "Multiple Files To PDF (" & cnt & ")"
120:    lblFiles.Text = cnt & " Files In the Queue"

130:    Return strTemp
' On an error the handler runs and the function reaches End Function without a Return. It
' therefore returns Nothing, and the caller's status text receives no text.
ErrorHandler:
150:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.GetFilesDisplay")
    End Function
End Class
