' Post-processes PDFs and builds new ones with the SelectPdf library: it encrypts and signs files,
' stamps image or text watermarks, trims a document to a page limit, renders text, TIFF frames or
' single images into PDFs, and extracts embedded attachments. Several methods take their settings
' from the shared objGlobalSettings and PDFSecurity objects and open protected sources through
' mPDFMerger.TryPasswordProtectedPDF, which can hand the working password back to the caller. Most
' methods use On Error GoTo with numbered labels, so subGlobalErrorHandler receives Erl as the
' failing label number. On failure the handler runs and the function returns its type's default
' value (False or Nothing).
Imports SelectPdf
Imports System.Drawing.Imaging
Imports System.IO
Imports PeldeNor.EmailToPDFHelper


Public Class PdfManipulation2
    Public Sub SetSecurityPasswords(sourcePdf As String, outputPdf As String, blnApplyPassword As Boolean, blnApplySignature As Boolean, Optional ByRef SuccessPassword As String = "")
10:
        On Error GoTo L0

        'checks if the pdf is password protected and stores the correct password
20:
        ' The case-sensitive Replace strips a ".PASSWORD" marker from the path, so a marked file
        ' and its plain name refer to the same source.
        sourcePdf = Replace(sourcePdf, ".PASSWORD", "")

30:
        Dim newPdf As New PdfSecurityManager
40:
        ' The caller's ByRef SuccessPassword is passed along so a password that opens the source
        ' can flow back out; if the helper reports failure, nothing is written.
        If Not mPDFMerger.TryPasswordProtectedPDF(newPdf, sourcePdf, SuccessPassword) Then Exit Sub


50:
        If blnApplyPassword = True Then
60:
            ' When advanced encryption is off, the algorithm and key size are left at the library
            ' defaults.
            If objGlobalSettings.intApplyAdvancedEncryptionSettings <> 0 Then
70:
                newPdf.EncryptionAlgorithm = objGlobalSettings.intEncryptionAlgorithm
80:
                newPdf.EncryptionKeySize = objGlobalSettings.intEncryptionKeyLength
90:
            End If
100:
            newPdf.OwnerPassword = PDFSecurity.strPermissionsPassword
110:
            ' An empty user password means the file opens without a prompt while the owner
            ' password still governs the permission flags below.
            newPdf.UserPassword = If(PDFSecurity.blnOpenPassword, PDFSecurity.strOpenPassword, "")
120:
            newPdf.CanAssembleDocument = PDFSecurity.blnAllowAssembly
130:
            newPdf.CanCopyContent = PDFSecurity.blnAllowCopy
140:
            newPdf.CanEditAnnotations = PDFSecurity.blnAllowAnnotation
150:
            newPdf.CanEditContent = PDFSecurity.blnAllowChanges
160:
            newPdf.CanFillFields = PDFSecurity.blnAllowFormFilling
170:
            newPdf.CanPrint = PDFSecurity.blnAllowPrinting
180:
            newPdf.CanFullQualityPrint = PDFSecurity.blnAllowQualityPrint
190:
            newPdf.CanAccessibilityCopyContent = PDFSecurity.blnAllowAccessibility
200:
        End If
210:
        If blnApplySignature = True Then
220:
            ' A missing signature file skips signing silently and the document is still saved with
            ' any encryption applied.
            If My.Computer.FileSystem.FileExists(Trim$(objGlobalSettings.strSignaturePath)) = True Then
230:
                ' Resume Next stays in force through the error check, so a failed Sign call is
                ' reported here instead of jumping to the handler.
                On Error Resume Next
240:
                newPdf.Sign(Trim$(objGlobalSettings.strSignaturePath), Trim$(objGlobalSettings.strSignaturePassword))
250:
                If Err.Number <> 0 Then
260:
                    subSendMessage("Could not sign pdf document. Most likely a wrong password/private key.")
270:
                    ' The two-second pause gives the user time to see the message before
                    ' processing continues.
                    Threading.Thread.Sleep(2000)
280:
                    Err.Clear()
290:
                    ' With no password to apply, an unsigned save would produce no change, so the
                    ' manager is closed and no output is written; with a password, the encrypted
                    ' but unsigned file is still saved.
                    If blnApplyPassword = False Then
                        newPdf.Close()
                        Exit Sub
                    End If

300:
                End If
310:
            End If
320:
        End If
330:
        ' Restores the normal handler so save failures are reported with their label number.
        On Error GoTo L0
