' Converts files and email attachments to PDF, and PDFs to DOCX or text. It uses GemBox Document,
' Spreadsheet and Presentation, GemBox.Pdf and SelectPdf, and reads its options from
' objGlobalSettings and PDFParameters. The three GemBox converters follow the same path. Each one
' settles the output path, picks load options by extension, and retries without options if the
' load fails. It then applies page and header settings and saves with options built from
' GemBoxPdfConformanceLevel and GemBoxPdfImageDpi. When loading fails or the save reports
' OutOfMemoryException, it hands off to Office automation. Zip attachments are saved and
' extracted, and each supported entry goes through FileToPDF before being merged or returned.
' Errors go to subGlobalErrorHandler, so a failed call returns its default value: empty, Nothing
' or False.
Imports System.Drawing.Imaging
Imports System.IO.Compression.ZipFile
Imports GemBox.Document
Imports PeldeNor.PdfHelper.mCommon
Imports PeldeNor.PdfHelper.mErrorHandling
Imports PeldeNor.PdfHelper.mExcelAutomation
Imports PeldeNor.PdfHelper.mFileExtension
Imports PeldeNor.PdfHelper.mFileHandling
Imports PeldeNor.PdfHelper.mGlobal
Imports PeldeNor.PdfHelper.mOutlookCode
Imports PeldeNor.PdfHelper.mPowerPointAutomation
Imports PeldeNor.PdfHelper.mSettings
Imports PeldeNor.PdfHelper.mStringHandling
Imports PeldeNor.PdfHelper.mWordAutomation

Public Module mPdfConversion

#Region "TIFF Handling"

    Private Function GetAllPagesFromTiFF(ByVal file As String, Optional ByRef TempFolder As String = "") As List(Of String)
REM ==========================================================================================================
REM  PURPOSE:    To extract all tiff pages as indivudual PNG files
REM  INPUT:      TIFF file
REM              TempFolder Temporary Working Directory is for the caller to delete after the extraction
REM  RETURNS:    List of PNG files
REM  SIGNATURE:  MAS 4.6
REM ==========================================================================================================
        On Error GoTo L1

        ' Filled as each page is written, so the error path knows exactly which PNGs to remove.
        Dim listFiles As New List(Of String)
        ' The stream keeps the source file open until Dispose, so the TIFF cannot be deleted
        ' or moved while this runs.
        Dim objTiffStream As IO.Stream = IO.File.OpenRead(file)
        ' A bitmap from FromStream needs its stream for its whole lifetime, which is why both are
        ' disposed together only after every frame has been saved.
        Dim objTiffImg As System.Drawing.Bitmap = Drawing.Bitmap.FromStream(objTiffStream)
        ' Counts frames along the Page dimension; a single-page TIFF gives 1, so the loop still
        ' runs once.
        Dim intPageCount As Integer = objTiffImg.GetFrameCount(Drawing.Imaging.FrameDimension.Page)
        Dim strOuputName As String = ""
        Dim strAttachmentName As String = GetFileNameWithoutExtension(file)
        Dim strOutputTempFolder As String = GetWindowsTempEpoSubFolder()
        ' Frames are zero-based and the index is appended to the base name: scan.tif with three
        ' pages gives scan0.png, scan1.png and scan2.png in the temp subfolder.
        For i = 0 To intPageCount - 1
            ' SelectActiveFrame decides which page the next Save writes, so it must precede each
            ' Save.
            objTiffImg.SelectActiveFrame(Drawing.Imaging.FrameDimension.Page, i)
            strOuputName = fncClearEndSlash(strOutputTempFolder) & "\" & strAttachmentName & i & ".png"
            ' The path may be shortened by GetTruncatedFullFilePath; the shortened path is the one
            ' saved and recorded in the list.
            strOuputName = GetTruncatedFullFilePath(strOuputName)
            ' Using closes each PNG before the next frame, so every listed file is complete when
            ' ImagesToPDF opens it.
            Using objPageStream As IO.Stream = IO.File.Create(strOuputName)
                objTiffImg.Save(objPageStream, ImageFormat.Png)
            End Using
            listFiles.Add(strOuputName)
        Next

        ' From here errors are ignored, so a cleanup failure cannot send a finished extraction to
        ' the error path.
        On Error Resume Next
        objTiffImg.Dispose()
        objTiffStream.Dispose()
        objTiffImg = Nothing

        ' Set only after every page is written; ConvertMultipageTifftoPdf deletes this folder once
        ' the PDF is built.
        TempFolder = strOutputTempFolder
        Return listFiles
        Exit Function
L1:
        ' On error the function returns Nothing and TempFolder keeps its prior value. The PNGs
        ' already written are deleted, so a failed run leaves no page files.
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPdfConversion.GetAllPagesFromTiFF")
        If Not objTiffImg Is Nothing Then objTiffImg.Dispose()
        If Not objTiffStream Is Nothing Then objTiffStream.Dispose()
        For Each strPngFile As String In listFiles
            SafeFileDelete(strPngFile)
        Next
    End Function

#End Region

#Region "MAS PDF CONVERSION"

    ''' <summary>
    ''' Maps the stored DPI choice index to a pixel density, used as ImageDpi by the document,
    ''' spreadsheet and presentation converters here.
    ''' </summary>
    Public Function GemBoxPdfImageDpi() As Integer
        REM ==========================================================================================================
        REM   PURPOSE:    To get the image DPI for the GemBox Pdf conversion
        REM   RETURNS:    Integer : Image DPI (0 when not enabled)
        REM
        REM  SIGNATURE:  CT 3.16
        REM =========================================================================================================
        On Error GoTo L1

        GemBoxPdfImageDpi = 0

        ' Any non-zero setting counts as enabled. An index outside the four known values leaves
        ' the result at 0, the same as a disabled setting.
        If objGlobalSettings.intEnableImageDpi Then
            ' Example: a stored index of 2 is enuImage220Dpi and yields 220.
            Select Case objGlobalSettings.intImageDPI
                Case enuImageDpi.enuImage96Dpi
                    GemBoxPdfImageDpi = 96
                Case enuImageDpi.enuImage150Dpi
                    GemBoxPdfImageDpi = 150
                Case enuImageDpi.enuImage220Dpi
                    GemBoxPdfImageDpi = 220
                Case enuImageDpi.enuImage330Dpi
                    GemBoxPdfImageDpi = 330
            End Select

        End If


        Exit Function
L1:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPdfConversion.GemBoxPdfImageDpi")
    End Function
    ''' <summary>
    ''' Builds a flag set by OR-ing in one PdfPermissions value for each right that
    ''' PDFParameters.PDFSecurity allows; rights not allowed are simply left out.
    ''' </summary>
    Public Function GemBoxPermission() As PdfPermissions
REM =========================================================================================================
REM   PURPOSE:    Get Permissions for GemBox Pdf File
REM
REM  SIGNATURE:   CT 3.16 (Security)
REM =========================================================================================================
        On Error GoTo L0


        ' This first test assigns rather than ORs; the result otherwise starts at the enum's zero
        ' value, so later lines build on either base. With only copy and print allowed, the result
        ' is Copy Or Print.
        If PDFParameters.PDFSecurity.blnAllowAssembly Then GemBoxPermission = PdfPermissions.EnableAssemblyUse
        If PDFParameters.PDFSecurity.blnAllowCopy Then GemBoxPermission = GemBoxPermission Or PdfPermissions.Copy
        If PDFParameters.PDFSecurity.blnAllowAnnotation Then GemBoxPermission = GemBoxPermission Or PdfPermissions.Annotate
        If PDFParameters.PDFSecurity.blnAllowChanges Then GemBoxPermission = GemBoxPermission Or PdfPermissions.Modify
        If PDFParameters.PDFSecurity.blnAllowPrinting Then GemBoxPermission = GemBoxPermission Or PdfPermissions.Print
        If PDFParameters.PDFSecurity.blnAllowQualityPrint Then GemBoxPermission = GemBoxPermission Or PdfPermissions.PrintHighQuality
        If PDFParameters.PDFSecurity.blnAllowAccessibility Then GemBoxPermission = GemBoxPermission Or PdfPermissions.Accessibility

        Exit Function
' On error the function returns the flags accumulated before the failing line.
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPdfConversion.GemBoxPermission")
    End Function

    ''' <summary>
    ''' Translates the stored conformance setting into GemBox's PdfConformanceLevel by matching enum
    ''' members, because the stored numbering does not follow PDF/A part order.
    ''' </summary>
    Public Function GemBoxPdfConformanceLevel() As PdfConformanceLevel
