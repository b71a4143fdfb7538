' PDF helpers built on GemBox.Pdf cover several jobs: loading files that may be encrypted,
' extracting attachments, stamping page numbers, captions, watermarks, Bates numbers and
' signatures, setting password encryption, writing small text PDFs, and rendering page previews
' and thumbnails. TryPasswordProtectedPDF is the shared loader behind GetAttachments and
' LoadPdfFile, so the password prompt and the password handed back by reference behave alike in
' both. The stamping and security methods change a document held in memory, and the caller must
' save it afterwards. The shared ActionType and objGlobalSettings values decide whether passwords
' or signatures apply, and the Bates counter is kept in the registry. Errors go to
' subGlobalErrorHandler and leave the return type's default value.
Imports GemBox.Pdf
Imports GemBox.Pdf.Content
Imports GemBox.Pdf.Security
Imports GemBox.Pdf.Forms
Imports GemBox.Pdf.Annotations
Imports PeldeNor.PdfHelper
Imports System.IO

''' <summary>
''' Being a Module, its members are shared and reachable by unqualified name across the project, so
''' the public fields below are process-wide state rather than per-instance values.
''' </summary>
Public Module mPDF

    Public blnInitializePDFSecurity As Boolean
    Public Const PACKET_BATCH_SIZE As Integer = 300
    Public Const PACKET_BATCH_SIZE_VIEWER As Integer = 50
    Public Const PDF_PAGE_THUMBNAIL_DPI As Integer = 16
    ''' <summary>
    ''' A field rather than a Const because ImageFormat is a class instance, which VB constants
    ''' cannot hold; any code may reassign it, and readers then get whatever value was set last.
    ''' </summary>
    Public PDF_PAGE_FORMAT As Drawing.Imaging.ImageFormat = Drawing.Imaging.ImageFormat.Png

    ''' <summary>
    ''' Reports whether loading the file raised the LoadingEncrypted event; it never prompts and
    ''' never keeps the document. A missing file returns False without any load attempt.
    ''' </summary>
    Public Function IsPdfPasswordProtected(ByVal PdfFile As String) As Boolean
        Dim blnPdfPasswordProtected As Boolean
        Dim intStartLine As Integer = 10
        If My.Computer.FileSystem.FileExists(PdfFile) Then
            intStartLine = 20
            Dim document As PdfDocument = Nothing
            intStartLine = 30
            Dim blnPasswordProtected As Boolean = False
            intStartLine = 40
            Dim objLoadOptions As PdfLoadOptions = New PdfLoadOptions()
            intStartLine = 50
            ' Asks for authorization during Load itself, so an encrypted file raises
            ' LoadingEncrypted while Load runs and the flag is set before the result is read
            ' below.
            objLoadOptions.AuthorizationOnDocumentOpen = True
            intStartLine = 60
            ' The handler supplies no password and only records that the file is encrypted. The
            ' lambda captures the local, so the write is visible after Load returns or throws.
            AddHandler objLoadOptions.LoadingEncrypted, Sub(sender, e)
                                                            blnPasswordProtected = True
                                                        End Sub
            intStartLine = 90
            ' Both catch blocks swallow the failure, including a rejected password, so an
            ' encrypted file that cannot be opened still reports True through the flag, while an
            ' unencrypted file that fails to load reports False.
            Try
                intStartLine = 100
                document = PdfDocument.Load(PdfFile, objLoadOptions)
                intStartLine = 110
                document.Close()
                intStartLine = 120
                document = Nothing
                intStartLine = 130
            Catch ex As GemBox.Pdf.Security.InvalidPdfPasswordException
                intStartLine = 140
            Catch ex As Exception
                intStartLine = 150
            End Try
            intStartLine = 160
            blnPdfPasswordProtected = blnPasswordProtected
        End If
        Return blnPdfPasswordProtected
    End Function

    ''' <summary>
    ''' Treats a message as a password failure when it contains "password" in any letter case;
    ''' otherwise the answer depends only on the OS language. Example: "Invalid PASSWORD" gives True
    ''' everywhere, while "File not found" gives False on an English OS and True on any other.
    ''' </summary>
    Public Function CheckIfPasswordIncorrect(ByVal strSendMessage As String) As Boolean
10:     On Error GoTo L0
20:     Dim blnIncorrectPassword As Boolean = False
30:     If InStr(LCase(strSendMessage), "password") > 0 Then
40:         blnIncorrectPassword = True
50:     Else
60:         blnIncorrectPassword = Not mLocaleActions.IsEnglishOS
70:     End If
80:     Return blnIncorrectPassword
        Exit Function
' On any error the shared handler runs and execution falls through to End Function, so the caller
' receives False.
L0:
100:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.CheckIfPasswordIncorrect")
    End Function

    ''' <summary>
    ''' If fncGetFileName yields "report.pdf.tmp", the result is "report.pdf". Replace compares
    ''' case-sensitively here, so ".PDF.TMP" is left as it is, and a name without the pattern comes
    ''' back unchanged.
    ''' </summary>
    Public Function GetPdfNameWithoutTMP(ByVal strPdfFileName As String) As String
        '//---------------------------------------------------------------------------
        '// Purpose: To remove .tmp filename extension when reading PDF files from folders
        '//          when it failed to rename during merge to PDF operation.
        '// 
        '//---------------------------------------------------------------------------
10:     On Error GoTo L0
20:     Dim strPdfName As String = ""
30:     strPdfName = fncGetFileName(strPdfFileName)
40:     strPdfName = Replace(strPdfName, ".pdf.tmp", ".pdf")
50:     Return strPdfName
        Exit Function
' On error the function returns Nothing rather than an empty string.
L0:
70:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.GetPdfNameWithoutTMP")
    End Function

    ''' <summary>
    ''' Configures password encryption on document.SaveOptions and returns True only when it did so;
    ''' nothing is written here. Two gates must both pass. First, the current action must be enabled
    ''' in settings, or blnForce set. Second, at least one of the open or permissions passwords must
    ''' be both switched on and non-empty.
    ''' </summary>
    Public Function ApplyPasswordToPdf(ByRef document As PdfDocument, ByVal PDFSecurity As cSecurity, Optional blnForce As Boolean = False) As Boolean
10:     On Error GoTo L1
        Dim blnResult As Boolean = False
        Dim blnPasswordRequired As Boolean = False
        ' Becomes True once the current action is enabled for protection, or directly when
        ' blnForce is set; the password checks below never change it.
        Dim blnApplyPassword As Boolean = False

        If Not blnForce Then
            ' ActionType comes from shared state. Actions not listed, and listed actions whose
            ' setting is zero, leave blnApplyPassword False, so no encryption is set and the
            ' function returns False.
            Select Case ActionType
                ' The settings are Integers tested as Booleans, so any nonzero value enables
                ' protection for that action; the three print variants share one setting.
                Case enActionType.Print, enActionType.PrintDirect, enActionType.PrintFacSimile
20:                 If objGlobalSettings.intSecurityPdfFileSystem Then
30:                     blnApplyPassword = True
40:                 End If
50:             Case enActionType.PdfAppend
60:                 If objGlobalSettings.intSecurityPdfAppended Then
70:                     blnApplyPassword = True
80:                 End If
90:             Case enActionType.PdfEmail
100:                If objGlobalSettings.intSecurityPdfEmailed Then
110:                    blnApplyPassword = True
120:                End If
130:            Case enActionType.PdfAutomation
140:                If objGlobalSettings.intSecurityAutoPdf Then
150:                    blnApplyPassword = True
160:                End If
170:            Case Else
180:        End Select
190:    Else
200:        blnApplyPassword = True
210:    End If

        '//---------------------------------------------------------------------------
        '// Check to see if any password is required for use
        '//---------------------------------------------------------------------------
260:    If PDFSecurity.blnOpenPassword Then
270:        If Not PDFSecurity.strOpenPassword = "" Then
            Dim strOpenPassword As String = PDFSecurity.strOpenPassword
