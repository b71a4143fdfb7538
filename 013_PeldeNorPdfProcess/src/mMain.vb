Imports System.IO
Imports PeldeNor.PdfHelper


Partial Public Module mMain

    ''' <summary>
    ''' Progress window shown modally only on the advanced-save path, after the options dialog
    ''' returns OK and PDFParameters.blnContinue is True.
    ''' </summary>
    Dim fProgress As frmProgress
    ''' <summary>
    ''' Checked once per command-line argument in Main's collection loop; once True, the loop stops
    ''' before the next argument, so only the files gathered so far stay in dicFiles.
    ''' </summary>
    Public blnCancelProcessing As Boolean = False
    ''' <summary>
    ''' True when exactly one distinct path ended up in dicFiles after the loop; the same path given
    ''' twice counts once because the dictionary is keyed by source path and duplicates are not
    ''' added.
    ''' </summary>
    Public blnSingleFileMode As Boolean
    ''' <summary>
    ''' Set only in single-file mode, from IsZipFile on that file; when True the multi-page TIFF
    ''' check is skipped.
    ''' </summary>
    Public blnZipFile As Boolean
    ''' <summary>
    ''' True when at least one folder argument was found and no file argument passed the support
    ''' checks, so every input came from folder scans.
    ''' </summary>
    Public blnFolderModeOnly As Boolean
    ''' <summary>
    ''' Set True only when the command line is empty, the same case that selects the advanced-save
    ''' action.
    ''' </summary>
    Public blnEmptyCommand As Boolean = False
    ''' <summary>
    ''' Replaced by a fresh instance just before Main's argument loop and closed and set to Nothing
    ''' right after it, so once the loop ends this field no longer refers to a form.
    ''' </summary>
    Public fProcessingDialog As fOutlookAlert = New fOutlookAlert()
    ''' <summary>
    ''' Holds the name, not the full path, of a folder argument; with several folders it ends as the
    ''' last one scanned.
    ''' </summary>
    Public strRootFolderName As String
    ''' <summary>
    ''' True only when the single input file is a TIFF that IsTIFFMultiPage reports as multi-page;
    ''' it stays unset for ZIP files and multi-file runs.
    ''' </summary>
    Public blnMultiPagesTiffFileGlobal As Boolean
    ''' <summary>
    ''' Passed to IsTIFFMultiPage together with the single TIFF file; keeps its initial 0 when no
    ''' single TIFF input was found.
    ''' </summary>
    Public intMultiPagesCount As Integer = 0
    Public ProcessedPDFFiles As String = ""
    ''' <summary>
    ''' Filled from IsPdfAutomationProcessRunning for every command other than empty or Settings,
    ''' before any combine, append or email choice is made.
    ''' </summary>
    Public IsPdfAutomationAppRunning As Boolean = False

    ''' <summary>
    ''' For file processing the command line holds the executable at index 0, input paths next and
    ''' the action code last; for example app.exe a.docx Reports 7 converts "7" to enActionType,
    ''' then the loop visits indexes 1 to 3, treating a.docx as a file, scanning Reports as a folder
    ''' and skipping "7" unless it names an existing file or folder. An empty command selects
    ''' advanced save and the exact word Settings opens the settings form. Cancelling the combine or
    ''' append dialog, or choosing the license or about action, returns early without subEndProcess
    ''' or subEnd.
    ''' </summary>
    Public Sub Main()
10:     On Error GoTo ErrHandler

20:     Application.EnableVisualStyles()
        ' Licences for SelectPdf and each GemBox component are set before any worker creates their
        ' objects. The variant is then the first of the Converter, Editor and Studio plugin DLLs
        ' found beside the assembly, checked in that order, and it fixes title, code, manual and
        ' toolbar name; settings are read next, and a nonzero intShowClassicMenuInWin11 creates
        ' the per-user registry key with an empty default value only when it is missing.
        SelectPdf.GlobalProperties.LicenseKey = "YOUR_SELECTPDF_LICENSE_KEY"
30:     GemBox.Pdf.ComponentInfo.SetLicense("YOUR_GEMBOX_LICENSE_KEY")
40:     GemBox.Email.ComponentInfo.SetLicense("YOUR_GEMBOX_LICENSE_KEY")
50:     GemBox.Document.ComponentInfo.SetLicense("YOUR_GEMBOX_LICENSE_KEY")
60:     GemBox.Spreadsheet.SpreadsheetInfo.SetLicense("YOUR_GEMBOX_LICENSE_KEY")
70:     GemBox.Presentation.ComponentInfo.SetLicense("YOUR_GEMBOX_LICENSE_KEY")