REM ===========================================================================
REM  PURPOSE:    To decide the pdfconformance level  for gembox
REM  INPUT:      Integer: objGlobalSetting(Pdf Conformance Level)
REM  RETURNS:    PdfConformanceLevel
REM  SIGNATURE:  CT 3.16
REM =============================================================================
        On Error GoTo L0
        Dim enumPdf As PdfConformanceLevel = Nothing

        ' Example: a stored 4 is enuGembox_PDF_A1b and yields PdfA1b, while a stored 2 yields
        ' PdfA2a. Values outside 0 to 8 reach Case Else and give None.
        Select Case objGlobalSettings.intPdfConformanceLevel
            Case enuPdfConformanceLevel.enuGembox_None
                enumPdf = PdfConformanceLevel.None
            Case enuPdfConformanceLevel.enuGembox_PDF_A1a
                enumPdf = PdfConformanceLevel.PdfA1a
            Case enuPdfConformanceLevel.enuGembox_PDF_A1b
                enumPdf = PdfConformanceLevel.PdfA1b
            Case enuPdfConformanceLevel.enuGembox_PDF_A2a
                enumPdf = PdfConformanceLevel.PdfA2a
            Case enuPdfConformanceLevel.enuGembox_PDF_A2b
                enumPdf = PdfConformanceLevel.PdfA2b
            Case enuPdfConformanceLevel.enuGembox_PDF_A2u
                enumPdf = PdfConformanceLevel.PdfA2u
            Case enuPdfConformanceLevel.enuGembox_PDF_A3a
                enumPdf = PdfConformanceLevel.PdfA3a
            Case enuPdfConformanceLevel.enuGembox_PDF_A3b
                enumPdf = PdfConformanceLevel.PdfA3b
            Case enuPdfConformanceLevel.enuGembox_PDF_A3u
                enumPdf = PdfConformanceLevel.PdfA3u
            Case Else
                enumPdf = PdfConformanceLevel.None
        End Select

        Return enumPdf

        Exit Function
' On error nothing has been returned yet, so the caller gets the enum's default zero value.
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPdfConversion.GemBoxPdfConformanceLevel")
    End Function

#End Region