290:            blnPasswordRequired = True
300:        End If
310:    End If
330:    If PDFSecurity.blnPermissionsPassword Then
340:        If Not PDFSecurity.strPermissionsPassword = "" Then
350:            blnPasswordRequired = True
            Dim strPermissionsPassword As String = PDFSecurity.strPermissionsPassword
370:        End If
380:    End If

        '//---------------------------------------------------------------------------
        '// Check to see if Password Protection should be applied during "MERGE to PDF" or 
        '// "BURN" action or "PRINT" action based on the options user selected in Setting.
        '//---------------------------------------------------------------------------
390:    blnPasswordRequired = blnPasswordRequired And blnApplyPassword
400:    If blnPasswordRequired Then
        ' The stored open password is assigned only when blnOpenPassword is set. The stored
        ' permissions password is assigned as it is, whatever the blnPermissionsPassword flag says.
        Dim objSecuritySettings As PdfPasswordEncryption
        '//---------------------------------------------------------------------------
        '// Set the encryption details for the document
        '//---------------------------------------------------------------------------
420:        objSecuritySettings = document.SaveOptions.SetPasswordEncryption()
430:        With objSecuritySettings

440:            If objGlobalSettings.intApplyAdvancedEncryptionSettings Then

450:                Dim intKeyLength As Integer, intEncryptionAlgorithm As Integer

460:                Select Case objGlobalSettings.intEncryptionAlgorithm
                        ' Maps the stored choice to algorithm and key length: 0 gives RC4 40-bit,
                        ' 1 RC4 128-bit, 2 AES 128-bit, 3 AES 256-bit. Any other value, such as 7
                        ' or -1, falls back to AES 128-bit. When advanced settings are off, this
                        ' block is skipped and whatever SetPasswordEncryption set up stays in
                        ' place for level and options.
                        Case 0
480:                        intEncryptionAlgorithm = PdfEncryptionAlgorithm.Rc4
490:                        intKeyLength = 40
500:                    Case 1
510:                        intEncryptionAlgorithm = PdfEncryptionAlgorithm.Rc4
520:                        intKeyLength = 128
530:                    Case 2
540:                        intEncryptionAlgorithm = PdfEncryptionAlgorithm.Aes
550:                        intKeyLength = 128
560:                    Case 3
570:                        intEncryptionAlgorithm = PdfEncryptionAlgorithm.Aes
580:                        intKeyLength = 256
590:                    Case Else
600:                        intEncryptionAlgorithm = PdfEncryptionAlgorithm.Aes
650:                        intKeyLength = 128

660:                End Select
670:                .EncryptionLevel = New PdfEncryptionLevel(intEncryptionAlgorithm, intKeyLength)
680:                .Options = GemBoxEncryptionOption()
690:            End If

700:            .DocumentOpenPassword = If(PDFSecurity.blnOpenPassword, PDFSecurity.strOpenPassword, "")
710:            .PermissionsPassword = PDFSecurity.strPermissionsPassword
720:            If Not PDFSecurity.strPermissionsPassword = "" Then
730:                .Permissions = GemBoxPermission(PDFSecurity)
740:            End If
750:        End With
            '//---------------------------------------------------------------------------
            '// Return TRUE when successfully password protected the PDF saved
            '//---------------------------------------------------------------------------

760:        blnResult = True

770:    End If
780:    Return blnResult
        Exit Function
' An error here, even one after SetPasswordEncryption has run, returns False, so the document's
' save options may already carry partial encryption settings.
L1:
800:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.ApplyPasswordToPdf")
    End Function

    ''' <summary>
    ''' Left-pads intBatesIndex with zeros to batesDigit characters. Example: batesDigit 6 and index
    ''' 42 give a difference of 4 and the result "000042". A number already at or over the width is
    ''' never cut: digits 3 with index 12345 gives "12345", and digits 0 gives the bare number.
    ''' </summary>
    Public Function GetBatesNumberFormat(ByVal batesDigit As Integer, ByVal intBatesIndex As Integer) As String
        '//---------------------------------------------------------------------------
        '// Purpose: Generate the formatted BATES number
        '// 
        '//---------------------------------------------------------------------------
10:     On Error GoTo L0
20:     Dim strValue As String = ""
30:     Dim intDifference As Integer = batesDigit - Len(CStr(intBatesIndex))

40:     If intDifference > 0 Then
50:         For intI = 1 To intDifference
60:             strValue &= "0"
70:         Next
80:     End If
90:     strValue &= intBatesIndex

100:    Return strValue
        Exit Function
' On error the caller gets Nothing instead of a number string.
L0:
120:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.GetBatesNumberFormat")
    End Function

    ''' <summary>
    ''' Splits a multi-page TIFF into separate images, one per page frame. Each frame is re-encoded
    ''' as TIFF into its own MemoryStream. That stream stays open because GDI+ needs the stream
    ''' behind an Image.FromStream image for the image's whole life. The source bitmap is disposed
    ''' once all frames are copied.
    ''' </summary>
    Private Function GetAllPagesFromTiFF(ByVal file As String) As List(Of Image)
        'https://stackoverflow.com/questions/6040840/split-multipage-tiff-image-into-frames
10:     On Error GoTo L0
20:     Dim reval As List(Of Image) = New List(Of Image)()
30:     Dim tiffImage As Bitmap = CType(Drawing.Image.FromFile(file), Bitmap)
40:     Dim nFrames As Integer = tiffImage.GetFrameCount(Drawing.Imaging.FrameDimension.Page)
50:     For i As Integer = 0 To nFrames - 1
60:         tiffImage.SelectActiveFrame(Drawing.Imaging.FrameDimension.Page, i)
70:         Dim frame As MemoryStream = New MemoryStream()
80:         tiffImage.Save(frame, Drawing.Imaging.ImageFormat.Tiff)
90:         reval.Add(Drawing.Image.FromStream(frame))
100:    Next
110:    tiffImage.Dispose()
120:    Return reval
        Exit Function
' On error the source bitmap is disposed and the function returns Nothing, dropping any frames
' already copied.
L0:
250:    If tiffImage IsNot Nothing Then tiffImage.Dispose()
260:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.GetAllPagesFromTiFF")
    End Function

    ''' <summary>
    ''' Loads the file through TryPasswordProtectedPDF, so a prompt may appear, and correctPassword
    ''' comes back holding the password that worked. Each embedded file is written into strFolder
    ''' under its cleaned name with FileMode.Create. An existing file of that name is overwritten,
    ''' and two attachments with the same cleaned name leave only the last. Returns 0 when the file
    ''' is missing, loading fails or an error occurs.
    ''' </summary>
    Public Function GetAttachments(ByVal PdfFile As String, ByRef correctPassword As String, ByVal strFolder As String) As Integer
        '//---------------------------------------------------------------------------
        '// Purpose: Return the number of attachments found in the PDF file
        '// 
        '//---------------------------------------------------------------------------
10:     On Error GoTo L0
20:     Dim intCount As Integer = 0

30:     If My.Computer.FileSystem.FileExists(PdfFile) = False Then Exit Function

40:     Dim document As PdfDocument = Nothing
50:     If TryPasswordProtectedPDF(document, PdfFile, correctPassword) = False Then Exit Function
        '//---------------------------------------------------------------------------
        '// Check if PDF has any attachment
        '//---------------------------------------------------------------------------
60:     If document Is Nothing Then Exit Function
70:     Dim strFullFileName As String = ""
80:     If document.EmbeddedFiles.Count > 0 Then
90:         For Each kvp In document.EmbeddedFiles
100:            intCount += 1
110:            Dim fileSpec = kvp.Value
120:            Dim file = fileSpec.EmbeddedFile
130:            strFullFileName = fncClearEndSlash(strFolder) & "\" & GetValidWindowsFileName(fileSpec.Name)
                '//---------------------------------------------------------------------------
                '// Extract the attachment and write it to a file
                '//---------------------------------------------------------------------------