80:     Dim strFileToProcess As String = ""
90:     Dim strOptionCommand As String = ""
100:    Dim strTempFolder As String = ""
110:
120:    mSettings.PDFParameters.dicFiles = New Collections.Generic.Dictionary(Of String, mSettings.cFileInfo)

130:    mSettings.PDFParameters.PDFWatermark = New cWatermark

140:    mSettings.PDFParameters.PDFSecurity = New cSecurity

150:    mSettings.PDFParameters.PDFBates = New cBate

        'Initialization
160:    InitializeLanguagePhrases()
170:    strOptionCommand = Command()

        'Get application type from local executable folder
180:    Dim strAppPath As String = fncClearEndSlash(Path.GetDirectoryName(System.Reflection.Assembly.GetAssembly(My.Application.GetType()).Location))

190:    Dim strPdfConverterPlugin As String = ""
200:    Dim strPdfEditorPlugin As String = ""
210:    Dim strPdfStudioPlugin As String = ""

220:    strPdfConverterPlugin = strAppPath & "\PeldeNor.PdfConverterPlugin.dll"
230:    strPdfEditorPlugin = strAppPath & "\PeldeNor.PdfEditorPlugin.dll"
240:    strPdfStudioPlugin = strAppPath & "\PeldeNor.PdfStudioPlugin.dll"

250:    If My.Computer.FileSystem.FileExists(strPdfConverterPlugin) Then
260:        iAppType = AppType.Converter
270:    ElseIf My.Computer.FileSystem.FileExists(strPdfEditorPlugin) Then
280:        iAppType = AppType.Editor
290:    ElseIf My.Computer.FileSystem.FileExists(strPdfStudioPlugin) Then
300:        iAppType = AppType.Studio
310:    End If

320:    If iAppType = AppType.Converter Then
330:        APP_TITLE = "PeldeNor PDF Converter"
340:        APP_CODE = "FPW"
350:        HELPCHM = "PDFConverterManual.pdf"
360:        TOOLBARNAME = "PeldeNor PDF Converter"

370:    ElseIf iAppType = AppType.Editor Then
380:        APP_TITLE = "PeldeNor PDF Editor"
390:        APP_CODE = "APEW"
400:        HELPCHM = "PDFEditorManual.pdf"
410:        TOOLBARNAME = "PeldeNor PDF Editor"

420:    ElseIf iAppType = AppType.Studio Then
430:        APP_TITLE = "PeldeNor PDF Studio"
440:        APP_CODE = "APSW"
450:        HELPCHM = "PDFStudioManual.pdf"
460:        TOOLBARNAME = "PeldeNor PDF Studio"

470:    End If

480:    objGlobalSettings = New cSettings
490:    objGlobalSettings.ReadSettings()
500:    If objGlobalSettings.intShowClassicMenuInWin11 <> 0 Then
510:        If Not RegistryKeyExists(Microsoft.Win32.RegistryHive.CurrentUser, "SOFTWARE\CLASSES\CLSID\{86ca1aa0-34aa-4e8b-a509-50c905bae2a2}\InprocServer32") Then
520:            WriteToRegistry(Microsoft.Win32.RegistryHive.CurrentUser, "SOFTWARE\CLASSES\CLSID\{86ca1aa0-34aa-4e8b-a509-50c905bae2a2}\InprocServer32", "", "")
530:        End If
540:    End If

        'Depending on the commandline command
550:    If strOptionCommand = "" Then
560:        blnEmptyCommand = True
570:        mSettings.ActionType = mSettings.enActionType.PdfSaveAdvanced
580:    ElseIf strOptionCommand = "Settings" Then
590:        mSettings.ActionType = mSettings.enActionType.PdfSettings
600:    Else
            'Process supported files send from Windows Shell explorer, send-to and command line

610:        Dim strFilesToProcess() As String = Environment.GetCommandLineArgs()

620:        mSettings.ActionType = CType(strFilesToProcess(strFilesToProcess.Length - 1), mSettings.enActionType)

630:        IsPdfAutomationAppRunning = IsPdfAutomationProcessRunning()
640:
650:        Dim intFilesProcessed As Integer = 0
660:        Dim blnHasFolderOnly As Boolean = False
670:        Dim intIndex As Integer
680:        Dim fi As mSettings.cFileInfo
690:        Dim diFolder As DirectoryInfo
700:        Dim blnIsSupported As Boolean = False
710:        Dim blnIsBanned As Boolean = False
720:
730:
740:
750:        Dim strParentPDFPath As String = ""
760:
770:        Dim strEmailFolder As String = ""
780:
790:
800:        If mSettings.ActionType = mSettings.enActionType.PdfCombine Then