340:
        newPdf.Save(outputPdf)
350:
        newPdf.Close()
360:
        newPdf = Nothing
370:
        Exit Sub
L0:
380:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFManipulation.SetSecurityPasswords")
    End Sub

    Public Function AddWatermarkImage(ByRef doc As PdfDocument, watermarkImage As String, Optional watermarkFontOpacity As Single = 40) As Boolean
10:
        On Error GoTo L0
100:
        Dim watermarkImagePath As String = watermarkImage
110:
        ' The image's file stays open until the Image object is released.
        Dim img As Image = Image.FromFile(watermarkImagePath)
120:

130:

140:
        Dim imgX, imgY As Single
        Dim docRect As New RectangleF
150:
        ' Only the first page's client area is measured, so the watermark is sized and centred for
        ' that page size.
        docRect = doc.Pages(0).ClientRectangle
160:
        ' Scaling happens only when the image exceeds the page in either dimension.
        If img.Width > docRect.Width OrElse img.Height > docRect.Height Then
170:
            img = ScaleImage(img, CInt(docRect.Height), CInt(docRect.Width))
180:
        End If

190:
        Dim imageElement As New PdfImageElement(0, 0, img.Width, img.Height, img)
200:
        imageElement.Transparency = watermarkFontOpacity
210:
        Dim intNrOfPages As Integer = doc.Pages.Count
220:
        ' Centring example: a 595 x 842 client area and a 295 x 142 image give X = 150 and Y =
        ' 350; the clamps below keep an oversized image at the top-left corner.
        imgX = (docRect.Width - imageElement.Width) / 2
230:
        imgY = (docRect.Height - imageElement.Height) / 2
240:
        If imgX < 0 Then     ' image is larger than the available width
            imgX = 0
        End If
250:
        If imgY < 0 Then    ' image is larger than the available height
            imgY = 0
        End If
260:
        imageElement.X = imgX
270:
        imageElement.Y = imgY
280:
        ' The template covers page 0's client rectangle; with Background set to False it is drawn
        ' over the page content rather than beneath it.
        Dim background As PdfTemplate = doc.AddTemplate(doc.Pages(0).ClientRectangle)
290:
        background.Background = False
300:
        background.Add(imageElement)
        ' True is returned only after the element is in the template; any error earlier leaves the
        ' default False.
        Return True
L0:
390:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFManipulation.AddWatermarkImage2")
    End Function

    Public Function AddWatermarkText(ByRef doc As PdfDocument, watermarkText() As String, Optional watermarkFont As PdfStandardFont = PdfStandardFont.Helvetica, Optional watermarkFontSize As Single = 48, Optional watermarkFontColor As PdfColor = Nothing, Optional watermarkFontOpacity As Single = 40) As Boolean
10:
        On Error GoTo L0
100:
        Dim font As PdfFont = doc.AddFont(watermarkFont)

110:
        font.Size = watermarkFontSize


120:

130:
        Dim textX, textY As Single
        Dim docRect As New RectangleF
140:
        docRect = doc.Pages(0).ClientRectangle
150:
        Dim strWatermarkText As String = ""
160:
        ' Array entries become separate lines by joining with CRLF.
        strWatermarkText = String.Join(vbCrLf, watermarkText)
170:
        Dim background As PdfTemplate = doc.AddTemplate(doc.Pages(0).ClientRectangle)
180:
        ' The element first spans the whole client area at the origin and is moved to its centred
        ' position below.
        Dim t As New PdfTextElement(0, 0, doc.Pages(0).ClientRectangle.Width, doc.Pages(0).ClientRectangle.Height, strWatermarkText, font, watermarkFontColor)
190:
        t.Transparency = watermarkFontOpacity
200:

210:

220:
        Dim txtH, txtW As Single
        ' The width is measured over the whole joined string and the height is a single font line,
        ' so the centring is computed from those two values.
        txtW = t.Font.GetTextWidth(strWatermarkText)
230:
        txtH = t.Font.Height
240:
        textX = (docRect.Width - txtW) / 2
250:
        ' The extra 10 points shift the text 5 points lower; for example a 842-high page and a
        ' 48-point line give Y = (842 - 48 + 10) / 2 = 402.
        textY = (docRect.Height - txtH + 10) / 2
260:
        If textX < 0 Then    ' text is larger than the available width
            textX = 0
        End If
270:
        If textY < 0 Then    ' text is larger than the available height
            textY = 0
        End If
280:
        t.X = textX
290:
        t.Y = textY