140:            Using stream = file.OpenRead()
150:                Using fileStream = New FileStream(strFullFileName, FileMode.Create)
160:                    stream.CopyTo(fileStream)
170:                End Using
180:            End Using
190:        Next
200:    End If

        '//---------------------------------------------------------------------------
        '// Close the document
        '//---------------------------------------------------------------------------
210:    document.Close()
220:    document = Nothing
230:    Return intCount
        Exit Function
' On error the document is closed and the function returns 0, even if some attachments were
' already written to disk.
L0:
240:    If document IsNot Nothing Then document.Close()
250:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.GetAttachments")
    End Function

    ''' <summary>
    ''' Stamps "Page i of n" in 10-point Helvetica on every page at the corner set by
    ''' objGlobalSettings.intPageNumberLocation, 20 points in from the side and 10 from the top or
    ''' bottom. The origin is bottom left, so a top position subtracts margin and text height from
    ''' CropBox.Top. Example: with a 612-wide crop box and text 60 wide, centered x is (612 - 60) /
    ''' 2 = 276 and right x is 612 - 20 - 60 = 532.
    ''' </summary>
    Public Sub AddPageNumberToPdf(ByRef document As PdfDocument)
10:     On Error Resume Next
20:     Dim attachedPageNumberLeft As Integer = 20
30:     Dim attachedPageNumberTop As Integer = 10
40:     Dim attachedPageNumberRight As Integer = 20
50:     Dim attachedPageNumberBottom As Integer = 10

        ' A location outside 0 to 5 matches no case, so x and y keep their initial 0 and every
        ' label is drawn at the coordinate origin.
        Dim x As Double
        Dim y As Double
60:     Dim formattedText As PdfFormattedText = New PdfFormattedText()
70:     formattedText.FontFamily = New PdfFontFamily("Helvetica")
80:     formattedText.FontSize = 10

90:     Dim pageCount As Integer = document.Pages.Count
100:    Dim intIndex As Integer = 0
110:    For Each page As PdfPage In document.Pages
120:        intIndex = intIndex + 1
130:        formattedText.Clear()
140:        formattedText.Append($"Page {intIndex} of {pageCount}")

150:        Select Case objGlobalSettings.intPageNumberLocation
                ' With On Error Resume Next in force for the whole Sub, a failing measurement only
                ' skips its statement. The first failed DrawText clears the error and stops
                ' stamping, leaving later pages without numbers.
                Case 0 '//'Top Left
170:                x = attachedPageNumberLeft
180:                y = page.CropBox.Top - attachedPageNumberTop - formattedText.Height
190:            Case 1 '//'Top Center
200:                x = (page.CropBox.Width - formattedText.Width) / 2
210:                y = page.CropBox.Top - attachedPageNumberTop - formattedText.Height
220:            Case 2 '//'Top Right
230:                x = page.CropBox.Width - attachedPageNumberRight - formattedText.Width
240:                y = page.CropBox.Top - attachedPageNumberTop - formattedText.Height
250:            Case 3 '//'Bottom Left
260:                x = attachedPageNumberLeft
270:                y = attachedPageNumberBottom
280:            Case 4 '//'Bottom Center
290:                x = (page.CropBox.Width - formattedText.Width) / 2
300:                y = attachedPageNumberBottom
310:            Case 5 '//'Bottom Right
320:                x = page.CropBox.Width - attachedPageNumberRight - formattedText.Width
330:                y = attachedPageNumberBottom
340:        End Select

350:        On Error Resume Next
360:        page.Content.DrawText(formattedText, New PdfPoint(x, y))
370:        If Err.Number Then
380:            Err.Clear()
390:            Exit For
400:        End If
410:    Next

420:    Exit Sub
    End Sub

    ''' <summary>
    ''' Same layout as the Sub above, but the corner comes from intPageNumberLocation instead of the
    ''' settings. Returns True once at least one page was drawn; a document with no pages, or a
    ''' failure on the first page, returns False.
    ''' </summary>
    Public Function AddPageNumberToPdf(ByRef document As PdfDocument, intPageNumberLocation As Integer) As Boolean
10:     On Error GoTo L1
20:     Dim attachedPageNumberLeft As Integer = 20
30:     Dim attachedPageNumberTop As Integer = 10
40:     Dim attachedPageNumberRight As Integer = 20
50:     Dim attachedPageNumberBottom As Integer = 10
        Dim x As Double
        Dim y As Double
60:     Dim formattedText As PdfFormattedText = New PdfFormattedText()
70:     formattedText.FontFamily = New PdfFontFamily("Helvetica")
80:     formattedText.FontSize = 10

90:     Dim pageCount As Integer = document.Pages.Count
100:    Dim intIndex As Integer = 0
110:    For Each page As PdfPage In document.Pages
120:        intIndex = intIndex + 1
130:        formattedText.Clear()
140:        formattedText.Append($"Page {intIndex} of {pageCount}")

150:        Select Case intPageNumberLocation
                ' From the first pass on, On Error Resume Next replaces the L1 handler, so later
                ' errors never reach subGlobalErrorHandler and a failed draw only ends the loop.
                Case 0 '//'Top Left
170:                x = attachedPageNumberLeft
180:                y = page.CropBox.Top - attachedPageNumberTop - formattedText.Height
190:            Case 1 '//'Top Center
200:                x = (page.CropBox.Width - formattedText.Width) / 2
210:                y = page.CropBox.Top - attachedPageNumberTop - formattedText.Height
220:            Case 2 '//'Top Right
230:                x = page.CropBox.Width - attachedPageNumberRight - formattedText.Width
240:                y = page.CropBox.Top - attachedPageNumberTop - formattedText.Height
250:            Case 3 '//'Bottom Left
260:                x = attachedPageNumberLeft
270:                y = attachedPageNumberBottom
280:            Case 4 '//'Bottom Center
290:                x = (page.CropBox.Width - formattedText.Width) / 2
300:                y = attachedPageNumberBottom
310:            Case 5 '//'Bottom Right
320:                x = page.CropBox.Width - attachedPageNumberRight - formattedText.Width
330:                y = attachedPageNumberBottom
340:        End Select

350:        On Error Resume Next
360:        page.Content.DrawText(formattedText, New PdfPoint(x, y))
370:        If Err.Number Then
380:            Err.Clear()
390:            Exit For
400:        End If
410:        AddPageNumberToPdf = True
420:    Next
        Exit Function