810:            Dim fCombineAll As New fCombineAll

820:            If fCombineAll.ShowDialog() <> DialogResult.OK Then Exit Sub
830:            If fCombineAll.optEmbed.Checked Then
840:                mSettings.PDFParameters.PDFExportMode = enPDFExportMode.Portfolio
850:            Else
860:                mSettings.PDFParameters.blnChoosePages = fCombineAll.chkChoosePages.Checked
870:                mSettings.PDFParameters.PDFExportMode = enPDFExportMode.MergeAll
880:                strTempFolder = GetWindowsTempEpoSubFolder()
890:            End If

900:            fCombineAll = Nothing

910:        ElseIf mSettings.ActionType = mSettings.enActionType.PdfAppend Then

920:            Dim fAppend As New frmAppend

930:            If fAppend.ShowDialog() <> DialogResult.OK Then Exit Sub
940:            If fAppend.optAttachments.Checked Then
950:                mSettings.PDFParameters.PDFExportMode = enPDFExportMode.Portfolio
960:            Else
970:                mSettings.PDFParameters.PDFExportMode = enPDFExportMode.MergeAll
980:                strTempFolder = GetWindowsTempEpoSubFolder()
990:            End If

1000:           fAppend = Nothing

1010:       ElseIf mSettings.ActionType = mSettings.enActionType.PdfQuick Or mSettings.ActionType = mSettings.enActionType.PdfAutomation Then
1020:           mSettings.PDFParameters.PDFExportMode = enPDFExportMode.IndividualPDF

1030:       ElseIf mSettings.ActionType = mSettings.enActionType.PdfEmail Then
1040:           If objGlobalSettings.intEmailChoice = 0 Then
1050:               mSettings.PDFParameters.PDFExportMode = enPDFExportMode.IndividualPDF
1060:               mSettings.PDFParameters.AttachToEmail = True
1070:               strEmailFolder = GetWindowsTempEpoSubFolder()
1080:               mSettings.PDFParameters.ParentPDFPath = strEmailFolder
1090:           ElseIf objGlobalSettings.intEmailChoice = 1 Then
1100:               mSettings.PDFParameters.PDFExportMode = enPDFExportMode.MergeAll
1110:               mSettings.PDFParameters.AttachToEmail = True
1120:               strEmailFolder = GetWindowsTempEpoSubFolder()
1130:               strParentPDFPath = fncClearEndSlash(strEmailFolder) & "\" & objGlobalSettings.EmailOnePDFName & ".pdf.tmp"
1140:               mSettings.PDFParameters.ParentPDFPath = strParentPDFPath
1150:           Else
1160:               mSettings.PDFParameters.PDFExportMode = enPDFExportMode.Portfolio
1170:               mSettings.PDFParameters.AttachToEmail = True
1180:               strEmailFolder = GetWindowsTempEpoSubFolder()
1190:               strParentPDFPath = fncClearEndSlash(strEmailFolder) & "\" & objGlobalSettings.EmailPortfolioName & ".pdf.tmp"
1200:               mSettings.PDFParameters.ParentPDFPath = strParentPDFPath
1210:           End If

1220:       ElseIf mSettings.ActionType = mSettings.enActionType.LicenseMode Then
1230:           ShowLicenseForm()
1240:           Exit Sub

1250:       ElseIf mSettings.ActionType = mSettings.enActionType.AboutMode Then
1260:           ShowAboutForm()
1270:           Exit Sub
1280:       End If

            '*********************************************************************
            '*** LOOP THROUGH LIST OF FILES LAUNCHED VIA WINDOWS EXPLORER
            '*********************************************************************

1290:       Dim intTotalFiles As Integer = strFilesToProcess.Length - 1

1300:       fProcessingDialog = New fOutlookAlert()
1310:       fProcessingDialog.Show()

1320:       For intIndex = 1 To strFilesToProcess.Length - 1
                ' Lets the processing dialog paint and take a click on its Cancel.
1325:           Application.DoEvents()
1330:           If blnCancelProcessing Then Exit For
1340:           strFileToProcess = strFilesToProcess(intIndex)

1350:           If My.Computer.FileSystem.DirectoryExists(strFileToProcess) Then