300:
        background.Background = False
310:
        background.Add(t)
        Return True
L0:
570:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFManipulation.AddWatermarkText2")
    End Function

    ''' <summary>
    ''' Returns True only when the document had more pages than the configured limit and was
    ''' replaced by a trimmed copy.
    ''' </summary>
    Public Function Only2Pages(sourcePdf As String, Optional ByRef CorrectPassword As String = "") As Boolean
10:
        On Error GoTo L0
20:
        If Not My.Computer.FileSystem.FileExists(sourcePdf) Then
            Exit Function
        End If
30:
        Dim TempNewPdf_2Page As String = ""
40:
        Dim booSuccess As Boolean = False

50:
        Dim pdf As PdfDocument = Nothing
60:
        Dim newPdf As PdfDocument = Nothing

70:
        Dim strPdfName As String = ""

80:
        Dim NrOfPages As Integer = objGlobalSettings.intPagesEmail

90:
        ' A limit of zero disables trimming and the function returns False.
        If NrOfPages = 0 Then
            Exit Function
        End If

100:
        strPdfName = mFileHandling.fncGetFileName(sourcePdf)

110:
        TempNewPdf_2Page = sourcePdf & ".2pdf"

        ' An empty password opens the file directly; otherwise the password supplied by the caller
        ' is used.
        If CorrectPassword = "" Then
120:
            pdf = New PdfDocument(sourcePdf)
        Else
1201:
            pdf = New PdfDocument(sourcePdf, CorrectPassword)
        End If

130:
        If pdf.Pages.Count > NrOfPages Then
140:
            newPdf = New PdfDocument()
150:
            ' Pages are copied by zero-based index; for a 5-page file with a limit of 2, pages 0
            ' and 1 are copied and the rest are skipped.
            For i = 1 To pdf.Pages.Count
160:
                If i <= NrOfPages Then
170:
                    newPdf.AddPage(pdf.Pages(i - 1))
180:
                End If
190:
            Next

200:
            ' The trimmed copy goes to a temporary ".2pdf" sibling, and both documents are closed
            ' before the source is deleted so the file is no longer held open.
            newPdf.Save(TempNewPdf_2Page)
210:
            newPdf.Close()
220:
            pdf.Close()
230:
            My.Computer.FileSystem.DeleteFile(sourcePdf)
240:
            ' The temporary file is renamed to the name taken from the source path, taking the
            ' deleted original's place.
            mFileHandling.SafeFileRename(TempNewPdf_2Page, strPdfName)
250:
            booSuccess = True
        Else
            pdf.Close()
260:
        End If

270:
        Only2Pages = booSuccess
        Exit Function
L0:
290:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "PdfManip.Only2Pages")
    End Function

    Public Sub CreateBlankPdf(outPdf As String, strContent As String)
        ' Try/Catch is used here, so a hand-maintained counter stands in for Erl and tells the
        ' global handler which step failed.
        Dim intErrorLineNumber As Integer = 10
        Dim doc As PdfDocument = Nothing
        Try
            intErrorLineNumber = 20
            doc = New PdfDocument()
            intErrorLineNumber = 30
            Dim font As PdfFont = doc.AddFont(PdfStandardFont.TimesRoman)
            intErrorLineNumber = 40
            font.Size = 12

            intErrorLineNumber = 50
            Dim page As PdfPage = doc.AddPage()
            intErrorLineNumber = 60

            intErrorLineNumber = 70
            ' The text is placed at the top-left corner of a single page in 12-point Times Roman.
            Dim element As PdfTextElement = New PdfTextElement(0, 0, strContent, font)
            intErrorLineNumber = 80
            page.Add(element)
            intErrorLineNumber = 90
            doc.Save(outPdf)
            intErrorLineNumber = 100
            doc.Close()
            intErrorLineNumber = 110
            doc = Nothing
            intErrorLineNumber = 120
        Catch ex As Exception
            subGlobalErrorHandler(ex.Message, Err.Number, intErrorLineNumber, "FileToPDFManipulation.CreateBlankPdf")
            intErrorLineNumber = 130
            ' Closing here releases the document when the failure happened after it was created.
            If doc IsNot Nothing Then doc.Close()
            intErrorLineNumber = 140
        End Try
    End Sub

    Public Function ConvertMultipageTifftoPdf(strTiffFile As String, strOutputPDFFile As String, Optional intOriginalSizeImage As Integer = -2, Optional intPaperSize As Integer = -2, Optional intPaperOrientation As Integer = -2) As String