' Reached only by an error raised before the loop, such as a document of Nothing, and then returns
' False.
L1:
480:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.AddPageNumberToPdf")
    End Function


    ''' <summary>
    ''' Draws the trimmed objGlobalSettings.strTitleCaption in 10-point Helvetica on every page:
    ''' centered at the top when intTitleCaptionLocation is 0, at the bottom for any other value. A
    ''' blank caption draws nothing. When blnInsertPageNumber is set and the page number uses the
    ''' same centered spot (location 1 for top, 4 for bottom), the caption moves to the left margin,
    ''' 20 points in, so the two labels do not overlap.
    ''' </summary>
    Public Sub AddTitleCaption(ByRef document As PdfDocument, ByVal blnInsertPageNumber As Boolean)
10:     On Error GoTo L0
20:     Dim attachedPageNumberLeft As Integer = 20
30:     Dim attachedPageNumberTop As Integer = 10
40:     Dim attachedPageNumberBottom As Integer = 10
50:     If Not Trim(objGlobalSettings.strTitleCaption) = "" Then
            Dim x As Double, y As Double
60:         Dim formattedText As PdfFormattedText = New PdfFormattedText()
70:         formattedText.FontFamily = New PdfFontFamily("Helvetica")
80:         formattedText.FontSize = 10
90:         formattedText.Append(Trim(objGlobalSettings.strTitleCaption))

100:        For Each page As PdfPage In document.Pages
110:            Select Case objGlobalSettings.intTitleCaptionLocation
                    ' The text is built once before the loop, so its Width and Height are the same
                    ' for every page and only the page's CropBox varies. Example: a 200-wide
                    ' caption on a 612-wide crop box starts at x = 206.
                    Case 0 '//'Top Center
130:                    x = (page.CropBox.Width - formattedText.Width) / 2
140:                    y = page.CropBox.Top - attachedPageNumberTop - formattedText.Height

150:                    If blnInsertPageNumber Then
160:                        If objGlobalSettings.intPageNumberLocation = 1 Then '//'Top Center
170:                            x = attachedPageNumberLeft
180:                        End If
190:                    End If
200:                Case Else '//'Bottom Center
210:                    x = (page.CropBox.Width - formattedText.Width) / 2
220:                    y = attachedPageNumberBottom

230:                    If blnInsertPageNumber Then
240:                        If objGlobalSettings.intPageNumberLocation = 4 Then '//'Bottom Center
250:                            x = attachedPageNumberLeft
260:                        End If
270:                    End If
280:            End Select

290:            On Error Resume Next
300:            page.Content.DrawText(formattedText, New PdfPoint(x, y))
310:            If Err.Number Then
320:                Err.Clear()
330:                Exit For
340:            End If
350:        Next
360:    End If

        Exit Sub
' Errors before the loop reach this handler; inside the loop On Error Resume Next is in force, and
' a failed draw just stops the stamping.
L0:
380:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.AddTitleCaption")
    End Sub

    ''' <summary>
    ''' Draws the image or the text of PDFWatermark, as its type says. Errors return False through the
    ''' handler.
    ''' </summary>
    Public Function AddWatermarkToPdf(ByRef document As PdfDocument, ByVal PDFWatermark As cWatermark) As Boolean
10:     On Error GoTo L0
20:     Dim blnResult As Boolean = False
30:     If PDFWatermark.WatermarkType = enWatermarkType.Image Then
40:         blnResult = AddWatermarkImageToPdf(document, PDFWatermark)
50:     Else
60:         blnResult = AddWatermarkTextToPdf(document, PDFWatermark)
70:     End If
        Return blnResult
        Exit Function
L0:
80:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.AddWatermarkToPdf")
    End Function

    ''' <summary>
    ''' Loads the image once and draws it on every page inside a new content group, centered on the
    ''' crop box. The group's fill opacity comes from watermarkFontOpacity as a percentage, so 40
    ''' becomes 0.4. Returns True after all pages; a load or draw error returns False through the
    ''' handler.
    ''' </summary>
    Public Function AddWatermarkImageToPdf(ByRef document As PdfDocument, ByVal PDFWatermark As cWatermark) As Boolean
10:     On Error GoTo L0
20:     Dim blnResult As Boolean = False
30:     Dim image As PdfImage = PdfImage.Load(PDFWatermark.WatermarkImagePath)

40:     Dim waterMarkContentGroup As PdfContentGroup
        ' Centering example: a 612 x 792 page with a 400 x 300 image gives x = 106 and y = 246.
        ' The guards differ by axis. x is reset to 50 only when negative, as with a 700-wide image
        ' giving -44, while y is reset to 50 whenever it falls below 50.
        Dim x As Double
        Dim y As Double

50:     x = 50
60:     y = 50
        '//---------------------------------------------------------------------------
        '// Add image to every page.
        '//---------------------------------------------------------------------------
70:     For Each page As PdfPage In document.Pages

80:         waterMarkContentGroup = page.Content.Elements.AddGroup()
90:         x = (page.CropBox.Width - image.Size.Width) / 2
100:        y = (page.CropBox.Height - image.Size.Height) / 2
110:        If x < 0 Then x = 50
120:        If y < 50 Then y = 50
130:        waterMarkContentGroup.DrawImage(image, New PdfPoint(x, y))
140:        waterMarkContentGroup.Format.Fill.Opacity = PDFWatermark.watermarkFontOpacity / 100.0

150:    Next
160:    image = Nothing
170:    waterMarkContentGroup = Nothing
180:    blnResult = True
190:    Return blnResult
        Exit Function

L0:
220:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.AddWatermarkImageToPdf")
    End Function

    ''' <summary>
    ''' Appends watermarkText joined with line feeds in the chosen font, size, color, weight, style
    ''' and opacity (percent divided by 100), then draws it once per page. For each page a matrix
    ''' centers the text, rotates it about its own center when the rotation is nonzero, and scales
    ''' it so the rotated box just fits the crop box. Returns True after all pages, False on error.
    ''' </summary>
    Public Function AddWatermarkTextToPdf(ByRef document As PdfDocument, ByVal PDFWatermark As cWatermark) As Boolean
10:     On Error GoTo L0
20:     Dim blnResult As Boolean = False

        Dim oSize As PdfSize
        ' Rebuilt for every page from the inverse of page.Transform, so that page's transform is
        ' undone first, and the translation, rotation and scaling added after it never carry over
        ' from the previous page.
        Dim oMatrix As PdfMatrix
        ' The text's unrotated rectangle, pushed through the matrix, gives the rotated corners
        ' whose extent sets the scale. Example: a 612 x 792 crop box and a transformed extent of
        ' 900 x 500 give scale = min(0.68, 1.584) = 0.68. An extent smaller than the page gives a
        ' scale above 1, which enlarges the text.
        Dim quad As PdfQuad
        Dim box As PdfRectangle
        Dim scale As Double

30:     Using watermarkText As PdfFormattedText = New PdfFormattedText()
            '//---------------------------------------------------------------------------
            '// Add text as watermark to every page.
            '//---------------------------------------------------------------------------
40:         watermarkText.FontFamily = New PdfFontFamily(PDFWatermark.FontName)
50:         watermarkText.FontSize = PDFWatermark.watermarkFontSize
60:         If PDFWatermark.blnBold Then
70:             watermarkText.FontWeight = PdfFontWeight.Bold
80:         End If
90:         If PDFWatermark.blnItalics Then
100:            watermarkText.FontStyle = PdfFontStyle.Italic
110:        End If
120:        watermarkText.Color = GetFontColorObjectFromIndexGembox(PDFWatermark.intFontColor)
130:        watermarkText.Opacity = PDFWatermark.watermarkFontOpacity / 100.0
140:        watermarkText.Append(String.Join(vbLf, PDFWatermark.watermarkText))
150:        For Each page As PdfPage In document.Pages

160:            oMatrix = page.Transform

170:            oMatrix.Invert()
180:            oSize = page.Size
            '//---------------------------------------------------------------------------
            '// Center the text. Matrices are applied in reverse order, so translation
            '// should be applied "before" the rotation.
            '//---------------------------------------------------------------------------
190:            oMatrix.Translate((oSize.Width - watermarkText.Width) / 2, (oSize.Height - watermarkText.Height) / 2)
            '//---------------------------------------------------------------------------
            '// Rotate the text.
            '//---------------------------------------------------------------------------
200:            If PDFWatermark.watermarkRotation Then oMatrix.Rotate(PDFWatermark.watermarkRotation, watermarkText.Width / 2, watermarkText.Height / 2)
            '//---------------------------------------------------------------------------
            '// Get the bounding box of the text.
            '//---------------------------------------------------------------------------
210:            quad = New PdfQuad(New PdfPoint(0, 0), New PdfPoint(watermarkText.Width, 0), New PdfPoint(watermarkText.Width, watermarkText.Height), New PdfPoint(0, watermarkText.Height))
220:            oMatrix.Transform(quad)
            '//---------------------------------------------------------------------------
            '// Scale the text to fit the page, while keeping the scale as high as possible.
            '// Scaling is done from center.
            '//---------------------------------------------------------------------------
230:            box = page.CropBox
240:            scale = Math.Min((box.Width / (quad.Right - quad.Left)), (box.Height / (quad.Top - quad.Bottom)))
250:            oMatrix.Scale(scale, scale, watermarkText.Width / 2, watermarkText.Height / 2)
255:            If Err.Number Then
257:                Err.Clear()
258:                Exit For
259:            End If
            '//---------------------------------------------------------------------------
            '// Draw text to its page content.
            '//---------------------------------------------------------------------------
260:            page.Content.DrawText(watermarkText, oMatrix)

270:        Next

280:        blnResult = True
290:    End Using
300:    Return blnResult
        Exit Function
' Any error in the per-page work jumps here, skipping the rest of the pages, and the function
' returns False.
L0:
320:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.AddWatermarkTextToPdf")
    End Function

    ''' <summary>
    ''' Numbers pages consecutively per template. The last number used is read from the registry key
    ''' "BATES_" plus BatesTemplateName, defaulting to batesStartAt - 1, and each page adds one
    ''' before drawing. The final number is written back, so the next call continues the series.
    ''' Example: batesStartAt 100 with no stored value, a 3-page document gets 100, 101, 102 and
    ''' stores 102. An empty document stores the value unchanged and returns True.
    ''' </summary>
    Public Function AddBatesToPdf(ByRef document As PdfDocument, ByVal PDFBates As cBate) As Boolean
        '//---------------------------------------------------------------------------
        '// Purpose: To watermark bates number starts with current bates number / batesStartAt
        '// 
        '//---------------------------------------------------------------------------