1360:               diFolder = My.Computer.FileSystem.GetDirectoryInfo(strFileToProcess)

1370:               If diFolder IsNot Nothing Then
1380:                   blnHasFolderOnly = True
1390:                   strRootFolderName = diFolder.Name

1400:                   ScanFolderForFiles(diFolder, strTempFolder, "")

1410:               End If

1420:               diFolder = Nothing

1430:           ElseIf My.Computer.FileSystem.FileExists(strFileToProcess) Then

1440:               blnIsBanned = IsBannedFileExtension(strFileToProcess)

1450:               If Not blnIsBanned Then

1460:                   blnIsSupported = IsPortFolioOutput()
1470:                   If Not blnIsSupported Then
1480:                       blnIsSupported = IsFileExtensionSupported(strFileToProcess)
1490:                   End If

1500:                   If blnIsSupported Then

1510:                       intFilesProcessed += 1
1520:                       blnHasFolderOnly = False
1530:                       fi = New mSettings.cFileInfo
1540:                       fi.SourceFile = strFileToProcess
1550:                       fi.SourceFolder = fncClearEndSlash(fncGetFolderPath(strFileToProcess))

1560:                       If mSettings.ActionType <> mSettings.enActionType.PdfAutomation Then
1570:                           InitDirectoryFile(strFileToProcess, fi, strTempFolder, "")
1580:                       End If

1590:                       If Not mSettings.PDFParameters.dicFiles.ContainsKey(fi.SourceFile) Then
1600:                           mSettings.PDFParameters.dicFiles.Add(fi.SourceFile, fi)
1610:                       End If
1620:                   End If

1630:               End If
1640:           End If
1650:       Next intIndex

1660:       fProcessingDialog.Close()
1670:       fProcessingDialog = Nothing

1680:       If blnHasFolderOnly And intFilesProcessed = 0 Then
1690:           blnFolderModeOnly = True
1700:       End If

1710:       If mSettings.PDFParameters.dicFiles.Count = 1 Then
1720:           blnSingleFileMode = True
1730:           strFileToProcess = mSettings.PDFParameters.dicFiles.First.Key
1740:           blnZipFile = IsZipFile(strFileToProcess)

1750:           If blnZipFile = False Then
1760:               If IsTiffFile(strFileToProcess) Then
1770:                   blnMultiPagesTiffFileGlobal = IsTIFFMultiPage(strFileToProcess, intMultiPagesCount)
1780:               End If
1790:           End If
1800:       End If

1810:   End If

1820:   If mSettings.ActionType = mSettings.enActionType.PdfQuick Then
1830:       subGetLicense(True)

1840:       If blnEval Then
1850:           QuickPDF()
1860:       End If
1870:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfSaveAdvanced Then
1880:       subGetLicense(False)

1890:       Dim frmShell As New frmShellOptions

1900:       If frmShell.ShowDialog() = DialogResult.OK Then
1910:           If mSettings.PDFParameters.blnContinue Then
1920:               fProgress = New frmProgress
1930:               fProgress.ShowDialog()
1940:           End If
1950:       End If

1960:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfAppend Then
1970:       subGetLicense(True)

1980:       If blnEval Then
1990:           AppendToExistingPDF()
2000:       End If
2010:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfEmail Then
2020:       subGetLicense(True)

2030:       If blnEval Then
2040:           EmailPDF()
2050:       End If

2060:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfCombine Then
2070:       subGetLicense(True)

2080:       If blnEval Then
2090:           QuickCombinePDF()
2100:       End If
2110:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfSettings Then
2120:       subGetLicense(False)
2130:       If iAppType = AppType.Editor Then
2140:           Dim frmSettings As New PeldeNor.PdfHelper.frmSettingsEditor()
2150:           frmSettings.ShowDialog()
2160:       Else
2170:           Dim frmSettings As New PeldeNor.PdfHelper.frmSettings()
2180:           frmSettings.ShowDialog()
2190:       End If