10:
        On Error GoTo L0
20:

30:
        Dim strCorrectOutputFileName As String
        ' The output path is passed through the truncation helper, and that adjusted path is both
        ' saved to and returned.
        strCorrectOutputFileName = mFileHandling.GetTruncatedFullFilePath(strOutputPDFFile)
40:

50:
        Dim ms As List(Of Image) = GetAllPagesFromTiFF(strTiffFile)
60:
        ' A Nothing result means frame extraction failed, so no PDF is written and the function
        ' returns Nothing.
        If Not ms Is Nothing Then
70:
            Dim doc As PdfDocument
            doc = New PdfDocument()
80:
            Dim PDFpage As PdfPage = Nothing
90:

100:
            Dim imageElement As PdfImageElement = Nothing
110:
            If ms.Count > 0 Then
120:
                ' Each TIFF frame gets its own page with the image placed 10 points from the
                ' top-left corner.
                For Each img As Image In ms
130:
                    PDFpage = doc.AddPage()
140:
                    imageElement = New PdfImageElement(10, 10, img)
150:
                    PDFpage.Add(imageElement)
160:
                Next
170:
            End If

180:
            doc.Save(strCorrectOutputFileName)
190:
            doc.Close()
200:
            doc = Nothing
210:
        End If

220:
        If ms Is Nothing Then
            Exit Function
        End If
        ' Frame images are disposed only after the save, because the document still uses them
        ' until it is written.
        For Each pageImage As Image In ms
            pageImage.Dispose()
        Next
        ms.Clear()
230:
        ms = Nothing


240:
        Return strCorrectOutputFileName