10:     On Error GoTo L0
        ' Runs after On Error GoTo L0 is set, so a registry or conversion failure here also goes
        ' to the handler and returns False.
        Dim intIndex As Integer = fNZ(ReadSettingFromRegistry("", "BATES_" & PDFBates.BatesTemplateName, PDFBates.batesStartAt - 1), vbInteger)
        Dim attachedPageNumberLeft As Integer = 20
        Dim attachedPageNumberTop As Integer = 10
        Dim attachedPageNumberRight As Integer = 20
        Dim attachedPageNumberBottom As Integer = 10

        Dim x As Double

        Dim y As Double

60:     Dim formattedText As PdfFormattedText = New PdfFormattedText()
70:     formattedText.FontFamily = New PdfFontFamily("Helvetica")
80:     formattedText.FontSize = 10
100:    formattedText.FontSize = PDFBates.batesFontSize
110:    formattedText.Color = GetFontColorObjectFromIndexGembox(PDFBates.intFontColor)

170:    Dim pageCount As Integer = document.Pages.Count

180:    For Each page As PdfPage In document.Pages
190:        intIndex = intIndex + 1
200:        formattedText.Clear()
210:        formattedText.Append(PDFBates.batesPrefix & GetBatesNumberFormat(PDFBates.batesDigits, intIndex) & PDFBates.batesSuffix)

220:        Select Case PDFBates.batesPlacement
                ' Any batesPlacement not listed here falls to Case Else at the bottom right. The
                ' text is prefix, zero-padded number and suffix, so prefix "DOC-", 6 digits and
                ' index 42 read "DOC-000042".
                Case enBatesPlacement.TopLeft '//'Top Left
240:                x = attachedPageNumberLeft
250:                y = page.CropBox.Top - attachedPageNumberTop - formattedText.Height
260:            Case enBatesPlacement.TopCenter '//'Top Center
270:                x = (page.CropBox.Width - formattedText.Width) / 2
280:                y = page.CropBox.Top - attachedPageNumberTop - formattedText.Height
290:            Case enBatesPlacement.TopRight '//'Top Right
300:                x = page.CropBox.Width - attachedPageNumberRight - formattedText.Width
310:                y = page.CropBox.Top - attachedPageNumberTop - formattedText.Height
320:            Case enBatesPlacement.BottomLeft '//'Bottom Left
330:                x = attachedPageNumberLeft
340:                y = attachedPageNumberBottom
350:            Case enBatesPlacement.BottomCenter '//'Bottom Center
360:                x = (page.CropBox.Width - formattedText.Width) / 2
370:                y = attachedPageNumberBottom
380:            Case Else '//'Bottom Right
390:                x = page.CropBox.Width - attachedPageNumberRight - formattedText.Width
400:                y = attachedPageNumberBottom
410:        End Select

420:        If Err.Number Then
430:            Err.Clear()
440:            Exit For
450:        End If
460:        page.Content.DrawText(formattedText, New PdfPoint(x, y))

480:    Next
490:    WriteSettingToRegistry("", "BATES_" & PDFBates.BatesTemplateName, intIndex)
500:    Return True


        Exit Function
' A failure part-way through leaves earlier pages stamped but stores no counter, so the next call
' hands out those numbers again.
L0:
510:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.AddBatesToPdf")
    End Function

    ''' <summary>
    ''' Signs with the certificate file at strSignaturePath, opened with strSignaturePassword; both
    ''' must be non-blank and the file must exist. The current action's setting must be nonzero
    ''' unless blnForce is set. With an existing signature image, the field is a visible 350 x 100
    ''' widget centered 10 points above the last page's bottom (x = 131 on a 612-wide page).
    ''' Otherwise it is added without page or rectangle. An optional certificate file supplies
    ''' validation info. Returns True only after Sign; a page-less document returns False.
    ''' </summary>
    Public Function AddSignatureToPdf(ByRef document As PdfDocument, Optional blnForce As Boolean = False) As Boolean
10:     On Error GoTo L1
20:     Dim blnResult As Boolean = False
30:     Dim blnApplySignature As Boolean = False
        '//---------------------------------------------------------------------------
        '// Check to see if signature is turned on or off during "MERGE to PDF" or
        '// "BURN" or "PRINT" action based on the options user selected in Setting.
        '// The "blnForce" parameter is for the "Stamp Form Data" option in frmSTP 
        '// and "Stamping Code Level View" form.
        '//---------------------------------------------------------------------------
40:     If Not blnForce Then

50:         Select Case ActionType
                ' Actions not listed leave blnApplySignature False, so nothing is signed and the
                ' result is False even when a certificate is configured.
                Case enActionType.Print, enActionType.PrintDirect, enActionType.PrintFacSimile
70:                 If objGlobalSettings.intSignaturePdfFileSystem Then
80:                     blnApplySignature = True
90:                 End If
100:            Case enActionType.PdfAppend
110:                If objGlobalSettings.intSignaturePdfAppended Then
120:                    blnApplySignature = True
130:                End If
140:            Case enActionType.PdfEmail
150:                If objGlobalSettings.intSignaturePdfEmailed Then
160:                    blnApplySignature = True
170:                End If
180:            Case enActionType.PdfAutomation
190:                If objGlobalSettings.intSignatureAutoPdf Then
200:                    blnApplySignature = True
210:                End If
220:            Case Else
230:        End Select

240:    Else
250:        blnApplySignature = True

260:    End If

270:    If Not Trim(objGlobalSettings.strSignaturePath) = "" And Not Trim(objGlobalSettings.strSignaturePassword) = "" Then
280:        blnResult = True
290:    End If

300:    blnResult = blnResult And blnApplySignature
310:    If blnResult Then
320:        If My.Computer.FileSystem.FileExists(Trim(objGlobalSettings.strSignaturePath)) Then

330:            Dim signatureField As PdfSignatureField = Nothing
340:            Dim lastPage As PdfPage = Nothing
350:            lastPage = document.Pages(document.Pages.Count - 1)
360:            If My.Computer.FileSystem.FileExists(Trim(objGlobalSettings.strSignatureImagePath)) Then
370:                signatureField = document.Form.Fields.AddSignature(lastPage, (lastPage.CropBox.Width - 350) / 2, 10, 350, 100)
380:                AddSignatureImage(signatureField)
390:            Else
400:                signatureField = document.Form.Fields.AddSignature()
410:            End If
420:            Dim privateKey As New PdfDigitalId(Trim(objGlobalSettings.strSignaturePath), Trim(objGlobalSettings.strSignaturePassword))

