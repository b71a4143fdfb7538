' Handles the Save button of the shell options form by deciding where each queued source file's
' PDF output will be written and whether the job converts files one by one or merges them into one
' PDF. The chosen radio option sets mSettings.ActionType, the PDFExportMode and each
' cFileInfo.OutputFile in mSettings.PDFParameters.dicFiles. In merge modes it also sets the final
' merged path in ParentPDFPath, while each source gets an intermediate ".pdf.tmp" in the temp
' subfolder. Sources detected as msg, eml or zip also get their contents extracted and stored in
' AttachmentsFolder. The form then sets blnContinue, hides itself and returns DialogResult.OK to
' the code that showed it.
Imports PeldeNor.PdfHelper
Partial Public Class frmShellOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' In single-file mode the first dictionary entry is the only file used. The blnZipFile and
    ''' blnMultiPagesTiffFileGlobal flags and strZipOrTiffFileName are set before this runs, and
    ''' they hand the zip and multi-page TIFF cases to their own initializers instead of the path
    ''' logic here. For other files a blank name box yields "&lt;source name&gt;.pdf.tmp" in the
    ''' chosen folder. For example, C:\Docs\Report.docx with the same-folder option becomes
    ''' C:\Docs\Report.pdf.tmp. If a save or folder dialog is cancelled, or returns an empty name,
    ''' blnSuccess is False and the handler exits before DialogResult is set. The form then stays
    ''' open. OutputFolderPath is written only when chkShowOutput is visible and checked and a
    ''' folder was found. The email modes clear that folder, so they never write it.
    ''' </summary>
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
10:     On Error GoTo ErrorHandler
        'Note that this event handler will raise even in a single file mode

20:     Dim strPrevFilePath As String = ""
30:     Dim strNewFilePath As String = ""
40:     Dim strWinXPSubfolderFileName As String = ""
50:     Dim strFileNameOnly As String = ""

60:     Dim File As mSettings.cFileInfo
70:     Dim blnSuccess As Boolean = True
80:     Dim strXSubFolderPath As String = ""
90:     Dim strConvertedSubFolderPath As String = ""
100:    Dim intFilesProcessed As Integer = 0
110:    Dim strDefaultOutputFolder As String = ""

120:    If blnSingleFileMode Then
125:        mSettings.ActionType = mSettings.enActionType.Convert

130:        strPrevFilePath = mSettings.PDFParameters.dicFiles.First().Key
140:        strFileNameOnly = mFileHandling.GetFileNameWithoutExtension(strPrevFilePath)
150:        File = mSettings.PDFParameters.dicFiles.Item(strPrevFilePath) 'Important, this session is set first here and it is used in many cases

160:        If blnZipFile Then
                'In this case of zip file, the session is already set when the user chose to process with zip file.
                'This session should thus not be overwritten!
170:            If strZipOrTiffFileName = "" Then
180:                strZipOrTiffFileName = strPrevFilePath 'This applies when AllowAnnotations is used
190:            End If
200:            blnSuccess = InitializeSingleZipConversionProcess(strZipOrTiffFileName, strDefaultOutputFolder)

210:        ElseIf blnMultiPagesTiffFileGlobal Then
220:            If strZipOrTiffFileName = "" Then
230:                strZipOrTiffFileName = strPrevFilePath 'This applies when AllowAnnotations is used
240:            End If
250:            blnSuccess = InitializeSingleTIFFConversionProcess(strZipOrTiffFileName, strDefaultOutputFolder)

260:        Else

270:            mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.IndividualPDF


280:            If optSingleSameFolder.Checked Then
290:                If Not Trim(tbSinglePDFName.Text) = "" Then
300:                    strNewFilePath = fncClearEndSlash(mFileHandling.fncGetFolderPath(strPrevFilePath)) & "\" & mFileHandling.EnsurePDFExtensionInFileNameOrPath(tbSinglePDFName.Text)
310:                Else
320:                    strNewFilePath = mFileHandling.GetFilePathWithoutExtension(strPrevFilePath) & ".pdf.tmp"
330:                End If

340:            ElseIf optSingleXSubFolder.Checked Then
350:                strXSubFolderPath = mFileHandling.GetXSubFolder(strPrevFilePath)
360:                If Not Trim(tbSinglePDFName.Text) = "" Then
370:                    strNewFilePath = fncClearEndSlash(strXSubFolderPath) & "\" & mFileHandling.EnsurePDFExtensionInFileNameOrPath(tbSinglePDFName.Text)
380:                Else

390:                    strNewFilePath = fncClearEndSlash(strXSubFolderPath) & "\" & strFileNameOnly & ".pdf.tmp"
400:                End If

410:            ElseIf optSingleConvertedSubFolder.Checked Then
420:                strConvertedSubFolderPath = mFileHandling.GetConvertedSubFolder(strPrevFilePath)
430:                If Not Trim(tbSinglePDFName.Text) = "" Then
440:                    strNewFilePath = fncClearEndSlash(strConvertedSubFolderPath) & "\" & mFileHandling.EnsurePDFExtensionInFileNameOrPath(tbSinglePDFName.Text)
450:                Else
460:                    strNewFilePath = fncClearEndSlash(strConvertedSubFolderPath) & "\" & strFileNameOnly & ".pdf.tmp"
470:                End If

480:            ElseIf optSingleCustomFolder.Checked Then
                    'Important clear the filename, do not let it included the file extension!
490:                SFD.FileName = mFileHandling.GetFileNameWithoutExtension(strPrevFilePath) & ".pdf"
500:                SFD.Filter = "PDF files (*.pdf)|*.pdf"
510:                If Not objUISettings.SingleFile_CustomFolder = "" Then
520:                    If My.Computer.FileSystem.DirectoryExists(objUISettings.SingleFile_CustomFolder) Then
530:                        SFD.InitialDirectory = objUISettings.SingleFile_CustomFolder
540:                    End If
550:                End If

560:                If SFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
570:                    If Not SFD.FileName = "" Then
580:                        strNewFilePath = mFileHandling.EnsurePDFExtensionInFileNameOrPath(SFD.FileName)
590:                    Else
                            'This is the case when user saved the settings without input a filename or if no settings file selected
600:                        blnSuccess = False
610:                    End If
620:                Else
630:                    blnSuccess = False
640:                End If

650:            ElseIf optSingleAsEmailAttachment.Checked Then
660:                strWinXPSubfolderFileName = mFileHandling.GetWindowsTempEpoSubFolder()

670:                If Not Trim(tbSinglePDFName.Text) = "" Then
680:                    strNewFilePath = fncClearEndSlash(strWinXPSubfolderFileName) & "\" & mFileHandling.EnsurePDFExtensionInFileNameOrPath(tbSinglePDFName.Text)
690:                Else

700:                    strNewFilePath = fncClearEndSlash(strWinXPSubfolderFileName) & "\" & strFileNameOnly & ".pdf.tmp"
710:                End If

720:                mSettings.PDFParameters.AttachToEmail = True
730:                mSettings.PDFParameters.ParentPDFPath = strNewFilePath

740:            End If

750:            If Not optSingleAsEmailAttachment.Checked Then
760:                strDefaultOutputFolder = mFileHandling.fncGetFolderPath(strNewFilePath)
770:            End If

780:            File.OutputFile = strNewFilePath

1030:       End If

1040:   Else
            'Update the file queue list before the save button is clicked
            'This is because it is possible the user can use keyboard to remove 1 file or more
            'In such case, the file queue list needs to be updated before creating the PDF
            'and the 'unavailable file' dialog will appear as an unnecessary annoyance
1060:       UpdateFilesQueue()

1070:       intFilesProcessed = mSettings.PDFParameters.dicFiles.Count
1080:       If intFilesProcessed = 0 Then
                'If there's no file in queue, then return a warning message
1090:           Me.lblWarningMultiple.Text = "There are no files In the queue list To process!" & ControlChars.NewLine & "Try adding New files by clicking the '+' button or dragging from your windows folder"
1100:           Exit Sub
1110:       End If

            'If the above don't return a result, continue to initialize the file export destinations of all files to be processed

1120:       Dim isZipMsgEml As Boolean
1130:       Dim strFolderPath As String = ""

1140:       If optMultipleSeparatePDFSameFolder.Checked Then
1150:           mSettings.ActionType = mSettings.enActionType.Convert
1160:           mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.IndividualPDF

1170:           For Each strPrevFilePath In mSettings.PDFParameters.dicFiles.Keys
1180:               isZipMsgEml = False
1200:               strNewFilePath = mFileHandling.GetFilePathWithoutExtension(strPrevFilePath) & ".pdf.tmp"
                    ' This overrides the path built just above whenever the helper returns True.
                    ' The full source path, extension included, gets ".pdf.tmp" appended. So
                    ' C:\Docs\Report.docx gives C:\Docs\Report.docx.pdf.tmp instead of
                    ' C:\Docs\Report.pdf.tmp. Keeping the extension gives distinct output names to
                    ' sources that differ only in their extension. Only the same-folder
                    ' separate-PDF mode does this. Other modes name outputs through PdfNameOf or
                    ' fncGetFileName.
                    If SharesNameWithoutExtension(strPrevFilePath) Then strNewFilePath = strPrevFilePath & ".pdf.tmp"
1210:               If strDefaultOutputFolder = "" Then strDefaultOutputFolder = mFileHandling.fncGetFolderPath(strNewFilePath)
1220:               File = mSettings.PDFParameters.dicFiles.Item(strPrevFilePath) 'Important, this session is set first here and it is used in many cases

1230:               If mWordAutomation.IsMsgFile(strPrevFilePath) Or mWordAutomation.IsEmlFile(strPrevFilePath) Then
1250:                   isZipMsgEml = True
1260:               End If
1270:               If mWordAutomation.IsZipFile(strPrevFilePath) Then
1280:                   isZipMsgEml = True
1290:               End If

1300:               File.OutputFile = strNewFilePath

1310:               If isZipMsgEml Then
1320:                   File.AttachmentsFolder = ExtractFilesFromZIP(strPrevFilePath, mSettings.PDFParameters.PDFExportMode, mGlobal.enPDFExportMode.None, False, "")
1360:               End If
1370:           Next

1380:       ElseIf optMultipleSeparateConvertedSubFolder.Checked Then
1390:           mSettings.ActionType = mSettings.enActionType.Convert
1400:           mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.IndividualPDF

1410:           For Each strPrevFilePath In mSettings.PDFParameters.dicFiles.Keys
1420:               isZipMsgEml = False

1440:               If strFolderPath = "" Then
1450:                   strFolderPath = mFileHandling.GetConvertedSubFolder(strPrevFilePath)
1460:               End If
1470:               strFileNameOnly = PdfNameOf(strPrevFilePath)
1480:               strNewFilePath = fncClearEndSlash(strFolderPath) & "\" & strFileNameOnly & ".pdf.tmp"
1490:               File = mSettings.PDFParameters.dicFiles.Item(strPrevFilePath) 'Important, this session is set first here and it is used in many cases

1500:               If mWordAutomation.IsMsgFile(strPrevFilePath) Or mWordAutomation.IsEmlFile(strPrevFilePath) Then
1520:                   isZipMsgEml = True
1530:               End If
1540:               If mWordAutomation.IsZipFile(strPrevFilePath) Then
1550:                   isZipMsgEml = True
1560:               End If

1570:               File.OutputFile = strNewFilePath

1580:               If isZipMsgEml Then
1590:                   File.AttachmentsFolder = ExtractFilesFromZIP(strPrevFilePath, mSettings.PDFParameters.PDFExportMode, mGlobal.enPDFExportMode.None, False, "")
1630:               End If
1640:           Next

1650:           strDefaultOutputFolder = strFolderPath

1660:       ElseIf optMultipleSeparateCustomFolder.Checked Then
1670:           mSettings.ActionType = mSettings.enActionType.Convert
1680:           mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.IndividualPDF

                'Create the options for the folder selection
1700:           FBD.Description = "Choose a folder to which the PDF files will be saved to"

1710:           If Not objUISettings.MultipleFiles_CustomFolder = "" Then
1720:               If My.Computer.FileSystem.DirectoryExists(objUISettings.MultipleFiles_CustomFolder) Then
1730:                   FBD.SelectedPath = objUISettings.MultipleFiles_CustomFolder
1740:               End If
1750:           End If

                'Display FileBrowserDialog allowing the user a chance to add a new folder
1760:           FBD.ShowNewFolderButton = True
1770:           Dim dlgResult As System.Windows.Forms.DialogResult = FBD.ShowDialog()
1780:           If dlgResult = Windows.Forms.DialogResult.OK Then
1790:               strFolderPath = FBD.SelectedPath

1800:               For Each strPrevFilePath In mSettings.PDFParameters.dicFiles.Keys
1810:                   isZipMsgEml = False

1830:                   strFileNameOnly = PdfNameOf(strPrevFilePath)
1840:                   strNewFilePath = fncClearEndSlash(strFolderPath) & "\" & strFileNameOnly & ".pdf.tmp"
1850:                   File = mSettings.PDFParameters.dicFiles.Item(strPrevFilePath) 'Important, this session is set first here and it is used in many cases

1860:                   If mWordAutomation.IsMsgFile(strPrevFilePath) Or mWordAutomation.IsEmlFile(strPrevFilePath) Then
1880:                       isZipMsgEml = True
1890:                   End If
1900:                   If mWordAutomation.IsZipFile(strPrevFilePath) Then
1910:                       isZipMsgEml = True
1920:                   End If

1930:                   File.OutputFile = strNewFilePath

1940:                   If isZipMsgEml Then
1950:                       File.AttachmentsFolder = ExtractFilesFromZIP(strPrevFilePath, mSettings.PDFParameters.PDFExportMode, mGlobal.enPDFExportMode.None, False, "")
1990:                   End If
2000:               Next
2010:           Else
                    'This is the case when user closed the folder dialog without choosing a folder
2020:               blnSuccess = False
2030:           End If
2040:           strDefaultOutputFolder = strFolderPath

2050:       ElseIf optMultipleSeparateEmailAttachment.Checked Then
2060:           mSettings.ActionType = mSettings.enActionType.Convert
2070:           mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.IndividualPDF
2080:           mSettings.PDFParameters.AttachToEmail = True

2090:           strFolderPath = mFileHandling.GetWindowsTempEpoSubFolder()
2100:           mSettings.PDFParameters.ParentPDFPath = strFolderPath

2110:           For Each strPrevFilePath In mSettings.PDFParameters.dicFiles.Keys
2120:               isZipMsgEml = False
2140:               strNewFilePath = fncClearEndSlash(strFolderPath) & "\" & PdfNameOf(strPrevFilePath) & ".pdf.tmp"
2150:               File = mSettings.PDFParameters.dicFiles.Item(strPrevFilePath) 'Important, this session is set first here and it is used in many cases

2160:               If mWordAutomation.IsMsgFile(strPrevFilePath) Or mWordAutomation.IsEmlFile(strPrevFilePath) Then
2180:                   isZipMsgEml = True
2190:               End If
2200:               If mWordAutomation.IsZipFile(strPrevFilePath) Then
2210:                   isZipMsgEml = True
2220:               End If

2230:               File.OutputFile = strNewFilePath
2240:               If isZipMsgEml Then
2250:                   File.AttachmentsFolder = ExtractFilesFromZIP(strPrevFilePath, mSettings.PDFParameters.PDFExportMode, mGlobal.enPDFExportMode.None, False, "")
2290:               End If

2300:           Next
2310:           strDefaultOutputFolder = ""

2320:       ElseIf optMultipleOnePDFSameFolder.Checked Then
2330:           mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.MergeAll
2340:           mSettings.ActionType = mSettings.enActionType.Merge

2350:           strPrevFilePath = mSettings.PDFParameters.dicFiles.First().Key

2360:           strFolderPath = mFileHandling.fncGetFolderPath(strPrevFilePath)
2370:           strNewFilePath = fncClearEndSlash(strFolderPath) & "\" & mFileHandling.EnsureOnePDFFileName(tbOnePDFName.Text, intFilesProcessed)
                'Only after the file as determined, the file number to process has to be incremented first!
2380:           strNewFilePath = mMain.GetFinalPdfOutputFile(strNewFilePath)
                'Parent file here is the final result
2390:           mSettings.PDFParameters.ParentPDFPath = strNewFilePath
2400:           strWinXPSubfolderFileName = mFileHandling.GetWindowsTempEpoSubFolder()

2410:           For Each strPrevFilePath In mSettings.PDFParameters.dicFiles.Keys
2420:               isZipMsgEml = False

2440:               strNewFilePath = fncClearEndSlash(strWinXPSubfolderFileName) & "\" & mFileHandling.fncGetFileName(strPrevFilePath) & ".pdf.tmp"
2450:               File = mSettings.PDFParameters.dicFiles.Item(strPrevFilePath) 'Important, this session is set first here and it is used in many cases
2460:               If Not File Is Nothing Then

2470:                   If mWordAutomation.IsMsgFile(strPrevFilePath) Or mWordAutomation.IsEmlFile(strPrevFilePath) Then
2490:                       isZipMsgEml = True
2500:                   End If
2510:                   If mWordAutomation.IsZipFile(strPrevFilePath) Then
2520:                       isZipMsgEml = True
2530:                   End If

2540:                   File.OutputFile = strNewFilePath

2550:                   If isZipMsgEml Then
2560:                       File.AttachmentsFolder = ExtractFilesFromZIP(strPrevFilePath, mSettings.PDFParameters.PDFExportMode, mGlobal.enPDFExportMode.None, False, "")
2600:                   End If
2610:               End If
2620:           Next
2630:           strDefaultOutputFolder = strFolderPath

2640:       ElseIf optMultipleOnePDFConvertedSubfolder.Checked Then
2650:           mSettings.ActionType = mSettings.enActionType.Merge
2660:           mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.MergeAll

2670:           strPrevFilePath = mSettings.PDFParameters.dicFiles.First().Key

2680:           strFolderPath = mFileHandling.GetConvertedSubFolder(strPrevFilePath)
2690:           strNewFilePath = fncClearEndSlash(strFolderPath) & "\" & mFileHandling.EnsureOnePDFFileName(tbOnePDFName.Text, intFilesProcessed)
2700:           strNewFilePath = mMain.GetFinalPdfOutputFile(strNewFilePath)
                'Parent file here is the final result
2710:           mSettings.PDFParameters.ParentPDFPath = strNewFilePath
2720:           strWinXPSubfolderFileName = mFileHandling.GetWindowsTempEpoSubFolder()

2730:           For Each strPrevFilePath In mSettings.PDFParameters.dicFiles.Keys
2740:               isZipMsgEml = False

2760:               strNewFilePath = fncClearEndSlash(strWinXPSubfolderFileName) & "\" & mFileHandling.fncGetFileName(strPrevFilePath) & ".pdf.tmp"
2770:               File = mSettings.PDFParameters.dicFiles.Item(strPrevFilePath) 'Important, this session is set first here and it is used in many cases
2780:               If Not File Is Nothing Then
2790:                   If mWordAutomation.IsMsgFile(strPrevFilePath) Or mWordAutomation.IsEmlFile(strPrevFilePath) Then
2810:                       isZipMsgEml = True
2820:                   End If
2830:                   If mWordAutomation.IsZipFile(strPrevFilePath) Then
2840:                       isZipMsgEml = True
2850:                   End If

2860:                   File.OutputFile = strNewFilePath

2870:                   If isZipMsgEml Then
2880:                       File.AttachmentsFolder = ExtractFilesFromZIP(strPrevFilePath, mSettings.PDFParameters.PDFExportMode, mGlobal.enPDFExportMode.None, False, "")
2920:                   End If
2930:               End If
2940:           Next
2950:           strDefaultOutputFolder = strFolderPath

2960:       ElseIf optMultipleOnePDFCustomFolder.Checked Then
2970:           mSettings.ActionType = mSettings.enActionType.Merge
2980:           mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.MergeAll

2990:           SFD.Filter = "PDF files (*.pdf)|*.pdf"
3000:           SFD.FileName = "MergedDocuments.pdf"
3010:           If SFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
3020:               strNewFilePath = SFD.FileName
3030:               strFolderPath = mFileHandling.fncGetFolderPath(strNewFilePath)
3040:               strFileNameOnly = mFileHandling.GetFileNameWithoutExtension(strNewFilePath)
3050:               strNewFilePath = fncClearEndSlash(strFolderPath) & "\" & mFileHandling.EnsureOnePDFFileName(strFileNameOnly, 0)
3060:               strNewFilePath = mMain.GetFinalPdfOutputFile(strNewFilePath)
                    'Parent file here is the main result
3070:               mSettings.PDFParameters.ParentPDFPath = strNewFilePath
3080:               strWinXPSubfolderFileName = mFileHandling.GetWindowsTempEpoSubFolder()

3090:               For Each strPrevFilePath In mSettings.PDFParameters.dicFiles.Keys
3100:                   isZipMsgEml = False

3120:                   strNewFilePath = fncClearEndSlash(strWinXPSubfolderFileName) & "\" & mFileHandling.fncGetFileName(strPrevFilePath) & ".pdf.tmp"
3130:                   File = mSettings.PDFParameters.dicFiles.Item(strPrevFilePath) 'Important, this session is set first here and it is used in many cases
3140:                   If Not File Is Nothing Then
3150:                       If mWordAutomation.IsMsgFile(strPrevFilePath) Or mWordAutomation.IsEmlFile(strPrevFilePath) Then
3170:                           isZipMsgEml = True
3180:                       End If
3190:                       If mWordAutomation.IsZipFile(strPrevFilePath) Then
3200:                           isZipMsgEml = True
3210:                       End If

3220:                       File.OutputFile = strNewFilePath

3230:                       If isZipMsgEml Then
3240:                           File.AttachmentsFolder = ExtractFilesFromZIP(strPrevFilePath, mSettings.PDFParameters.PDFExportMode, mGlobal.enPDFExportMode.None, False, "")
3280:                       End If
3290:                   End If
3300:               Next
3310:               strDefaultOutputFolder = strFolderPath
3320:           Else
3330:               blnSuccess = False
3340:               strDefaultOutputFolder = ""
3350:           End If

3360:       ElseIf optMultipleOnePDFEmailAttachment.Checked Then
3370:           mSettings.ActionType = mSettings.enActionType.Merge
3380:           mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.MergeAll
3390:           mSettings.PDFParameters.AttachToEmail = True

3400:           strFolderPath = mFileHandling.GetWindowsTempEpoSubFolder()
3410:           strNewFilePath = fncClearEndSlash(strFolderPath) & "\" & mFileHandling.EnsureOnePDFFileName(tbOnePDFName.Text, intFilesProcessed)
3420:           strNewFilePath = mMain.GetFinalPdfOutputFile(strNewFilePath)
                'Parent file here is the final result
3430:           mSettings.PDFParameters.ParentPDFPath = strNewFilePath

3440:           For Each strPrevFilePath In mSettings.PDFParameters.dicFiles.Keys
3450:               isZipMsgEml = False

3470:               strNewFilePath = fncClearEndSlash(strFolderPath) & "\" & mFileHandling.fncGetFileName(strPrevFilePath) & ".pdf.tmp"
3480:               File = mSettings.PDFParameters.dicFiles.Item(strPrevFilePath) 'Important, this session is set first here and it is used in many cases
3490:               If Not File Is Nothing Then
3500:                   If mWordAutomation.IsMsgFile(strPrevFilePath) Or mWordAutomation.IsEmlFile(strPrevFilePath) Then
3520:                       isZipMsgEml = True
3530:                   End If
3540:                   If mWordAutomation.IsZipFile(strPrevFilePath) Then
3550:                       isZipMsgEml = True
3560:                   End If

3570:                   File.OutputFile = strNewFilePath

3580:                   If isZipMsgEml Then
3590:                       File.AttachmentsFolder = ExtractFilesFromZIP(strPrevFilePath, mSettings.PDFParameters.PDFExportMode, mGlobal.enPDFExportMode.None, False, "")
3630:                   End If
3640:               End If
3650:           Next
3660:           strDefaultOutputFolder = ""

3670:       End If
3680:   End If

3690:   mSettings.PDFParameters.blnContinue = True

3700:   If blnSuccess Then
3710:       If chkShowOutput.Visible = True And chkShowOutput.Checked = True Then
                'Important, the parent always has to be updated AFTER the file customization part
3720:           If Not strDefaultOutputFolder = "" Then
3730:               mSettings.PDFParameters.OutputFolderPath = strDefaultOutputFolder
3740:           End If
3750:       End If
3760:       Me.DialogResult = System.Windows.Forms.DialogResult.OK
3770:   Else
3780:       Exit Sub
3790:   End If

3800:   Me.Hide()
3810:   Exit Sub
' Any runtime error in the handler jumps here through the On Error GoTo at the top. Erl gives the
' most recent numeric line label reached, so the numbered labels are what locate the failure. An
' unlabelled statement reports the label before it. After the error is passed on, the Sub ends
' without hiding the form. DialogResult also stays unset unless it was assigned before the failing
' statement.
ErrorHandler:
3820:   subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmShellOptions.cmdSave_Click")

    End Sub

End Class