2200:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfAutomation Then
2210:       AutoPDF()
2220:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfPrint Then
2230:       PrintPdfFile(strFileToProcess)
2240:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfSplit Then
2250:       OpenSplitPdf(strFileToProcess)
2260:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfOrganize Then
2270:       OpenOrganizePdf(strFileToProcess)
2280:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfEmbed Then
2290:       OpenEmbedPdf(strFileToProcess)
2300:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfMerge Then
2310:       OpenMergePdfs(strFileToProcess)
2320:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfToDocx Then
2330:       OpenSavePdfToDocx(strFileToProcess)
2340:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfExtractImages Then
2350:       OpenExtractImagesFromPdf(strFileToProcess)
2360:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfWatermark Then
2370:       OpenWatermarkPdf(strFileToProcess)
2380:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfLock Then
2390:       OpenProtectPdf(strFileToProcess)
2400:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfSign Then
2410:       OpenSignPdf(strFileToProcess)
2420:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfUnlock Then
2430:       OpenUnlockPdf(strFileToProcess)
2440:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfNumbering Then
2450:       OpenInsertPageNumberToPdf(strFileToProcess)
2460:   ElseIf mSettings.ActionType = mSettings.enActionType.PdfInsertBates Then
2470:       OpenInsertBatesToPdf(strFileToProcess)
2480:   ElseIf mSettings.ActionType = mSettings.enActionType.PDFtoImage Then
2490:       OpenPdfToImage(strFileToProcess)
2500:   ElseIf mSettings.ActionType = mSettings.enActionType.PDFtoText Then
2510:       OpenPdfToText(strFileToProcess)
2520:   ElseIf mSettings.ActionType = mSettings.enActionType.Ocr Then
2530:       OcrToPdfWord(strFileToProcess)
2540:
2550:
2560:   End If

2570:   subEndProcess()
2580:   subEnd()
2590:   Exit Sub

' Any runtime error in Main lands here; Erl identifies the failing statement for the report, and
' Main then ends without calling subEndProcess or subEnd.
ErrHandler:
2600:   subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.Initialize")
    End Sub

    ''' <summary>
    ''' OCR runs only when subGetLicense(True) leaves blnEval True, the same gate Main uses for the
    ''' quick, append, email and combine actions, whereas advanced save and settings call
    ''' subGetLicense(False) and go on regardless of blnEval.
    ''' </summary>
    Private Sub OcrToPdfWord(PdfOrImageFile As String)
10:     On Error GoTo ErrHandler

20:     subGetLicense(True)

30:     If Not blnEval Then Exit Sub

40:     Dim f As frmOCR = New frmOCR()
50:     f.SourceFile = PdfOrImageFile
60:     f.ShowDialog()

70:     Exit Sub

' The error is reported under this helper's own context name, and the helper then returns
' normally, so Main still reaches subEndProcess and subEnd.
ErrHandler:
80:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.OcrToPdfWord")

    End Sub

    ''' <summary>
    ''' Printing has no licence check; the dialog is shown only when OpenPdfFile returns True, and
    ''' the form is closed and released either way.
    ''' </summary>
    Private Sub PrintPdfFile(PdfFile As String)
10:     On Error GoTo ErrHandler

20:     Dim f As New frmPrint

30:     If f.OpenPdfFile(PdfFile) Then
40:         f.ShowDialog()
60:     End If

50:     f.Close()
70:     f = Nothing

80:     Exit Sub

' Reported under this helper's name; control then returns to Main, which carries on to its closing
' calls.
ErrHandler:
90:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.PrintPdfFile")

    End Sub

    ''' <summary>
    ''' Uses the same licence gate as OCR, then the open-before-show pattern of PrintPdfFile; when
    ''' exactly one file was collected, the path passed in is that file.
    ''' </summary>
    Private Sub OpenPdfToImage(pdfParentFile As String)
10:     On Error GoTo ErrHandler
20:     subGetLicense(True)

30:     If Not blnEval Then Exit Sub

40:     Dim f As New frmPdfToImage

50:     If f.OpenPdfFile(pdfParentFile) Then
60:         f.ShowDialog()
70:     End If

80:     f.Close()
90:     f = Nothing

100:    Exit Sub

' Reported under this helper's name, after which Main continues to subEndProcess and subEnd.
ErrHandler:
110:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.OpenPdfToImage")

    End Sub

    ''' <summary>
    ''' Same licence gate and open-before-show pattern as the image export, with a text form; a
    ''' False from OpenPdfFile skips the dialog but still closes the form.
    ''' </summary>
    Private Sub OpenPdfToText(pdfParentFile As String)
10:     On Error GoTo ErrHandler
20:     subGetLicense(True)

30:     If Not blnEval Then Exit Sub

40:     Dim f As New frmPdfToText

50:     If f.OpenPdfFile(pdfParentFile) Then
60:         f.ShowDialog()
70:     End If

80:     f.Close()
90:     f = Nothing

100:    Exit Sub

' Reported under this helper's name, after which Main continues to its closing calls.
ErrHandler:
110:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.OpenPdfToText")

    End Sub
End Module