430:            Dim signer As PdfSigner = New PdfSigner(privateKey)
440:            If My.Computer.FileSystem.FileExists(Trim(objGlobalSettings.strSignatureCRTFile)) Then
450:                signer.ValidationInfo = New PdfSignatureValidationInfo(New PdfCertificate() {New PdfCertificate(Trim(objGlobalSettings.strSignatureCRTFile))}, Nothing, Nothing)
460:            End If
470:            signatureField.Sign(signer)
480:            AddSignatureToPdf = True

490:        End If

500:    End If
510:    Return AddSignatureToPdf
        Exit Function
L1:
550:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.AddSignatureToPdf")
    End Function

    ''' <summary>
    ''' Fills the appearance of the visible signature widget: text below the icon and centered,
    ''' reason and location from settings, and the current date and time when ImprintDateToSign is
    ''' set. The image at strSignatureImagePath becomes the icon. An error leaves the appearance
    ''' partly set and returns to the caller, which goes on to sign.
    ''' </summary>
    Private Sub AddSignatureImage(ByVal signatureField As PdfSignatureField)
10:     On Error GoTo L0
20:     Dim sign As PdfSignatureAppearance = signatureField.Appearance

30:     sign.TextPlacement = GemBox.Pdf.Annotations.PdfTextPlacement.Bottom ' location of the text; values from top: Left, Right, Bottom
40:     sign.TextExtent = 0.4 ' maximum percentage of icon scale to show the text; default is 0.95 (95%) that means that the text will be rendered only if the icon scale (screen / icon size) is lower that 20x or 5% of the size icon.
50:     sign.TextAlignment = PdfTextAlignment.Center
60:     sign.Font = New PdfFont("Helvetica", 0)

70:     sign.Reason = objGlobalSettings.SignatureReason
80:     sign.Location = objGlobalSettings.SignatureLocation
90:     If objGlobalSettings.ImprintDateToSign Then
100:        sign.Date = Now ' DateTime or DateTimeOffset with time zone info 
110:        sign.DateFormat = "yyyy-MM-dd HH:mm:ss" ' PDF-acceptable date format 
120:    Else
130:        sign.DateFormat = String.Empty ' disable showing the date in the text
140:    End If


150:    sign.Icon = PdfImage.Load(Trim(objGlobalSettings.strSignatureImagePath)) ' the pretty signature image
160:    sign.IconScaleCondition = PdfScaleCondition.AnisotropicOnlyIfSmaller ' scale the icon only if it is larger that the widget rectangle; by default the settings for the icon are set for best representation scaling according to icon and widget size ratio: http://help.gemboxsoftware.com/net-pdf-component/2018/articles/W_Pdf_PdfSignatureAppearance_O_IconScaleCondition.html 
170:    sign.IconAlignment = New PdfPoint(1, 0)
180:    Exit Sub
L0:
190:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.AddSignatureImage")
    End Sub

    ''' <summary>
    ''' Builds the encryption options from four settings that count as on only when exactly -1, VB's
    ''' True. EncryptContent starts from All, EmbeddedFiles and Metadata are ORed onto whatever is
    ''' there, and EncryptAll replaces the whole value. Example: only embedded files and metadata on
    ''' gives EmbeddedFiles Or Metadata; with every setting off the result is the enum's zero value.
    ''' </summary>
    Public Function GemBoxEncryptionOption() As PdfEncryptionOptions
10:     On Error GoTo L0
20:     Dim options As PdfEncryptionOptions
30:     If objGlobalSettings.intEncryptContent = -1 Then
40:         options = PdfEncryptionOptions.All
50:     End If
60:     If objGlobalSettings.intEncryptEmbeddedFiles = -1 Then options = options Or PdfEncryptionOptions.EmbeddedFiles
70:     If objGlobalSettings.intEncryptMetadata = -1 Then options = options Or PdfEncryptionOptions.Metadata
80:     If objGlobalSettings.intEncryptAll = -1 Then options = PdfEncryptionOptions.All
90:     Return options
        Exit Function
L0:
170:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.GemBoxEncryptionOption")
    End Function

    ''' <summary>
    ''' Combines the allowed rights into one flag value, each adding its own bit, so copy and
    ''' printing alone give ExtractingContent Or Printing. With nothing allowed the result is the
    ''' zero value. ApplyPasswordToPdf calls it only when the permissions password is non-empty.
    ''' </summary>
    Public Function GemBoxPermission(ByVal PDFSecurity As cSecurity) As PdfUserAccessPermissions
10:     On Error GoTo L0

20:     Dim permissions As PdfUserAccessPermissions
30:     If PDFSecurity.blnAllowAssembly Then permissions = PdfUserAccessPermissions.AssemblyDocument
40:     If PDFSecurity.blnAllowCopy Then permissions = permissions Or PdfUserAccessPermissions.ExtractingContent
50:     If PDFSecurity.blnAllowAnnotation Then permissions = permissions Or PdfUserAccessPermissions.AnnotatingAndFormFilling
60:     If PDFSecurity.blnAllowChanges Then permissions = permissions Or PdfUserAccessPermissions.ModifyingContents
70:     If PDFSecurity.blnAllowPrinting Then permissions = permissions Or PdfUserAccessPermissions.Printing
80:     If PDFSecurity.blnAllowQualityPrint Then permissions = permissions Or PdfUserAccessPermissions.GoodQualityPrinting
90:     If PDFSecurity.blnAllowAccessibility Then permissions = permissions Or PdfUserAccessPermissions.AccessibilitySupport
100:    If PDFSecurity.blnAllowFormFilling Then permissions = permissions Or PdfUserAccessPermissions.FillingFormFields
110:    Return permissions
        Exit Function
L0:
130:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.GemBoxPermission")
    End Function

    ''' <summary>
    ''' Called with two arguments, VB picks this overload over the one with optional parameters.
    ''' A failure is reported through the global error handler and may leave no file.
    ''' </summary>
    Public Sub CreateBlankPdf(ByVal outPdf As String, ByVal strContent As String)
        '//---------------------------------------------------------------------------
        '// Purpose: To create a blank PDF with a single line of text
        '// 
        '//---------------------------------------------------------------------------
        Dim intStartLine As Integer = 10
        ' intStartLine records the last step reached and is handed to the handler where other
        ' methods pass Erl(), so a report points at the step that failed.
        Try
            intStartLine = 20
            Dim document As PdfDocument = New PdfDocument()
            intStartLine = 30
            Dim page As PdfPage = document.Pages.Add()
            intStartLine = 40
            Dim options As PdfSaveOptions
            Dim x As Double, y As Double

            ' The text sits 100 points in from the left, and y subtracts the measured height so
            ' that the block's top, not its bottom, ends up 100 points below the crop box top.
            Using textToWriteMyText As PdfFormattedText = New PdfFormattedText()
                intStartLine = 50
                textToWriteMyText.FontFamily = New PdfFontFamily("Helvetica")
                intStartLine = 60
                textToWriteMyText.FontSize = 10
                intStartLine = 70
                textToWriteMyText.AppendLine(strContent)


                intStartLine = 80
                x = 100.0
                y = page.CropBox.Top - 100.0 - textToWriteMyText.Height

                intStartLine = 90
                page.Content.DrawText(textToWriteMyText, New PdfPoint(x, y))
                intStartLine = 100
            End Using
            ' Save the document.
            options = New PdfSaveOptions()
            intStartLine = 110
            document.Save(outPdf, options)
            intStartLine = 120
            document.Close()
            intStartLine = 130
            document = Nothing

            intStartLine = 140
        Catch ex As Exception
            intStartLine = 150
            subGlobalErrorHandler(ex.Message, Err.Number, intStartLine, "mPDF.CreateBlankPdf")
            intStartLine = 160
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same page layout as the two-argument overload, at 12 points. strContent comes
    ''' first. Next comes either strSourceFileName in extra-bold 12-point type or, when that is
    ''' empty, strAttachments in normal 11-point type. Font settings are changed before each
    ''' AppendLine so each line carries its own formatting, and a blank strAttachments still adds an
    ''' empty line. This overload runs only when at least one optional argument is passed.
    ''' </summary>
    Public Sub CreateBlankPdf(ByVal outPdf As String, ByVal strContent As String, Optional strSourceFileName As String = "", Optional strAttachments As String = "")
        '//---------------------------------------------------------------------------
        '// Purpose: To create a blank PDF with a single line of text
        '// 
        '//---------------------------------------------------------------------------