#Region "Email Attachment"

    ''' <summary>
    ''' Writes the attachment to a randomly named .zip and passes it to ConvertZipFileToPdf with
    ''' ZipFileName as the display name. Output names and source labels therefore use the
    ''' attachment's real name, and the ByRef outputs pass straight through.
    ''' </summary>
    Public Function ConvertZipAttachmentToPdf(oAttachment As GemBox.Email.Attachment, ByVal ZipFileName As String, ByVal strOutputFolder As String, ByVal blnParentPdfMerge As Boolean, Optional ByRef AttachmentSources As String = "", Optional ByRef strNotSupportedFiles As String = "") As String
        On Error GoTo L0

        ConvertZipAttachmentToPdf = ""

        Dim strTempDirectory As String = fncClearEndSlash(fncGetTempPath())
        Dim strDirectorySlash As String = "\"
        ' Eight random characters give each saved attachment its own temp file name, so two
        ' attachments do not write to the same path.
        Dim strRandomPrefix As String = strTempDirectory & strDirectorySlash & GenerateRandomString(8) & ".zip"

        strRandomPrefix = GetTruncatedFullFilePath(strRandomPrefix)

        'Save Zip Email Attachment
        oAttachment.Save(strRandomPrefix)

        If My.Computer.FileSystem.FileExists(strRandomPrefix) Then
            ' If the save produced no file, the result stays the empty string set above.
            ConvertZipAttachmentToPdf = ConvertZipFileToPdf(strRandomPrefix, ZipFileName, strOutputFolder, blnParentPdfMerge, AttachmentSources, strNotSupportedFiles)
        End If
        ' The temp zip is removed once conversion returns, whatever the conversion result.
        SafeFileDelete(strRandomPrefix)

        Exit Function
L0:
        ' The failure is logged and cleared, so callers get an empty string rather than an error.
        ' The log label names DocumentProcess, not this module.
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.ConvertZipAttachmentToPdf")
        Err.Clear()
    End Function

    ''' <summary>
    ''' Extracts a zip, converts its supported entries to PDF and collects banned entries
    ''' separately. blnForceParentMerge and intZIPChoice together decide three things: whether
    ''' entries are converted, where the PDFs go, and whether they are combined. The return value
    ''' and both ByRef outputs are newline-separated lists of paths or labels.
    ''' </summary>
    Public Function ConvertZipFileToPdf(sZipFile As String, ByVal zipfileName As String, ByVal OutputFolder As String, ByVal blnForceParentMerge As Boolean, Optional ByRef AttachmentSources As String = "", Optional ByRef strNotSupportedFiles As String = "") As String

        REM =========================================================================================================
        REM   PURPOSE: To convert the supported files inside a zip file to pdf files
        REM            Files that are not supported are returned or embedded in the parent pdf file
        REM
        REM   RETURN: Pdf file path(s) separated by new lines
        REM
        REM
        REM   DATE       :    By      :
        REM  09/11/2021  :  MAS 5.1 (UMS 2021)      Package Zip File into one of the pdfs
        REM  26/01/2022  :  MAS 5.1 (DR3808)        Corrupt ZIP Deleting Temp Folder before reading all the files
        REM  22/07/2022  :  MAS 5.1 (S3192)        Zip File not removed from the email
        REM =========================================================================================================

        On Error GoTo L0

        ConvertZipFileToPdf = ""

        ' Reused for each entry: first the intended PDF path, then the path FileToPDF actually
        ' wrote, or empty.
        Dim strZipExtractPath As String = ""
        Dim strPdfOutputFolder As String = ""
        Dim blnBlockedFolder As Boolean = False    'UMS 2021 Set "FileBlockInWholeAttachment" registry setting.
        ' Appended in the same branch as strOverAllParentPdf, so label n here matches PDF n there
        ' once both are split and passed to CombinePdfs.
        Dim strAttachmentSource As String = ""
        ' Newline-joined paths of every PDF produced so far; this becomes the return value.
        Dim strOverAllParentPdf As String = ""
        ' Newline-joined full paths of banned entries, still pointing inside the extraction
        ' folder.
        Dim strOverAllBlockExtension As String = ""

        'MAS 4.6 - To handle the embeding of attachment in the pdf file
        Dim strParentPdfFile As String = ""
        ' Only path separators are stripped, so the extension stays. Q3.zip has the base Q3.zip,
        ' and an entry report.docx is aimed at Q3.zip---report.docx.pdf before truncation.
        Dim strZipBaseName As String = GetZipBaseFileName(zipfileName)
        ' Entries are extracted here. The folder is removed at the end only when no banned entry
        ' still has to be reached through its path.
        Dim strExtractionTempFolderPath As String = GetWindowsTempEpoSubFolder()

        'This is to check current zip files are properly zipped and can be extracted
        ExtractToDirectory(sZipFile, strExtractionTempFolderPath)

        ' A corrupt archive throws inside ExtractToDirectory and jumps to L0, so nothing below
        ' runs and the result is empty.
        If My.Computer.FileSystem.DirectoryExists(strExtractionTempFolderPath) Then

            ' When not forced: IndividualPDF skips conversion and only gathers banned entries.
            ' MergeAll converts into a separate temp folder for combining. Any other choice
            ' converts straight into OutputFolder. When forced, entries are always converted into
            ' OutputFolder and returned to the caller.
            If blnForceParentMerge = False Then
                'MAS 4.5.4-DR3437
                If objGlobalSettings.intZIPChoice = enPDFExportMode.IndividualPDF Then
                    'Files inside zip will not be merged
                    blnBlockedFolder = False
                Else
                    blnBlockedFolder = True
                End If

                If objGlobalSettings.intZIPChoice = enPDFExportMode.MergeAll Then
                    'MAS 4.6 - This is to embed the pdf and incorporate it in an EPO File
                    strPdfOutputFolder = GetWindowsTempEpoSubFolder()
                End If

            Else
                'EmbedAttachmentInPDFFile function should be called by making parentPdfMerge = true
                'This will basically make an attachment embed in the parent PDF file
                'This will not merge PDf to parent PdfFile
                blnBlockedFolder = True
            End If

            ' AllDirectories includes nested folders. Their folder part is dropped from output
            ' names, so same-named entries in different folders produce the same intended PDF
            ' name.
            For Each tempFile As String In System.IO.Directory.GetFiles(strExtractionTempFolderPath, "*", System.IO.SearchOption.AllDirectories)

                If blnBlockedFolder Then
                    ' Entries that are neither supported nor banned join no list and are dropped
                    ' without notice.
                    If IsSupportedSourceFileFormat(tempFile) Then
                        ' A non-empty strPdfOutputFolder only happens in MergeAll, so these PDFs
                        ' are intermediates kept in temp.
                        If Not strPdfOutputFolder = "" Then

                            'MAS 4.5.4-DR3437
                            strZipExtractPath = fncClearEndSlash(strPdfOutputFolder) & "\" &
                               TruncateFileNamesWithInnerAttachmentSpace(strZipBaseName & "---" & GetZipBaseFileName(fncGetFileName(tempFile)) & ".pdf", 40)

                        Else

                            ' 40 is the length limit passed to the truncation helper for the
                            ' combined zip-and-entry name.
                            strZipExtractPath = fncClearEndSlash(OutputFolder) & "\" & TruncateFileNamesWithInnerAttachmentSpace(strZipBaseName & "---" & GetZipBaseFileName(fncGetFileName(tempFile)) & ".pdf", 40)

                        End If

                        ' FileToPDF returns the path it wrote, or empty on failure; a failed entry
                        ' joins neither the PDF list nor the source list.
                        strZipExtractPath = FileToPDF(tempFile, strZipExtractPath, True, False, "")

                        If Not strZipExtractPath = "" Then

                            ' The first item is stored without a leading newline, so Split later
                            ' yields no empty first element.
                            If strOverAllParentPdf = "" Then
                                strOverAllParentPdf = strZipExtractPath
                            Else
                                strOverAllParentPdf = strOverAllParentPdf & vbNewLine & strZipExtractPath
                            End If

                            If strAttachmentSource = "" Then
                                ' Labels pair the zip's display name with the entry's file name,
                                ' for example Attachment: Q3.zip---report.docx.
                                strAttachmentSource = "Attachment: " & zipfileName & "---" & fncGetFileName(tempFile)
                            Else
                                strAttachmentSource = strAttachmentSource & vbNewLine & "Attachment: " & zipfileName & "---" & fncGetFileName(tempFile)
                            End If
                        End If
                    ElseIf IsBannedFileFormat(tempFile) Then

                        ' Banned entries are kept by full extracted path, so they can later be
                        ' embedded or reported.
                        If strOverAllBlockExtension = "" Then
                            strOverAllBlockExtension = tempFile
                        Else
                            strOverAllBlockExtension = strOverAllBlockExtension & vbNewLine & tempFile
                        End If

                    End If
                Else
                    ' IndividualPDF mode: nothing is converted here; only banned entries are noted
                    ' for the caller.
                    If IsBannedFileFormat(tempFile) Then

                        If strOverAllBlockExtension = "" Then
                            strOverAllBlockExtension = tempFile
                        Else
                            strOverAllBlockExtension = strOverAllBlockExtension & vbNewLine & tempFile
                        End If

                    End If
                End If
            Next
        End If

        ' Combining and embedding apply only when not forced. A forced call hands the per-entry
        ' PDFs, labels and banned paths back as they are.
        If Not blnForceParentMerge Then

            If objGlobalSettings.intZIPChoice = enPDFExportMode.MergeAll Then

                ' The combined PDF goes to OutputFolder and is named after the zip, for example
                ' Q3.zip.pdf.
                strParentPdfFile = fncClearEndSlash(OutputFolder) & "\" & strZipBaseName & ".pdf"
                'MAS 4.6

                Dim strOverAllParentPdfArray() As String

                If Not strOverAllParentPdf = "" Then
                    'MAS 4.0 - To merge pdf at parent directory
                    strOverAllParentPdfArray = Split(strOverAllParentPdf, vbNewLine)

                    ' With only one converted entry no combined file is written. strParentPdfFile
                    ' then does not exist, and the embedding step below takes its Else branch.
                    If strOverAllParentPdfArray.Count > 1 Then
                        'MAS 5.1
                        mPDFMerger.CombinePdfs(False, strOverAllParentPdfArray, strOverAllParentPdfArray, Split(strAttachmentSource, vbNewLine), strParentPdfFile, False, "", "", False)
                    End If
                End If

                ' Banned entries can be embedded only into a combined file that exists; otherwise
                ' their paths go back through strNotSupportedFiles.
                If Not strOverAllBlockExtension = "" Then
                    'MAS 4.0 - file attach to embed
                    If My.Computer.FileSystem.FileExists(strParentPdfFile) Then
                        ' After embedding, the return value becomes the combined file's path
                        ' alone. Without banned entries it still lists the temp PDFs produced
                        ' above.
                        mPDFMerger.EmbedAttachmentToExistingPdfFile(strParentPdfFile, Split(strOverAllBlockExtension, vbNewLine), "", "", "", False, "")
                        'update the parent pdf
                        strOverAllParentPdf = strParentPdfFile
                    Else
                        strNotSupportedFiles = strOverAllBlockExtension
                    End If
                End If

                'MAS 4.6 - to extract files under ZIP Files Total
            ElseIf objGlobalSettings.intZIPChoice = enPDFExportMode.IndividualPDF Then

                ' In IndividualPDF mode no PDF is produced, so the result is empty and only banned
                ' paths are reported.
                strNotSupportedFiles = strOverAllBlockExtension

            End If
        Else

            ' Forced mode: the source labels and banned paths are returned alongside the PDF list.
            AttachmentSources = strAttachmentSource
            'MAS 4.6
            strNotSupportedFiles = strOverAllBlockExtension

        End If

        'Delete Zip File Folder if All File type in zip is supported
        If strOverAllBlockExtension = "" Then
            ' Kept when banned entries exist, because strNotSupportedFiles and the embedding step
            ' refer to files inside this folder.
            DeleteFolderRobust(strExtractionTempFolderPath)
        End If

        ' Return leaves before the L0 block below.
        Return strOverAllParentPdf

L0:
        ' Errors, including a corrupt archive, return an empty string. The ByRef outputs are only
        ' assigned near the end, so on most failures they keep the caller's values.
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.ConvertZipFileToPdf")
        Err.Clear()

    End Function

    ''' <summary>
    ''' Keeps the text after the last backslash or forward slash, so names in either style reduce to
    ''' a file name. a/b\c.txt gives c.txt, a name without separators comes back unchanged, and
    ''' Nothing gives an empty string.
    ''' </summary>
    Private Function GetZipBaseFileName(ByVal name As String) As String
        If name Is Nothing Then Return ""
        Dim intPos As Integer = name.LastIndexOfAny(New Char() {"\"c, "/"c})
        If intPos >= 0 Then name = name.Substring(intPos + 1)
        Return name
    End Function

#End Region

#Region "DOCUMENT CONVERSION"

    ''' <summary>
    ''' Converts in two passes. GemBox.Pdf first finds out whether a password is needed and which
    ''' one opens the file. GemBox.Document then reloads the PDF with that password and saves it as
    ''' DOCX. Returns True only when that final save raised no error.
    ''' </summary>
    Public Function SavePdfToDocx(ByVal PdfFile As String, DocxFile As String) As Boolean
        REM =========================================================================================================
        REM   PURPOSE:    To convert a Pdf file to a Word document
        REM
        REM  SIGNATURE:   MAS 4.8
        REM =========================================================================================================
        On Error GoTo L1

        SavePdfToDocx = False

        Dim objPdfDocument As GemBox.Pdf.PdfDocument = Nothing
        Dim strPdfCorrectPassword As String = ""
        'MAS 4.7
        On Error Resume Next
        ' Under the Resume Next above, errors no longer reach L1; each step is checked by its
        ' result, either Nothing or Err.Number.
        If TryPasswordProtectedPDF(objPdfDocument, PdfFile, strPdfCorrectPassword, False) Then

            If Not objPdfDocument Is Nothing Then
                ' The probe document is only needed to learn the password, so it is closed before
                ' the second load.
                objPdfDocument.Close()
                objPdfDocument = Nothing
            End If

            Dim objDocument As GemBox.Document.DocumentModel = Nothing
            Dim objLoadOptions As New GemBox.Document.PdfLoadOptions
            objLoadOptions.LoadType = GemBox.Document.PdfLoadType.Vector


            ' An empty password means the file opened without one, so none is set on the load
            ' options.
            If Not strPdfCorrectPassword = "" Then
                objLoadOptions.Password = strPdfCorrectPassword
            End If

            ' If this load fails under Resume Next, objDocument stays Nothing and the Else branch
            ' reports the file to the user.
            objDocument = GemBox.Document.DocumentModel.Load(PdfFile, objLoadOptions)

            If Not objDocument Is Nothing Then
                'Add -ing in the end for the file to upload
                DocxFile = GetFileNamePathWithoutOverwriting(DocxFile)
                ' Clearing first makes the next Err.Number reflect only the save.
                Err.Clear()
                objDocument.Save(DocxFile)
                Dim blnDocxSaved As Boolean = (Err.Number = 0)

                ReleaseCOM(objDocument, True)
                objDocument = Nothing

                SavePdfToDocx = blnDocxSaved
            Else
                DisplayMessageInfo("Error reading the PDF file : " & fncGetFileName(PdfFile))
            End If

        Else
            ' Reached when TryPasswordProtectedPDF returns False.
            DisplayMessageInfo("Error reading the PDF file : " & fncGetFileName(PdfFile))
        End If

        Exit Function
L1:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPdfConversion.SavePdfToDocx")
    End Function

    ''' <summary>
    ''' Extracts text with SelectPdf. The helper opens PdfFile with correctPassword, and on success
    ''' SavePdfAsTextHtmlFile writes the text to TxtFile; that helper's Boolean is the result.
    ''' </summary>
    Public Function SavePdfToTxt(ByVal PdfFile As String, TxtFile As String, correctPassword As String) As Boolean
REM =========================================================================================================
REM   PURPOSE: This is to Convert Pdf to text
REM   INPUT:   PdfFile
REM            TxtFile
REM            strPdfCorrectPassword Password to the file if is secured (MAS4.5-DR3296)
REM
REM   RETURN:  Function to Save Pdf to Text
REM
REM
REM  DATE         :        By      :
REM  17/08/2020   :        MAS 4.5  Protected files causing error while conversion (DR3296)
REM =========================================================================================================
        On Error GoTo L0

        SavePdfToTxt = False

        Dim objPdfDocument As SelectPdf.PdfToText = New SelectPdf.PdfToText
        Dim strPdfPassword As String = ""
        If TryPasswordProtectedPDF_SelectPdf(objPdfDocument, PdfFile, correctPassword, strPdfPassword) Then
            SavePdfToTxt = SavePdfAsTextHtmlFile(objPdfDocument, TxtFile, False)
            'MAS4.5 - DR3296
        Else
            ' On failure, the text the helper left in strPdfPassword is shown to the user.
            MsgBox(strPdfPassword)
        End If
        Exit Function
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPdfConversion.SavePdfToTxt")
    End Function

    ''' <summary>
    ''' Converts Word, text, RTF, HTML, MHTML, ODT and XML files with GemBox.Document. It applies
    ''' paper settings, margins, picture scaling and an optional file-name header. Word automation
    ''' takes over when loading fails or the save runs out of memory. Returns the PDF path if the
    ''' file exists afterwards, otherwise Nothing; the return type is undeclared, so it is Object.
    ''' </summary>
    Public Function GemBoxDocumentToPdf(ByVal docFile As String, ByVal PdfFile As String, Optional HeaderTitle As String = "")
        REM =========================================================================================================
        REM   PURPOSE: This is to Convert Document File to Pdf File
        REM   INPUT:ByVal docFile As String, ByVal pdfFile As String
        REM
        REM   RETURN: Pdf File Path
        REM
        REM  DATE         :        By      :
        REM
        REM =========================================================================================================
        On Error GoTo L28

        Dim strOutputFile As String = PdfFile

        'Wperde 677 13/6/2013 Switch to GemBox pdf converter

        'MAS 4.4
        Dim PageSize_Registry As Integer = objGlobalSettings.intPaperSize
        Dim Orientation_Registry As Integer = objGlobalSettings.intPaperOrientation

        'MAS 4.6
        strOutputFile = GetTruncatedFullFilePath(strOutputFile)
        ' The overwrite policy may change the name; callers must use the returned path, not
        ' PdfFile.
        strOutputFile = GetFileNamePathAfterOverwritePolicy(strOutputFile)
        'MAS 4.4

        Dim blnFromOutlook As Boolean = False
        Dim blnLoadOptionsByPass As Boolean = False

        'MAS 4.4
        Dim objLoadOptiom As GemBox.Document.LoadOptions = GemBox.Document.LoadOptions.DocxDefault

        Dim objDocument As GemBox.Document.DocumentModel

        ' Lower-cased so that DOCX and docx match the same case.
        Select Case LCase(GetExtensionNameWithoutDotFromFileName(docFile))
            Case "doc", "dot"
                objLoadOptiom = GemBox.Document.LoadOptions.DocDefault
                ' Word formats keep their own margins; this flag is tested in the section loop.
                blnFromOutlook = True
            Case "docx", "dotx", "dotm", "docm"
                objLoadOptiom = GemBox.Document.LoadOptions.DocxDefault
                blnFromOutlook = True
            Case "txt"
                objLoadOptiom = GemBox.Document.LoadOptions.TxtDefault
            Case "rtf"
                objLoadOptiom = GemBox.Document.LoadOptions.RtfDefault
            Case "htm", "html"
                objLoadOptiom = GemBox.Document.LoadOptions.HtmlDefault
            Case "mhtml", "mht", "mhtm"
                ' MHT variants are loaded with no options, leaving the choice of format to the
                ' library.
                blnLoadOptionsByPass = True
            Case "odt"
                objLoadOptiom = GemBox.Document.LoadOptions.OdtDefault
            Case "xml"
                objLoadOptiom = GemBox.Document.LoadOptions.XmlDefault
            ' Unknown extensions are tried as DOCX first, then without options.
            Case Else
                objLoadOptiom = GemBox.Document.LoadOptions.DocxDefault
        End Select

        objDocument = Nothing

        If blnLoadOptionsByPass Then
            objDocument = GemBox.Document.DocumentModel.Load(docFile)
        Else
            objLoadOptiom.PreserveUnsupportedFeatures = False
            On Error Resume Next
            ' A throwing load leaves objDocument Nothing under Resume Next, which triggers one
            ' retry without options. If that also fails, the Word fallback below runs.
            objDocument = GemBox.Document.DocumentModel.Load(docFile, objLoadOptiom)
            If objDocument Is Nothing Then
                On Error Resume Next
                objDocument = GemBox.Document.DocumentModel.Load(docFile)
            End If

            ' Clears the error from a failed first load so it cannot be mistaken for a save error
            ' later.
            Err.Clear()
        End If

        ' The handler is restored for the page-setup steps.
        On Error GoTo L28

        If Not objDocument Is Nothing Then
            Dim oSectionCollection As GemBox.Document.SectionCollection = Nothing
            oSectionCollection = objDocument.Sections

            Dim oSection As GemBox.Document.Section = Nothing
            Dim oPageSetup As GemBox.Document.PageSetup = Nothing

            Dim RecordCount As Integer = 0
            ' Each section is adjusted separately, because every section carries its own page
            ' setup.
            For Each oSection In oSectionCollection
                oPageSetup = oSection.PageSetup

                ' When the override is on, the stored paper size and orientation replace the
                ' document's own.
                If objGlobalSettings.intOverwritePageSetup Then
                    oPageSetup.PaperType = GetPdfPageSize_GemBoxLib(PageSize_Registry)
                    ' The integer setting is assigned directly to the orientation property, so
                    ' stored values must follow GemBox's Orientation numbering.
                    oPageSetup.Orientation = Orientation_Registry
                End If

                ' Non-Word sources get 60-point margins on every side; Word files keep theirs.
                If blnFromOutlook = False Then
                    oPageSetup.PageMargins.Top = 60
                    oPageSetup.PageMargins.Bottom = 60
                    oPageSetup.PageMargins.Left = 60
                    oPageSetup.PageMargins.Right = 60
                End If

                ' Scaling runs after the margins are set, because the space available to pictures
                ' depends on them.
                ScaleLargerPictureElementToFitMargin(oSection)

                ' Only the first section receives the file-name header.
                If RecordCount = 0 Then
                    InsertEmailAttachmentNameToHeaderInDoc(objDocument, oSection, HeaderTitle)
                End If

                RecordCount = RecordCount + 1

                ReleaseCOM(oSection, True)
                oSection = Nothing

            Next

            ' Built from the shared helpers, so all three converters use the same conformance
            ' level and image DPI; heading outline levels become PDF bookmarks.
            Dim objSaveOptions = New GemBox.Document.PdfSaveOptions() With {
                .ConformanceLevel = GemBoxPdfConformanceLevel,
                .ImageDpi = GemBoxPdfImageDpi,
                .BookmarksCreateOptions = GemBox.Document.PdfBookmarksCreateOptions.UseHeadingsOutlineLevels
            }

            'MAS 4.6 - DR3825
            On Error Resume Next
            objDocument.Save(strOutputFile, objSaveOptions)
            ' The save error is captured before the release calls below, which could change Err.
            Dim strErrDescriptionPdfConv As String = ""
            If Err.Number <> 0 Then
                strErrDescriptionPdfConv = Err.Description
            End If

            ReleaseCOM(oSectionCollection, True)
            oSectionCollection = Nothing
            ReleaseCOM(objDocument, True)
            objDocument = Nothing

            If Not strErrDescriptionPdfConv = "" Then
                'MAS 4.6 - ClearPolicy For Deficient Document Feeader and the Document is convert to pdf using word 
                If InStr(strErrDescriptionPdfConv, "System.OutOfMemoryException") > 0 Then
                    Err.Clear()
                    GoTo Renders
                End If
            End If

        Else
Renders:
            ' Reached when loading failed or after an out-of-memory save. Word automation writes
            ' to the same output path, and the path it returns is what gets tested below. On the
            ' out-of-memory route, Resume Next is still in effect.
            strOutputFile = WordAppToPdf(docFile, strOutputFile, False, 0, 0)

        End If

        'MAS 4.6
        If My.Computer.FileSystem.FileExists(strOutputFile) Then
            ' Success is judged by the file existing, whichever renderer wrote it.
            Return strOutputFile
        Else
            Return Nothing
        End If

        Exit Function
L28:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPdfConversion.GemBoxDocumentToPdf")
    End Function

    ''' <summary>
    ''' Shrinks each picture in the section to fit inside the margins, never enlarging it. Using the
    ''' smaller of the two ratios for both sides keeps the aspect ratio.
    ''' </summary>
    Private Sub ScaleLargerPictureElementToFitMargin(ByVal Section As GemBox.Document.Section)
        REM =========================================================================================================
        REM   PURPOSE: This is to scale the pictures larger than the page margins of Attachement and Email body
        REM   INPUT: ByVal Section As Document.Section
        REM
        REM =========================================================================================================
        On Error GoTo L0

        ' The True argument searches nested content too, so pictures anywhere inside the section
        ' are included.
        For Each pictureElement As GemBox.Document.Picture In Section.GetChildElements(True, GemBox.Document.ElementType.Picture)
            ' Get picture size.
            Dim pictureElementSize As GemBox.Document.Size = pictureElement.Layout.Size
            Dim pageSetup As GemBox.Document.PageSetup = Section.PageSetup
            Dim pageMargine As GemBox.Document.PageMargins = pageSetup.PageMargins

            'Get Width ratio and height ratio to fit the margin
            Dim widthRatio = (pageSetup.PageWidth - pageMargine.Left - pageMargine.Right) / pictureElementSize.Width
            Dim HeightRatio = (pageSetup.PageHeight - pageMargine.Top - pageMargine.Bottom) / pictureElementSize.Height
            ' Example: a page 612 by 792 with margins of 60 leaves 492 by 672. A 984 by 300
            ' picture gives ratios 0.5 and 2.24, so it becomes 492 by 150.
            Dim minScaleRatio As Double = Math.Min(widthRatio, HeightRatio)

            ' A ratio of 1 or more means the picture already fits, and it is left unchanged.
            If minScaleRatio < 1 Then
                'Scale with ratio.
                pictureElement.Layout.Size = New GemBox.Document.Size(pictureElementSize.Width * minScaleRatio, pictureElementSize.Height * minScaleRatio)
            End If
        Next

        Exit Sub
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPdfConversion.ScaleLargerPictureElementToFitMargin")
    End Sub

    ''' <summary>
    ''' Adds HeaderTitle as a left-aligned paragraph to the section's default header or footer,
    ''' chosen by the location setting. Nothing happens when the feature is off or the title is
    ''' blank or only spaces.
    ''' </summary>
    Private Sub InsertEmailAttachmentNameToHeaderInDoc(ByRef document As DocumentModel, ByRef objSection As Section, ByVal HeaderTitle As String)
REM =========================================================================================================
REM   PURPOSE: To insert the attachment name into the header or footer of the section
REM
REM   DATE         :        By      :
REM  13/09/2019    :        MAS 4.2 WP-383, WP-236 Email Message in Body PDF Header and Footer Positing Parameters
REM =========================================================================================================
        On Error GoTo L0

        If objGlobalSettings.intPrintFileNameInHeader Then
            If Not Trim(HeaderTitle) = "" Then

                Dim hfType As GemBox.Document.HeaderFooterType


                ' Only enuHeader selects the header; every other stored location puts the title in
                ' the footer.
                If objGlobalSettings.intPrintFileNameLocation = enuHeaderFooterLocation.enuHeader Then
                    hfType = GemBox.Document.HeaderFooterType.HeaderDefault
                Else
                    hfType = GemBox.Document.HeaderFooterType.FooterDefault
                End If

                Dim hfFieldText As String = HeaderTitle
                Dim hfAlignment As GemBox.Document.HorizontalAlignment = GemBox.Document.HorizontalAlignment.Left

                'Get Header Footer
                Dim objHeader As GemBox.Document.HeaderFooter = Nothing
                ' Item returns the existing part of that type or Nothing, and that decides between
                ' appending and creating.
                objHeader = objSection.HeadersFooters.Item(hfType)

                ' Appending keeps any text the document already had there; the title becomes its
                ' last paragraph.
                If Not objHeader Is Nothing Then
                    'Add to the existing header / footer
                    objHeader.Blocks.Add(New GemBox.Document.Paragraph(document, hfFieldText) With {
                        .ParagraphFormat = New GemBox.Document.ParagraphFormat With {.Alignment = hfAlignment}
                    })
                Else
                    'Create the header / footer
                    objSection.HeadersFooters.Add(New GemBox.Document.HeaderFooter(document, hfType, New GemBox.Document.Block() {
                        New GemBox.Document.Paragraph(document, hfFieldText) With {
                            .ParagraphFormat = New GemBox.Document.ParagraphFormat With {.Alignment = hfAlignment}
                        }
                    }))
                End If

            End If

        End If

        Exit Sub

L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPdfConversion.InsertEmailAttachmentNameToHeaderInDoc")
    End Sub

    ''' <summary>
    ''' Adds a paragraph of Page and NumPages fields, shown like 3 of 10, to the section's default
    ''' header or footer. The placement setting chooses both the part and the alignment.
    ''' </summary>
    Private Sub InsertPageNumberToWordDoc(ByRef document As DocumentModel, ByRef objSection As Section)
REM =========================================================================================================
REM   PURPOSE: To insert page numbers
REM
REM   DATE         :        By      :
REM  13/09/2019    :        MAS 4.2 WP-383, WP-236 Email Message in Body PDF Header and Footer Positing Parameters
REM =========================================================================================================
        On Error GoTo L0

        If objGlobalSettings.intAddPageNumber Then

            Dim hfType As GemBox.Document.HeaderFooterType = Nothing
            Dim hfAlignment As GemBox.Document.HorizontalAlignment = Nothing

            ' Each placement maps to one part and one alignment; an unknown value falls to bottom
            ' right.
            Select Case objGlobalSettings.intPageNumberLocation
                Case enBatesPlacement.TopLeft
                    hfType = GemBox.Document.HeaderFooterType.HeaderDefault
                    hfAlignment = GemBox.Document.HorizontalAlignment.Left
                Case enBatesPlacement.TopCenter
                    hfType = GemBox.Document.HeaderFooterType.HeaderDefault
                    hfAlignment = GemBox.Document.HorizontalAlignment.Center
                Case enBatesPlacement.TopRight
                    hfType = GemBox.Document.HeaderFooterType.HeaderDefault
                    hfAlignment = GemBox.Document.HorizontalAlignment.Right
                Case enBatesPlacement.BottomLeft
                    hfType = GemBox.Document.HeaderFooterType.FooterDefault
                    hfAlignment = GemBox.Document.HorizontalAlignment.Left
                Case enBatesPlacement.BottomCenter
                    hfType = GemBox.Document.HeaderFooterType.FooterDefault
                    hfAlignment = GemBox.Document.HorizontalAlignment.Center
                Case enBatesPlacement.BottomRight
                    hfType = GemBox.Document.HeaderFooterType.FooterDefault
                    hfAlignment = GemBox.Document.HorizontalAlignment.Right
                Case Else
                    hfType = GemBox.Document.HeaderFooterType.FooterDefault
                    hfAlignment = GemBox.Document.HorizontalAlignment.Right
            End Select

            'Insert header footer
            Dim objHeader As GemBox.Document.HeaderFooter = Nothing

            'Get Header Footer
            objHeader = objSection.HeadersFooters.Item(hfType)

            ' Page and NumPages are fields, so their numbers are filled in for each page when the
            ' PDF is laid out.
            If Not objHeader Is Nothing Then
                'Add to the existing header / footer
                objHeader.Blocks.Add(New GemBox.Document.Paragraph(document,
                    New GemBox.Document.Field(document, GemBox.Document.FieldType.Page),
                    New GemBox.Document.Run(document, " of "),
                    New GemBox.Document.Field(document, GemBox.Document.FieldType.NumPages)
                    ) With {
                    .ParagraphFormat = New GemBox.Document.ParagraphFormat With {.Alignment = hfAlignment}
                })
            Else

                'Create the header / footer
                objSection.HeadersFooters.Add(New GemBox.Document.HeaderFooter(document, hfType, New GemBox.Document.Block() {
                New GemBox.Document.Paragraph(document,
                    New GemBox.Document.Field(document, GemBox.Document.FieldType.Page),
                    New GemBox.Document.Run(document, " of "),
                    New GemBox.Document.Field(document, GemBox.Document.FieldType.NumPages)
                    ) With {
                    .ParagraphFormat = New GemBox.Document.ParagraphFormat With {.Alignment = hfAlignment}
                }
                }))
            End If



        End If

        Exit Sub

L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPdfConversion.InsertPageNumberToWordDoc")
    End Sub

    ''' <summary>
    ''' Adds the caption text from settings as a paragraph in the section's default header,
    ''' appending to an existing header or creating one.
    ''' </summary>
    Private Sub InsertTitleCaptionToWordDoc(ByRef document As DocumentModel, ByRef objSection As Section)
REM =========================================================================================================
REM   PURPOSE: To insert the title caption
REM
REM   DATE         :        By      :
REM  13/09/2019    :        MAS 4.2 WP-383, WP-236 Email Message in Body PDF Header and Footer Positing Parameters
REM  16/02/2022    :        MAS 5.1 Bates Stamp vs Tittle Caption Underline Issue (S3927)
REM =========================================================================================================
        On Error GoTo L0

        Dim hfPageNumberType As HeaderFooterType
        Dim hfPageNumberAlignment As GemBox.Document.HorizontalAlignment

        ' The caption is added only when the switch is on and the caption text is non-empty.
        If objGlobalSettings.intAddTitleCaption Then
            If Not objGlobalSettings.strTitleCaption = "" Then

                Dim hfType As HeaderFooterType
                Dim hfAlignment As GemBox.Document.HorizontalAlignment = GemBox.Document.HorizontalAlignment.Left

                ' Both branches choose the default header, so the caption goes to the header
                ' whatever the location setting holds.
                If objGlobalSettings.intTitleCaptionLocation = enuCaptionLocation.enuTopLeft Then
                    hfType = GemBox.Document.HeaderFooterType.HeaderDefault
                Else
                    hfType = GemBox.Document.HeaderFooterType.HeaderDefault
                End If

                ' When page numbers are on and hfPageNumberType equals the caption's part, the
                ' caption goes Left unless hfPageNumberAlignment is Left, in which case it goes
                ' Right. In every other case it stays Left.
                If objGlobalSettings.intAddPageNumber Then
                    If hfPageNumberType = hfType Then
                        'Resolve HFType and HFAlignment
                        If Not hfPageNumberAlignment = GemBox.Document.HorizontalAlignment.Left Then
                            hfAlignment = GemBox.Document.HorizontalAlignment.Left
                        Else
                            hfAlignment = GemBox.Document.HorizontalAlignment.Right
                        End If
                    End If
                End If

                'Insert header footer
                Dim objHeader As GemBox.Document.HeaderFooter = Nothing

                'Get Header Footer
                objHeader = objSection.HeadersFooters.Item(hfType)

                ' As with the file-name header, an existing header keeps its content and gets the
                ' caption as an extra paragraph.
                If Not objHeader Is Nothing Then
                    'Add to the existing header / footer
                    objHeader.Blocks.Add(New GemBox.Document.Paragraph(document, objGlobalSettings.strTitleCaption) With {
                        .ParagraphFormat = New GemBox.Document.ParagraphFormat With {.Alignment = hfAlignment}
                    })
                Else
                    'Create the header / footer
                    objSection.HeadersFooters.Add(New GemBox.Document.HeaderFooter(document, hfType, New GemBox.Document.Block() {
                        New GemBox.Document.Paragraph(document, objGlobalSettings.strTitleCaption) With {
                            .ParagraphFormat = New GemBox.Document.ParagraphFormat With {.Alignment = hfAlignment}
                        }
                    }))
                End If

            End If
        End If

        Exit Sub

L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPdfConversion.InsertTitleCaptionToWordDoc")
    End Sub

    ''' <summary>
    ''' Reads the same title-caption settings as InsertTitleCaptionToWordDoc and inserts
    ''' strTitleCaption into the section's default header by the same steps.
    ''' </summary>
    Private Sub InsertBatesToWordDoc(ByRef document As DocumentModel, ByRef objSection As Section)
REM =========================================================================================================
REM   PURPOSE: To insert the bates caption
REM
REM   DATE         :        By      :
REM  13/09/2019    :        MAS 4.2 WP-383, WP-236 Email Message in Body PDF Header and Footer Positing Parameters
REM  16/02/2022    :        MAS 5.1 Bates Stamp vs Tittle Caption Underline Issue (S3927)
REM =========================================================================================================
        On Error GoTo L0

        Dim hfPageNumberType As HeaderFooterType
        Dim hfPageNumberAlignment As GemBox.Document.HorizontalAlignment

        If objGlobalSettings.intAddTitleCaption Then
            If Not objGlobalSettings.strTitleCaption = "" Then

                Dim hfType As HeaderFooterType
                Dim hfAlignment As GemBox.Document.HorizontalAlignment = GemBox.Document.HorizontalAlignment.Left

                If objGlobalSettings.intTitleCaptionLocation = enuCaptionLocation.enuTopLeft Then
                    hfType = GemBox.Document.HeaderFooterType.HeaderDefault
                Else
                    hfType = GemBox.Document.HeaderFooterType.HeaderDefault
                End If

                If objGlobalSettings.intAddPageNumber Then
                    If hfPageNumberType = hfType Then
                        'Resolve HFType and HFAlignment
                        If Not hfPageNumberAlignment = GemBox.Document.HorizontalAlignment.Left Then
                            hfAlignment = GemBox.Document.HorizontalAlignment.Left
                        Else
                            hfAlignment = GemBox.Document.HorizontalAlignment.Right
                        End If
                    End If
                End If

                'Insert header footer
                Dim objHeader As GemBox.Document.HeaderFooter = Nothing

                'Get Header Footer
                objHeader = objSection.HeadersFooters.Item(hfType)

                ' Appends to an existing default header, or creates one holding only this
                ' paragraph.
                If Not objHeader Is Nothing Then
                    'Add to the existing header / footer
                    objHeader.Blocks.Add(New GemBox.Document.Paragraph(document, objGlobalSettings.strTitleCaption) With {
                        .ParagraphFormat = New GemBox.Document.ParagraphFormat With {.Alignment = hfAlignment}
                    })
                Else
                    'Create the header / footer
                    objSection.HeadersFooters.Add(New GemBox.Document.HeaderFooter(document, hfType, New GemBox.Document.Block() {
                        New GemBox.Document.Paragraph(document, objGlobalSettings.strTitleCaption) With {
                            .ParagraphFormat = New GemBox.Document.ParagraphFormat With {.Alignment = hfAlignment}
                        }
                    }))
                End If

            End If
        End If

        Exit Sub

L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPdfConversion.InsertBatesToWordDoc")
    End Sub

#End Region

#Region "SpreadSheet Conversion"

    ''' <summary>
    ''' Converts a workbook with GemBox.Spreadsheet. Every worksheet gets centring, headings,
    ''' gridlines, an optional paper override, a one-page-wide fit and the optional file-name
    ''' header, then the whole file is saved as one PDF. Excel automation takes over when loading
    ''' fails or the save runs out of memory. Returns the output path if the file exists, otherwise
    ''' Nothing.
    ''' </summary>
    Public Function GemBoxSpreadSheetToPdf(ByVal xlsFile As String, ByVal PdfFile As String, Optional HeaderTitle As String = "")
REM ===========================================================================
REM  PURPOSE:    To convert excel to pdf
REM  INPUT:      String: inputfile name
REM              String: PdfFile name
REM              String: Header Title
REM  RETURNS:    Function to convert excel to pdf fileobject
REM  SIGNATURE:  WP 6.90
REM =============================================================================
        On Error GoTo L30

        Dim strOutputFile As String = PdfFile

        'MAS 4.4
        Dim PageSize_Registry As Integer = objGlobalSettings.intPaperSize
        Dim Orientation_Registry As Integer = objGlobalSettings.intPaperOrientation

        'MAS 4.6
        strOutputFile = GetTruncatedFullFilePath(strOutputFile)
        strOutputFile = GetFileNamePathAfterOverwritePolicy(strOutputFile)

        Dim objLoadOptiom As GemBox.Spreadsheet.LoadOptions
        Dim objExcelFile As GemBox.Spreadsheet.ExcelFile = Nothing

        ' The extension is not lower-cased here. An upper-case extension therefore reaches Case
        ' Else and is tried as XLSX first, then without options.
        Select Case GetExtensionNameWithoutDotFromFileName(xlsFile)
            Case "xls", "xlt", "xla", "xlr", "xlw", "xl", "xlm"
                objLoadOptiom = GemBox.Spreadsheet.LoadOptions.XlsDefault
            Case "xlsx", "xlsm", "xltm", "xlam", "xltx"
                objLoadOptiom = GemBox.Spreadsheet.LoadOptions.XlsxDefault
            Case "xlsb"
                objLoadOptiom = GemBox.Spreadsheet.LoadOptions.XlsbDefault
            Case "ods"
                objLoadOptiom = GemBox.Spreadsheet.LoadOptions.OdsDefault
            Case "csv"
                objLoadOptiom = GemBox.Spreadsheet.LoadOptions.CsvDefault
            Case "xml"
                objLoadOptiom = GemBox.Spreadsheet.LoadOptions.XmlDefault
            Case "prn"
                objLoadOptiom = GemBox.Spreadsheet.LoadOptions.TxtDefault
            Case Else
                objLoadOptiom = GemBox.Spreadsheet.LoadOptions.XlsxDefault
        End Select

        objExcelFile = Nothing

        On Error Resume Next
        ' A throwing load leaves objExcelFile Nothing under Resume Next, which gives one retry
        ' without options.
        objExcelFile = GemBox.Spreadsheet.ExcelFile.Load(xlsFile, objLoadOptiom)

        If objExcelFile Is Nothing Then
            On Error Resume Next
            objExcelFile = GemBox.Spreadsheet.ExcelFile.Load(xlsFile)
        End If

        ' Clears any load error so it cannot be mistaken for a save error below.
        Err.Clear()

        On Error GoTo L30

        If Not objExcelFile Is Nothing Then

            Dim Worksheet As GemBox.Spreadsheet.ExcelWorksheet = Nothing


            For Each Worksheet In objExcelFile.Worksheets
                Dim oPrintOptions As GemBox.Spreadsheet.ExcelPrintOptions = Worksheet.PrintOptions

                ' Each stored setting counts as on when it is non-zero.
                oPrintOptions.HorizontalCentered = (objGlobalSettings.intExcelCenterHorizontally <> 0)
                oPrintOptions.VerticalCentered = (objGlobalSettings.intExcelCenterVertically <> 0)
                oPrintOptions.PrintHeadings = (objGlobalSettings.intExcelPrintHeadings <> 0)
                oPrintOptions.PrintGridlines = (objGlobalSettings.intExcelPrintGridlines <> 0)

                If objGlobalSettings.intOverwritePageSetup Then
                    oPrintOptions.PaperType = GetPdfPageSize_GemBoxLib(PageSize_Registry)
                    'WP6.85 Orientation
                    If Orientation_Registry = enuPageOrientation.enuPortrait Then
                        oPrintOptions.Portrait = True
                    Else
                        oPrintOptions.Portrait = False
                    End If
                End If



                ' Width 1 with height 0 shrinks each sheet to one page across, while its rows may
                ' run over as many pages as they need.
                oPrintOptions.FitToPage = True
                'MAS 4.4
                oPrintOptions.FitWorksheetWidthToPages = 1
                oPrintOptions.FitWorksheetHeightToPages = 0
                ' Set per worksheet, because each sheet has its own headers and footers.
                InsertEmailAttachmentNameToHeaderInXls(Worksheet, HeaderTitle)

                ReleaseCOM(Worksheet, True)


            Next
            ' EntireFile puts every worksheet into the one PDF, not only the active sheet.
            Dim objSaveOptions = New GemBox.Spreadsheet.PdfSaveOptions() With {
                                    .SelectionType = GemBox.Spreadsheet.SelectionType.EntireFile, .ConformanceLevel = GemBoxPdfConformanceLevel, .ImageDpi = GemBoxPdfImageDpi
                                    }

            'MAS 4.6
            On Error Resume Next
            objExcelFile.Save(strOutputFile, objSaveOptions)

            Dim strErrDescriptionSpreadsh As String = ""
            If Err.Number <> 0 Then
                strErrDescriptionSpreadsh = Err.Description
            End If

            ReleaseCOM(objExcelFile, True)
            objExcelFile = Nothing

            If Not strErrDescriptionSpreadsh = "" Then
                'MAS 4.6 - ClearPolicy For Deficient Document Feeader and the Document is convert to pdf using excel
                If InStr(strErrDescriptionSpreadsh, "System.OutOfMemoryException") > 0 Then
                    Err.Clear()
                    ' A partly written PDF is removed first, so the final FileExists test reflects
                    ' only Excel's output.
                    If My.Computer.FileSystem.FileExists(strOutputFile) Then
                        On Error Resume Next
                        DeleteFileIOWithoutConfirmation(strOutputFile)
                        Err.Clear()
                    End If

                    GoTo Renders
                End If
            End If

        Else
Renders:
            ' Excel automation writes to the same path; the path it returns is what the existence
            ' test checks.
            strOutputFile = ExcelAppToPdf(xlsFile, strOutputFile)

        End If
        'MAS 4.6
        If My.Computer.FileSystem.FileExists(strOutputFile) Then
            Return strOutputFile
        Else
            Return Nothing
        End If

        Exit Function
L30:
        ' The log entry adds the input file name; the function then returns Nothing.
        subGlobalErrorHandler(Err.Description & vbNewLine & "FileName = " & xlsFile, Err.Number, Erl, "mPdfConversion.GemBoxSpreadSheetToPdf")
    End Function

    ''' <summary>
    '''  This function inserts the document name in the worksheet header or footer
    ''' </summary>
    Private Sub InsertEmailAttachmentNameToHeaderInXls(ByRef worksheet As GemBox.Spreadsheet.ExcelWorksheet, HeaderTitle As String)
        On Error GoTo L0

        If objGlobalSettings.intPrintFileNameInHeader Then
            If Not Trim(HeaderTitle) = "" Then
                ' Only enuHeader uses the header; other locations use the footer. Assigning
                ' Content replaces what the left section held, whereas the Word version appends.
                If objGlobalSettings.intPrintFileNameLocation = enuHeaderFooterLocation.enuHeader Then
                    worksheet.HeadersFooters.DefaultPage.Header.LeftSection.Content = HeaderTitle
                Else
                    worksheet.HeadersFooters.DefaultPage.Footer.LeftSection.Content = HeaderTitle
                End If
            End If

        End If

        Exit Sub

L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPdfConversion.InsertEmailAttachmentNameToHeaderInXls")
    End Sub

#End Region

#Region "Powerpoint Conversion"

    ''' <summary>
    ''' Converts a presentation with GemBox.Presentation, falling back to PowerPoint automation when
    ''' loading fails or the save runs out of memory. Returns the output path if that file exists,
    ''' otherwise Nothing.
    ''' </summary>
    Public Function GemBoxPresentationToPdf(pptFile As String, PdfFile As String, Optional HeaderTitle As String = "")
REM ===========================================================================
REM  PURPOSE:    To convert powerpoint to pdf
REM  INPUT:      String: inputfile name
REM              String: PdfFile name
REM              String: Header title
REM  RETURNS:    Function to convert powerpoint to pdf
REM  SIGNATURE:  WP 6.90
REM =============================================================================
        On Error GoTo L4

        Dim strOutputFile As String = PdfFile
        Dim ErrDescriptionPresentation As String = ""

        'MAS 4.6
        strOutputFile = GetTruncatedFullFilePath(strOutputFile)
        strOutputFile = GetFileNamePathAfterOverwritePolicy(strOutputFile)

        Dim objLoadOptiom As GemBox.Presentation.LoadOptions = Nothing

        ' Only lower-case pptx gets PPTX options. Every other extension, upper-case PPTX included,
        ' is tried as PPT first and then without options.
        Select Case GetExtensionNameWithoutDotFromFileName(pptFile)
            Case "pptx"
                objLoadOptiom = GemBox.Presentation.LoadOptions.Pptx
            Case Else
                objLoadOptiom = GemBox.Presentation.LoadOptions.Ppt
        End Select

        Dim objPresentation As GemBox.Presentation.PresentationDocument = Nothing
        On Error Resume Next
        ' A throwing load leaves objPresentation Nothing, which triggers one retry without
        ' options.
        objPresentation = GemBox.Presentation.PresentationDocument.Load(pptFile, objLoadOptiom)
        If objPresentation Is Nothing Then
            On Error Resume Next
            objPresentation = GemBox.Presentation.PresentationDocument.Load(pptFile)
        End If
        Err.Clear()

        On Error GoTo L4

        If Not objPresentation Is Nothing Then

            Dim objSaveOptions = New GemBox.Presentation.PdfSaveOptions() With {
                      .ConformanceLevel = GemBoxPdfConformanceLevel, .ImageDpi = GemBoxPdfImageDpi}

            On Error Resume Next
            objPresentation.Save(strOutputFile, objSaveOptions)
            ' The error text is stored, so the fallback decision still holds after the release
            ' below.
            If Not Err.Number = 0 Then
                ErrDescriptionPresentation = Err.Description
            End If

            ReleaseCOM(objPresentation, True)
            objPresentation = Nothing

            If Not ErrDescriptionPresentation = "" Then
                'MAS 4.6 - ClearPolicy For Deficient Presentation Feeader and the Document is convert to pdf using PowerPoint
                If InStr(ErrDescriptionPresentation, "System.OutOfMemoryException") > 0 Then
                    Err.Clear()
                    GoTo Render
                End If
            End If

        Else
Render:
            ' Used both when the presentation could not be loaded and after an out-of-memory save.
            strOutputFile = PowerPointAppToPdf(pptFile, strOutputFile)

        End If
        'MAS 4.6
        If My.Computer.FileSystem.FileExists(strOutputFile) Then
            Return strOutputFile
        Else
            Return Nothing
        End If

        Exit Function
L4:
        ' The log label names SavePowerPointToPdf; search the logs for that name.
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPdfConversion.SavePowerPointToPdf")
    End Function

#End Region

#Region "Image Conversion"

    ''' <summary>
    ''' Turns one image into a PDF titled imageName. TIFFs go page by page through
    ''' ConvertMultipageTifftoPdf, and GDI+ formats are drawn directly. Anything else, or a GDI+
    ''' image that fails, is first converted to a temporary PNG. Success is judged only by the
    ''' output file existing.
    ''' </summary>
    Public Function ConvertImageToPDF(imageName As String, ByVal strImagePath As String, ByVal strOutputFile As String) As String
        REM ===========================================================================
        REM  PURPOSE:    To convert Image to Pdf
        REM  INPUT:      Image Name, Image Path, OutputFile as string
        REM  RETURNS:    OutputFile as string
        REM  SIGNATURE:  CT 5.1
        REM =============================================================================
        On Error GoTo L1
        ' Without loaded settings there is no paper size to use, so the function returns Nothing.
        If objGlobalSettings Is Nothing Then Exit Function

        Dim PageSize_Registry As Integer = objGlobalSettings.intPaperSize
        Dim Orientation_Registry As Integer = objGlobalSettings.intPaperOrientation


        'MAS 4.6
        strOutputFile = GetFileNamePathAfterOverwritePolicy(strOutputFile)
        Dim strProcessingImage As String

        ' TIFFs never reach the PNG route; the result depends only on whether a file exists at the
        ' output path.
        If IsTiffFile(strImagePath) Then
            If ConvertMultipageTifftoPdf(strImagePath, strOutputFile, PageSize_Registry, Orientation_Registry, imageName, 0) Then
                'Successfully created Multi PDF from TIFF
            End If
        Else
            If IsGDIPlusSupportedImageFormat(strImagePath) Then
                If Not ImageToPDF(strImagePath, strOutputFile, imageName, PageSize_Registry, Orientation_Registry) Then
                    'Cannot convert through GDI+ Method. Let's try another solution
                Else
                    ' Skips the PNG route once the direct conversion has succeeded.
                    GoTo Rendered
                End If
            End If

            ' An empty path means no PNG could be made, so no PDF is attempted.
            strProcessingImage = ProcessImageToPNG(strImagePath)

            If Not strProcessingImage = "" Then
                If ImageToPDF(strProcessingImage, strOutputFile, imageName, PageSize_Registry, Orientation_Registry) Then
                End If

                ' The temporary PNG is deleted whether or not the PDF was written.
                SafeFileDelete(strProcessingImage)

            End If

        End If

Rendered:
        If My.Computer.FileSystem.FileExists(strOutputFile) Then
            Return strOutputFile
        Else
            Return Nothing
        End If

        Exit Function
L1:
        ' On error the result is Nothing after logging.
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPdfConversion.ConvertImageToPDF")

        Err.Clear()
    End Function


    ''' <summary>
    ''' One image on one page of the PDF strOutputFile, titled strTitle. True when it was written.
    ''' </summary>
    Public Function ImageToPDF(strImageFile As String, strOutputFile As String, strTitle As String, intPaperSize As Integer, intPaperOrientation As Integer) As Boolean
        Return ImagesToPDF(New List(Of String) From {strImageFile}, strOutputFile, strTitle, intPaperSize, intPaperOrientation)
    End Function

    ''' <summary>
    ''' Every page of a TIFF on a page of the PDF strOutputPDFFile; intPages receives their count.
    ''' </summary>
    Public Function ConvertMultipageTifftoPdf(strTiffFile As String, strOutputPDFFile As String, intPaperSize As Integer, intPaperOrientation As Integer, strTitle As String, ByRef intPages As Integer) As Boolean
10:     On Error GoTo L1
20:     Dim strTempFolder As String = ""
30:     Dim listPages As List(Of String) = GetAllPagesFromTiFF(strTiffFile, strTempFolder)
40:     intPages = listPages.Count
50:     ConvertMultipageTifftoPdf = ImagesToPDF(listPages, strOutputPDFFile, strTitle, intPaperSize, intPaperOrientation)
60:     DeleteFolderRobust(strTempFolder)
70:     Exit Function
' If page extraction failed, listPages is Nothing and reading its Count lands here; the function
' then returns False.
L1:
80:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPdfConversion.ConvertMultipageTifftoPdf")
    End Function

    ''' <summary>
    ''' Writes each image of listImages on a page of its own, on the paper of the settings list
    ''' (Letter, Legal, A2, A3, A4, A5, A6, B4, B5, Tabloid; A4 for -2 and for the sizes the PDF
    ''' library has not) in the orientation given (for -2 the image's own), scaled down to fit and
    ''' centred.
    ''' </summary>
    Private Function ImagesToPDF(listImages As List(Of String), strOutputFile As String, strTitle As String, intPaperSize As Integer, intPaperOrientation As Integer) As Boolean
10:     On Error GoTo L1
20:     Dim objDocument As New SelectPdf.PdfDocument
30:     Dim objPaper As SelectPdf.PdfCustomPageSize = SelectPdf.PdfCustomPageSize.A4
40:     Dim blnLandscape As Boolean
50:     Dim objArea As RectangleF
60:     Dim sngScale As Single

70:     Select Case intPaperSize
            ' Indices without a case keep A4. Each image then gets a page with zero margins and is
            ' shrunk, never enlarged, to fit and centred. For example, a 1000 by 700 image in a
            ' 500 by 700 client area scales by 0.5 to 500 by 350 at X 0 and Y 175.
            Case 0 : objPaper = SelectPdf.PdfCustomPageSize.Letter
            Case 1 : objPaper = SelectPdf.PdfCustomPageSize.Legal
            Case 3 : objPaper = SelectPdf.PdfCustomPageSize.A3
            Case 5 : objPaper = SelectPdf.PdfCustomPageSize.A5
            Case 7 : objPaper = SelectPdf.PdfCustomPageSize.B4
            Case 8 : objPaper = SelectPdf.PdfCustomPageSize.B5
            ' Index 9 maps to SelectPdf's 11x17 size, the Tabloid entry of the list above.
            Case 9 : objPaper = SelectPdf.PdfCustomPageSize.Letter11x17
        End Select

80:     For Each strImage As String In listImages
90:         Using objStream As IO.Stream = IO.File.OpenRead(strImage), objImage As Image = Image.FromStream(objStream)
100:            Dim objElement As New SelectPdf.PdfImageElement(0, 0, objImage)
110:            blnLandscape = IIf(intPaperOrientation = -2, objImage.Width > objImage.Height, intPaperOrientation = 1)
120:            objArea = objDocument.AddPage(objPaper, New SelectPdf.PdfMargins(0), IIf(blnLandscape, SelectPdf.PdfPageOrientation.Landscape, SelectPdf.PdfPageOrientation.Portrait)).ClientRectangle
130:            sngScale = Math.Min(1, Math.Min(objArea.Width / objElement.Width, objArea.Height / objElement.Height))
140:            objElement.Width *= sngScale
150:            objElement.Height *= sngScale
160:            objElement.X = (objArea.Width - objElement.Width) / 2
170:            objElement.Y = (objArea.Height - objElement.Height) / 2
180:            objDocument.Pages(objDocument.Pages.Count - 1).Add(objElement)
190:        End Using
200:    Next

210:    objDocument.DocumentInformation.Title = strTitle
220:    objDocument.Save(strOutputFile)
230:    objDocument.Close()
240:    Return True
' Any failure, such as an unreadable image, returns False after logging.
L1:
250:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPdfConversion.ImagesToPDF")
    End Function

#End Region

#Region "Watermark"

    ''' <summary>
    ''' Maps a colour index from settings to a named System.Drawing colour and rebuilds it as an RGB
    ''' PdfColor. Unknown indices give black; ORANGE, for example, becomes 255, 165, 0.
    ''' </summary>
    Public Function GetFontColorObjectFromIndexGembox(ByVal intFontColor As Integer) As GemBox.Pdf.Content.PdfColor
REM ===========================================================================
REM  PURPOSE:    To find font color object from color index
REM  INPUT:      Integer: intFontColor index Font Color Property
REM  RETURNS:    GemBox.Pdf.Content.PdfColor
REM  SIGNATURE:  WP 6.90
REM =============================================================================
        On Error GoTo L0

        Dim oFontColor As System.Drawing.Color = System.Drawing.Color.Black
        Select Case intFontColor
            Case enColors.BLACK
                oFontColor = System.Drawing.Color.Black
            Case enColors.BLUE
                oFontColor = System.Drawing.Color.Blue
            Case enColors.CYAN
                oFontColor = System.Drawing.Color.Cyan
            Case enColors.DARK_GRAY
                oFontColor = System.Drawing.Color.DarkGray
            Case enColors.GRAY
                oFontColor = System.Drawing.Color.Gray
            Case enColors.GREEN
                oFontColor = System.Drawing.Color.Green
            Case enColors.LIGHT_GRAY
                oFontColor = System.Drawing.Color.LightGray
            Case enColors.MAGENTA
                oFontColor = System.Drawing.Color.Magenta
            Case enColors.ORANGE
                oFontColor = System.Drawing.Color.Orange
            Case enColors.PINK
                oFontColor = System.Drawing.Color.Pink
            Case enColors.RED
                oFontColor = System.Drawing.Color.Red
            Case enColors.WHITE
                oFontColor = System.Drawing.Color.White
            Case enColors.YELLOW
                oFontColor = System.Drawing.Color.Yellow
            Case Else
                oFontColor = System.Drawing.Color.Black
        End Select

        ' Only the red, green and blue bytes are used; the colour's alpha is not passed on.
        Return GemBox.Pdf.Content.PdfColor.FromRgb(oFontColor.R, oFontColor.G, oFontColor.B)

        Exit Function
L0:
        ' The log label names another form and method; search the logs for that text.
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "adxTicketForm.GetWatermarkFontColorObjectFromIndex")
    End Function

#End Region

#Region "Settings Values"

    ''' <summary>
    ''' The values of the settings read above: the index of the choice in the settings dialog, or 0
    ''' for its first option button.
    ''' </summary>
    Public Enum enuImageDpi
        ''' <summary>
        ''' Stored choice indices; GemBoxPdfImageDpi turns 0 to 3 into 96, 150, 220 and 330.
        ''' </summary>
        enuImage96Dpi = 0
        enuImage150Dpi = 1
        enuImage220Dpi = 2
        enuImage330Dpi = 3
    End Enum

    Public Enum enuPdfConformanceLevel
        ''' <summary>
        ''' These are the stored values, and they are not in PDF/A part order: 4 is A-1b and 7 is
        ''' A-2u. GemBoxPdfConformanceLevel matches by member, so renumbering would change what
        ''' saved settings mean.
        ''' </summary>
        enuGembox_None = 0
        enuGembox_PDF_A1a = 1
        enuGembox_PDF_A2a = 2
        enuGembox_PDF_A3a = 3
        enuGembox_PDF_A1b = 4
        enuGembox_PDF_A2b = 5
        enuGembox_PDF_A3b = 6
        enuGembox_PDF_A2u = 7
        enuGembox_PDF_A3u = 8
    End Enum

    Public Enum enuCaptionLocation
        ''' <summary>
        ''' Other stored values are not equal to this member, yet InsertTitleCaptionToWordDoc still
        ''' chooses the default header for them.
        ''' </summary>
        enuTopLeft = 0
    End Enum

    Public Enum enuHeaderFooterLocation
        ''' <summary>
        ''' Any other value selects the footer in both the Word and the worksheet header code.
        ''' </summary>
        enuHeader = 0
    End Enum

    Public Enum enuPageOrientation
        ''' <summary>
        ''' The spreadsheet converter treats every value other than 0 as landscape.
        ''' </summary>
        enuPortrait = 0
    End Enum

#End Region

End Module