L0:
260:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFManipulation.ConvertMultipageTifftoPdf")
    End Function

    ''' <summary>
    ''' Returns one independent Image per TIFF page, or Nothing if loading fails.
    ''' </summary>
    Private Function GetAllPagesFromTiFF(ByVal [file] As String) As List(Of Image)
        On Error GoTo L0
10:
        Dim pages As New List(Of Image)()
20:
        Dim original As Bitmap = DirectCast(Image.FromFile([file]), Bitmap)

30:
        Dim pageCount As Integer = original.GetFrameCount(FrameDimension.Page)

40:
        For i As Integer = 0 To pageCount - 1
50:
            ' Selecting a frame changes what Save writes, so each iteration encodes just the
            ' current page.
            original.SelectActiveFrame(FrameDimension.Page, i)
60:
            Dim stream As New MemoryStream()
70:
            original.Save(stream, ImageFormat.Tiff)
80:
            ' Each frame is loaded from its own MemoryStream, which GDI+ needs to keep open for
            ' the image's lifetime, so the streams are not disposed and the original bitmap can be
            ' released.
            pages.Add(Image.FromStream(stream))
90:
        Next
100:
        original.Dispose()
        Return pages
L0:
260:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFManipulation.GetAllPagesFromTiFF")
    End Function

    Public Function ImageToPDF(strImageFile As String, strOutputFile As String, Optional strTitle As String = "", Optional intOriginalSizeImage As Integer = -2, Optional intPaperSize As Integer = -2, Optional intPaperOrientation As Integer = -2) As String
10:
        On Error GoTo L0
20:
        ' A missing input file makes the function return Nothing.
        If Not My.Computer.FileSystem.FileExists(strImageFile) Then
            Exit Function
        End If
30:
        Dim strCorrectOutputFileName As String = ""
40:
        Dim oimg As Image = Nothing
        Dim CorrectImageExtension As String
50:
        If mFileFormats.IsGDIPlusSupportedImageFormat(strImageFile) Then
60:
70:
80:
            CorrectImageExtension = mFileHandling.GetExtensionNameWithoutDotFromFileName(strImageFile)
90:
            ' JPEG files go through the EXIF rotation helper before they are measured and loaded.
            If LCase(CorrectImageExtension) = "jpeg" Or LCase(CorrectImageExtension) = "jpg" Then
100:
                mPDFMerger.RotateJPEGFromExifTag(strImageFile)
110:
            End If

120:

130:

            Dim strImageWidth As Single
            Dim strImageHeight As Single

140:
            ' If the image dimensions cannot be read, the function returns Nothing without
            ' creating a PDF.
            If mBestFitImage.ReadImageWidth(strImageFile, strImageWidth, strImageHeight) = False Then
                Exit Function
            End If

150:
        End If

160:
        oimg = Image.FromFile(strImageFile)
170:
        If oimg Is Nothing Then
            Exit Function
        End If

180:
        On Error GoTo L0
190:
        ' The value -2 marks an argument the caller left out; omitted orientation falls back to 0,
        ' which selects portrait.
        If intOriginalSizeImage = -2 Then
            intOriginalSizeImage = 1
        End If
200:
        If intPaperOrientation = -2 Then
            intPaperOrientation = 0
        End If

210:
        strCorrectOutputFileName = mFileHandling.GetTruncatedFullFilePath(strOutputFile)
220:
        Dim documentPageOrientation As PdfPageOrientation
230:
        If intPaperOrientation <> 0 Then
240:
            documentPageOrientation = PdfPageOrientation.Landscape
250:
        Else
260:
            documentPageOrientation = PdfPageOrientation.Portrait
270:
        End If

280:

290:
        Dim docCustomPageSize As PdfCustomPageSize = GetImageSize(intPaperSize)
300:
        Dim doc As New PdfDocument()
310:
        ' Margins are zero, so the client area is the full page size returned for the chosen paper
        ' size.
        Dim page As PdfPage = doc.AddPage(docCustomPageSize, New PdfMargins(0), documentPageOrientation)
320:
        ' Scales when the image exceeds the client area minus 70 points in width or 50 in height;
        ' the image is placed at 70, 50.
        If (oimg.Width > page.ClientRectangle.Width - 70 Or oimg.Height > page.ClientRectangle.Height - 50) Then
330:
            Dim loadedImage As Image = oimg
            oimg = ScaleImage(oimg, page.ClientRectangle.Height - 50, page.ClientRectangle.Width - 70)
            ' The unscaled image is disposed only when ScaleImage returned a different object, so
            ' the image still in use is never released.
            If oimg IsNot loadedImage Then loadedImage.Dispose()
340:
        End If

350:

360:
        Dim element As New PdfImageElement(70, 50, oimg)
370:
        page.Add(element)

380:
        If strTitle <> "" Then
390:
        End If
400:
        page.Add(element)
410:
        doc.Save(strCorrectOutputFileName)
420:
        doc.Close()
        oimg.Dispose()

430:
        Return strCorrectOutputFileName
L0:
450:
460:
470:
480:
490:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFManipulation.ImageToPDF")
500:
510:
        ' After the error is reported, the document is closed if it was created.
        If doc IsNot Nothing Then doc.Close()
    End Function

    ''' <summary>
    ''' Returns Nothing when the file is missing or cannot be opened, otherwise a list that may be
    ''' empty.
    ''' </summary>
    Public Function GetAttachments(PdfFile As String, Optional ByRef correctPassword As String = "") As List(Of FileContent)
10:
        On Error GoTo L0

20:
        Dim newFileContent As FileContent = Nothing

30:
        Dim attachments As List(Of FileContent) = Nothing

40:
        If Not My.Computer.FileSystem.FileExists(PdfFile) Then
            Exit Function
        End If

50:
        Dim PdfSecMngr As New PdfPortfolioManager

60:
        Dim PdfFiles As PdfPortfolioFilesCollection = Nothing
70:
        Dim singlePdf As PdfPortfolioFile = Nothing

80:
        If Not mPDFMerger.TryPasswordProtectedPDF(PdfSecMngr, PdfFile, correctPassword) Then Exit Function

140:
        attachments = New List(Of FileContent)

150:
        PdfFiles = PdfSecMngr.Files
160:
        If Not PdfFiles Is Nothing Then
170:
            If PdfFiles.Count > 0 Then

180:
                For i = 0 To PdfFiles.Count - 1
190:
                    singlePdf = PdfFiles.Item(i)
200:
                    newFileContent = New FileContent()
210:
                    ' Attachment names are made valid Windows file names by replacing disallowed
                    ' characters with underscores, so they can later be written to disk.
                    newFileContent.Name = mFileHandling.GetValidWindowsFileNameReplaceWithUnderscore(singlePdf.Name)
220:
                    newFileContent.Content = singlePdf.Content
230:
                    attachments.Add(newFileContent)

240:
                Next

250:
            End If
260:
        End If
270:
        PdfSecMngr.Close()


280:
        PdfSecMngr = Nothing
290:
        Return attachments
L0:
310:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileModule.GetAttachments")
        ' The portfolio manager is also closed on the error path so the PDF file is released.
        If PdfSecMngr IsNot Nothing Then PdfSecMngr.Close()
    End Function

End Class