10:     On Error GoTo L0
20:     Dim document As PdfDocument = New PdfDocument()
30:     Dim page As PdfPage = document.Pages.Add()

40:     Using textToWriteMyText As PdfFormattedText = New PdfFormattedText()
50:         textToWriteMyText.FontFamily = New PdfFontFamily("Helvetica")
60:         textToWriteMyText.FontSize = 12
70:         textToWriteMyText.AppendLine(strContent)
80:         If Not strSourceFileName = "" Then

90:             textToWriteMyText.FontFamily = New PdfFontFamily("Helvetica")
100:            textToWriteMyText.FontSize = 12
110:            textToWriteMyText.FontWeight = PdfFontWeight.ExtraBold
120:            textToWriteMyText.AppendLine(strSourceFileName)
130:        Else
140:            textToWriteMyText.FontFamily = New PdfFontFamily("Helvetica")
150:            textToWriteMyText.FontSize = 11
160:            textToWriteMyText.FontWeight = PdfFontWeight.Normal
170:            textToWriteMyText.AppendLine(strAttachments)

180:        End If

190:        Dim x As Double = 100.0
200:        Dim y As Double = page.CropBox.Top - 100.0 - textToWriteMyText.Height

210:        page.Content.DrawText(textToWriteMyText, New PdfPoint(x, y))
220:    End Using
        ' Save the document.
230:    Dim options As PdfSaveOptions = New PdfSaveOptions()
240:    document.Save(outPdf, options)
250:    document.Close()
260:    document = Nothing
270:    Exit Sub
' Errors from any step, including the save, reach this handler.
L0:
280:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.CreateBlankPdf 2")
    End Sub

    ''' <summary>
    ''' Opens restrictedPdf into pdfObject, handling encryption through LoadingEncrypted. A
    ''' non-empty CorrectPassword is tried first without prompting; otherwise, or after a wrong one,
    ''' the user is prompted until a password works or the dialog is cancelled. On success
    ''' CorrectPassword receives the password used, so callers can reuse it. Returns False for a
    ''' missing file, a cancelled prompt or any load failure; after a failed load pdfObject, even
    ''' one the caller passed in, is closed and set to Nothing.
    ''' </summary>
    Public Function TryPasswordProtectedPDF(ByRef pdfObject As PdfDocument, ByVal restrictedPdf As String, Optional ByRef CorrectPassword As String = "", Optional blnReadOnly As Boolean = False) As Boolean
10:     Dim blnResult As Boolean = False
        ' Set only by cancelling the prompt; it forces a False result even if Load still returns a
        ' document.
        Dim blnPasswordProtected As Boolean = False
20:     Dim strPassword As String = CorrectPassword
30:     If My.Computer.FileSystem.FileExists(restrictedPdf) Then
40:         Dim objLoadOptions As PdfLoadOptions = New PdfLoadOptions()
50:         objLoadOptions.AuthorizationOnDocumentOpen = True
60:         objLoadOptions.ReadOnly = blnReadOnly
70:         AddHandler objLoadOptions.LoadingEncrypted, Sub(sender, e)
                                                            ' Loops within the one event. A stored password is
                                                            ' tried first, and an empty one shows frmPassword,
                                                            ' with the processing dialog losing TopMost so the
                                                            ' prompt can appear above it. Each rejected password
                                                            ' is cleared, reported in a message box and asked
                                                            ' for again.
                                                            Dim blnIncorrectPassword As Boolean
                                                            Do
                                                                If strPassword = "" Then
                                                                    If fProcessingDialog IsNot Nothing Then
                                                                        fProcessingDialog.TopMost = False
                                                                    End If
                                                                    Dim frmPassword As New frmPassword
                                                                    frmPassword.lblEnterPassword.Text = "'" & GetPdfNameWithoutTMP(restrictedPdf) & "' file is password-protected. Please enter a Password."
                                                                    frmPassword.BringToFront()
                                                                    frmPassword.TopMost = True
                                                                    If frmPassword.ShowDialog() = DialogResult.OK Then
                                                                        strPassword = frmPassword.tbPassword.Text
                                                                    Else
                                                                        ' Cancelling leaves strPassword empty, so the check
                                                                        ' below leaves the loop without calling SetPassword.
                                                                        blnPasswordProtected = True
                                                                        strPassword = ""
                                                                    End If
                                                                    If Not frmPassword Is Nothing Then
                                                                        frmPassword.Close()
                                                                    End If
                                                                    frmPassword = Nothing
                                                                End If

                                                                ' Cancel and an empty entry confirmed with OK both
                                                                ' leave here. Only cancel marks the result False
                                                                ' directly, so an empty OK depends on whether Load
                                                                ' then succeeds.
                                                                If String.IsNullOrEmpty(strPassword) Then
                                                                    Exit Do
                                                                End If
                                                                ' SetPassword reports whether the password was
                                                                ' accepted, and a False keeps the loop running.
                                                                blnIncorrectPassword = Not e.SetPassword(strPassword)
                                                                If blnIncorrectPassword Then
                                                                    strPassword = ""
                                                                    MsgBox("The password is incorrect, please try again", MsgBoxStyle.Critical)
                                                                End If
                                                            Loop While blnIncorrectPassword
                                                        End Sub
310:        Try
320:            pdfObject = PdfDocument.Load(restrictedPdf, objLoadOptions)
330:            CorrectPassword = strPassword
340:            If Not blnPasswordProtected Then blnResult = True
350:            If Not fProcessingDialog Is Nothing Then
360:                fProcessingDialog.TopMost = True
370:            End If
            Catch ex As GemBox.Pdf.Security.InvalidPdfPasswordException
390:            If Not pdfObject Is Nothing Then
400:                pdfObject.Close()
410:                pdfObject = Nothing
420:            End If
430:            blnResult = False
            Catch ex As Exception
450:            If Not pdfObject Is Nothing Then
460:                pdfObject.Close()
470:                pdfObject = Nothing
480:            End If
490:            blnResult = False
                ' A rejected or cancelled password is caught above and shows nothing more. Other
                ' failures show a message box with the inner exception's message when present,
                ' otherwise the outer one, then the subSendMessage notice.
                If ex.InnerException IsNot Nothing Then
                    MsgBox(ex.InnerException.Message)
                Else
                    MsgBox(ex.Message)
                End If
500:            subSendMessage("There was a problem processing the " & fncGetFileName(restrictedPdf) & " file." & vbNewLine & "It will be embedded instead if you had chosen to merge to one PDF.")
            End Try

        End If
520:    Return blnResult
    End Function

    ''' <summary>
    ''' Returns whatever TryPasswordProtectedPDF left in pdfObject, which is Nothing after a failed
    ''' load. OpenPassword is passed by reference, so the caller gets back the password that worked.
    ''' The Boolean result is dropped, so the returned document is the only sign of success.
    ''' </summary>
    Public Function LoadPdfFile(ByVal pdfParentFile As String, ByRef OpenPassword As String, ByVal blnReadOnly As Boolean) As PdfDocument
        '//---------------------------------------------------------------------------
        '// Purpose: To refactor reading PDF file with password protection.
        '//---------------------------------------------------------------------------
10:     On Error GoTo L0
30:     Dim pdfObject As PdfDocument = Nothing
50:     TryPasswordProtectedPDF(pdfObject, pdfParentFile, OpenPassword, blnReadOnly)
90:     Return pdfObject
        Exit Function
L0:
110:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.LoadPdfFile")

    End Function


    ''' <summary>
    ''' Maps a paper name to its System.Printing media size by exact, case-sensitive match, so "a4"
    ''' or any unknown name falls back to ISOA4. "B5" maps to the JIS size while "B4" maps to the
    ''' ISO size.
    ''' </summary>
    Public Function GetPageMediaSizeName(ByVal PageName As String) As System.Printing.PageMediaSizeName
10:     On Error GoTo L0
20:     Dim PageMediaName As System.Printing.PageMediaSizeName
30:     Select Case (PageName)
            Case "Letter"
50:             PageMediaName = System.Printing.PageMediaSizeName.NorthAmericaLetter
60:         Case "Tabloid"
70:             PageMediaName = System.Printing.PageMediaSizeName.NorthAmericaTabloid
80:         Case "Legal"
90:             PageMediaName = System.Printing.PageMediaSizeName.NorthAmericaLegal
100:        Case "Statement"
110:            PageMediaName = System.Printing.PageMediaSizeName.NorthAmericaStatement
120:        Case "Executive"
130:            PageMediaName = System.Printing.PageMediaSizeName.NorthAmericaExecutive
140:        Case "A3"
150:            PageMediaName = System.Printing.PageMediaSizeName.ISOA3
160:        Case "A4"
170:            PageMediaName = System.Printing.PageMediaSizeName.ISOA4
180:        Case "A5"
190:            PageMediaName = System.Printing.PageMediaSizeName.ISOA5
200:        Case "A6"
210:            PageMediaName = System.Printing.PageMediaSizeName.ISOA6
220:        Case "B4"
230:            PageMediaName = System.Printing.PageMediaSizeName.ISOB4
240:        Case "B5"
250:            PageMediaName = System.Printing.PageMediaSizeName.JISB5
260:        Case "Folio"
270:            PageMediaName = System.Printing.PageMediaSizeName.OtherMetricFolio
280:        Case "Quarto"
290:            PageMediaName = System.Printing.PageMediaSizeName.NorthAmericaQuarto
300:        Case "Standard9x11"
310:            PageMediaName = System.Printing.PageMediaSizeName.NorthAmerica9x11
320:        Case "Standard10x11"
330:            PageMediaName = System.Printing.PageMediaSizeName.NorthAmerica10x11
340:        Case "Standard10x14"
350:            PageMediaName = System.Printing.PageMediaSizeName.NorthAmerica10x14
360:        Case "Standard11x17"
370:            PageMediaName = System.Printing.PageMediaSizeName.NorthAmerica11x17
380:        Case "Note"
390:            PageMediaName = System.Printing.PageMediaSizeName.NorthAmericaNote
400:        Case Else
410:            PageMediaName = System.Printing.PageMediaSizeName.ISOA4
420:    End Select
430:    Return PageMediaName
        Exit Function
L0:
440:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.GetPageMediaSizeName")
    End Function

    ''' <summary>
    ''' Renders one page, with intPageNumber counted from 0 (the title adds 1), to a PNG in the temp
    ''' folder at 200 dpi and 800 pixels wide. The temp file is named from GenerateRandomString(7).
    ''' The page is shown in a modal frmViewPage, then the image is disposed, the form closed and
    ''' the file deleted. A document of Nothing returns at once.
    ''' </summary>
    Public Sub ViewPdfPage(ByVal originalPdfDoc As PdfDocument, ByVal intPageNumber As Integer, ByVal PdfFileName As String)
10:     On Error GoTo L0
20:     If originalPdfDoc Is Nothing Then Exit Sub
30:     Dim frmView As New frmViewPage
40:     Dim saveOptions As ImageSaveOptions = New ImageSaveOptions(ImageSaveFormat.Png)

50:     saveOptions.PageNumber = intPageNumber
60:     saveOptions.DpiX = 200
70:     saveOptions.DpiY = 200
80:     saveOptions.Width = 800

90:     Dim strTempFile As String = ""
100:    strTempFile = fncClearEndSlash(fncGetTempPath()) & "\" & GenerateRandomString(7) & ".png"

110:    originalPdfDoc.Save(strTempFile, saveOptions)

        ' Read through a stream (Mono's GDI+ opens files by their name as given, "\" and all) and
        ' shown from a copy, which holds no lock on the file.
        Using objStream As IO.Stream = IO.File.OpenRead(strTempFile), objImage As Image = Drawing.Image.FromStream(objStream)
120:        frmView.picPage.Image = New Bitmap(objImage)
        End Using

130:    frmView.picPage.SizeMode = PictureBoxSizeMode.AutoSize

140:    frmView.Text = PdfFileName & " - Page Number #" & intPageNumber + 1

150:    frmView.ShowDialog()
160:    frmView.picPage.Image.Dispose()
170:    frmView.Close()
180:    frmView = Nothing
190:    On Error Resume Next

200:    DeleteFileIOWithoutConfirmation(strTempFile)
        ' Delete errors are ignored.
        Err.Clear()
        Exit Sub
' An error before the delete step leaves the temporary PNG on disk.
L0:
210:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mPDF.ViewPdfPage")
    End Sub

    ''' <summary>
    ''' Runs on the UI thread, called through Invoke by a thumbnail worker. Adds a batch of page
    ''' thumbnails to ilPages, whose index 0 is the designer's "empty" image, and gives the list item
    ''' at 0-based index n, from intImageKey on, image n + 1 under the key CStr(n + 1). Returns the
    ''' index after the batch.
    ''' </summary>
    Public Function AddPageImagesAfterEmpty(ByVal lvPages As ListView, ByVal ilPages As ImageList, ByVal images As Image(), ByVal intImageKey As Integer) As Integer
        ' Images land after what ilPages already holds, so the keys only line up when ilPages
        ' holds exactly intImageKey + 1 images beforehand. Example: with just the empty image and
        ' intImageKey 0, a batch of three goes to positions 1 to 3, and items 0 to 2 get keys "1"
        ' to "3". The call returns 3, and the next batch's images go to positions 4 onward.
        ilPages.Images.AddRange(images)
        For Each img As Image In images
            ' SetKeyName indexes the image list while Items indexes the list view, so lvPages must
            ' already hold an item for every index in the batch, or Items throws.
            ilPages.Images.SetKeyName(intImageKey + 1, CStr(intImageKey + 1))
            lvPages.Items.Item(intImageKey).ImageKey = CStr(intImageKey + 1)
            intImageKey += 1
        Next
        Return intImageKey
    End Function

    ''' <summary>
    ''' Runs on the UI thread, called through Invoke by a thumbnail worker. Adds a batch of page
    ''' thumbnails to ilPages and gives the list item at 0-based index n, from intImageKey on, the
    ''' image key CStr(n). The first batch also shows ilPages in place of the blank image list.
    ''' Returns the index after the batch.
    ''' </summary>
    Public Function AddPageImages(ByVal lvPages As ListView, ByVal ilPages As ImageList, ByVal images As Image(), ByVal StartPage As Integer, ByVal intImageKey As Integer) As Integer
        ' New images land at the end of ilPages, so their positions match intImageKey onward only
        ' when ilPages held exactly intImageKey images before the call. Example: a first batch of
        ' 50 with StartPage 1 and intImageKey 0 takes keys "0" to "49" and returns 50.
        ilPages.Images.AddRange(images)
        ' StartPage 1 marks the first batch; later batches leave LargeImageList as the first batch
        ' set it.
        If StartPage = 1 Then
            lvPages.LargeImageList = ilPages
        End If
        For Each img As Image In images
            ilPages.Images.SetKeyName(intImageKey, CStr(intImageKey))
            ' lvPages must already hold an item at each index in the batch; a missing one makes
            ' Items throw.
            lvPages.Items(intImageKey).ImageKey = CStr(intImageKey)
            intImageKey = intImageKey + 1
        Next
        Return intImageKey
    End Function

    ''' <summary>
    ''' Pairs a name with raw byte content through two plain auto-properties with no validation.
    ''' </summary>
    Public Class FileContent
        Public Property Name As String
        Public Property Content As Byte()
    End Class
End Module
