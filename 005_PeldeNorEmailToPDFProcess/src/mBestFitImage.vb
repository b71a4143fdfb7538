' Loads an image file through FreeImage, shrinks it to fit a box while keeping its aspect ratio,
' and returns the pixel size to use through ByRef width and height arguments. It also returns a
' file path: the original path when IsWebImages accepts the file, otherwise a PNG copy written to
' the temp folder. ScaleImage does all resizing, GetImageSize turns a numeric paper code into a
' SelectPdf page size for ProcessImageToPNG, and ReadImageWidth reads dimensions with
' System.Drawing instead of FreeImage. An empty path means the image could not be loaded.
Imports System.IO
Imports PeldeNor.EmailToPDFHelper
Imports FreeImageAPI


Public Module mBestFitImage

    ''' <summary>
    ''' GetBestFitSize fits every image into this box, 604 wide by 907 high.
    ''' </summary>
    Private Const FIXED_WIDTH As Single = 604
    Private Const FIXED_HEIGHT As Single = 907

    ''' <summary>
    ''' On Error Resume Next at label 50 lets a failed load leave m_bmp as Nothing; the function
    ''' then returns "" and bestFitWidth and bestFitHeight are left unset. intOriginalSizeImage 0
    ''' first scales the image to the page size from intPaperSize. Any result reaching 1580 wide or
    ''' 1008 high is then fitted into 1580x1008. Example: 2000x1000 becomes 1580x790.
    ''' </summary>
    Public Function ProcessImageToPNG(ByVal strImagePath As String, ByRef bestFitWidth As Integer, ByRef bestFitHeight As Integer, Optional intOriginalSizeImage As Integer = -2, Optional intPaperSize As Integer = -2) As String
10:     On Error GoTo Error_Handler
30:     Dim strNewImagePath As String = ""
40:     Dim m_bmp As Drawing.Bitmap = Nothing

50:     On Error Resume Next
60:     If IsFreeImageRAW(strImagePath) Then
70:         m_bmp = FreeImageAPI.FreeImage.LoadBitmap(strImagePath, FreeImageAPI.FREE_IMAGE_LOAD_FLAGS.RAW_DISPLAY, FREE_IMAGE_FORMAT.FIF_RAW)
80:         If Err.Number <> 0 Then
                ' If the full RAW decode raised an error, the RAW file is loaded again using its
                ' embedded preview.
                On Error Resume Next
110:            m_bmp = FreeImageAPI.FreeImage.LoadBitmap(strImagePath, FreeImageAPI.FREE_IMAGE_LOAD_FLAGS.RAW_PREVIEW, FREE_IMAGE_FORMAT.FIF_RAW)
120:        End If
130:    Else
140:        Dim m_LoadFormat As FREE_IMAGE_FORMAT
150:        Dim flag As New FREE_IMAGE_LOAD_FLAGS
160:        m_LoadFormat = mFreeImage.getFreeImageFormat(strImagePath, flag)
170:        m_bmp = FreeImageAPI.FreeImage.LoadBitmap(strImagePath, FreeImageAPI.FREE_IMAGE_LOAD_FLAGS.DEFAULT, m_LoadFormat)
180:    End If
190:    If Not m_bmp Is Nothing Then

200:        If intOriginalSizeImage = -2 Then
                ' The default -2 is treated as 1, which keeps the image's own pixel size and skips
                ' the paper step.
                intOriginalSizeImage = 1
            End If

210:        If intOriginalSizeImage = 0 Then
                '----------------- resize image to match paper or resize paper to match image
                '----------------------------------------------------------------------------------------

                ' get original paper size from enum PdfPageSize value
220:            Dim objImageSize As SelectPdf.PdfCustomPageSize = Nothing
230:            objImageSize = GetImageSize(intPaperSize)

240:            Dim objScaledBmp As Drawing.Bitmap = DirectCast(ScaleImage(m_bmp, objImageSize.Height, objImageSize.Width), Drawing.Bitmap)
                ' New Bitmap(image, w, h) draws an independent copy, so the original can be
                ' disposed before the reference is replaced.
                m_bmp.Dispose()
                m_bmp = objScaledBmp

250:            objImageSize = Nothing
260:        End If

270:        bestFitWidth = CInt(m_bmp.Width)
280:        bestFitHeight = CInt(m_bmp.Height)
290:        If bestFitWidth >= 1580 Or bestFitHeight >= 1008 Then
300:            Dim pdfRect As New RectangleF(0.0F, 0.0F, 1580, 1008)
310:            Dim objCappedBmp As Drawing.Bitmap = DirectCast(ScaleImage(m_bmp, pdfRect.Height, pdfRect.Width), Drawing.Bitmap)
                ' Releases the larger bitmap once the capped copy exists; the ByRef sizes are then
                ' re-read from the capped image.
                m_bmp.Dispose()
                m_bmp = objCappedBmp
320:            pdfRect = Nothing
330:            bestFitWidth = CInt(m_bmp.Width)
340:            bestFitHeight = CInt(m_bmp.Height)
350:        End If

            ' take a copy from original image, only change pdfpagesettings depending on prior image size
360:        If IsWebImages(strImagePath) = True Then
370:            strNewImagePath = strImagePath
380:        Else
390:            strNewImagePath = ConvertToPNG(m_bmp)
400:        End If

410:        On Error Resume Next
420:        m_bmp.Dispose()
430:        m_bmp = Nothing
440:        Err.Clear()
450:    End If
460:    Err.Clear()
470:    Return strNewImagePath
480:    Exit Function
' Appends the file path to the message so the failing image can be identified.
Error_Handler:
490:    subGlobalErrorHandler(Err.Description & vbNewLine & "file=" & strImagePath, Err.Number, Erl(), "mBestFitImage.ProcessImageToPNG")
    End Function

    ''' <summary>
    ''' Works like ProcessImageToPNG but has no RAW handling and no paper step, and always fits the
    ''' image into FIXED_WIDTH by FIXED_HEIGHT. Example: 800x600 becomes 604x453, while 400x300 is
    ''' kept as it is.
    ''' </summary>
    Public Function GetBestFitSize(ByVal strImagePath As String, ByRef bestFitWidth As Integer, ByRef bestFitHeight As Integer) As String
10:     On Error GoTo Error_Handler
30:     Dim strNewImagePath As String = ""

40:     Dim m_LoadFormat As FREE_IMAGE_FORMAT
50:     Dim m_bmp As Drawing.Bitmap
60:     Dim flag As New FREE_IMAGE_LOAD_FLAGS
70:     m_LoadFormat = mFreeImage.getFreeImageFormat(strImagePath, flag)
80:     m_bmp = FreeImageAPI.FreeImage.LoadBitmap(strImagePath, FreeImageAPI.FREE_IMAGE_LOAD_FLAGS.DEFAULT, m_LoadFormat)
90:     If Not m_bmp Is Nothing Then
100:        Dim objScaledBmp As Drawing.Bitmap = DirectCast(ScaleImage(m_bmp, FIXED_HEIGHT, FIXED_WIDTH), Drawing.Bitmap)
            m_bmp.Dispose()
            m_bmp = objScaledBmp
110:        bestFitWidth = CInt(m_bmp.Width)
120:        bestFitHeight = CInt(m_bmp.Height)

            ' take a copy from original image, only change pdfpagesettings depending on prior image size
130:        If mFileFormats.IsWebImages(strImagePath) = True Then
140:            strNewImagePath = strImagePath
150:        Else
160:            strNewImagePath = ConvertToPNG(m_bmp)
170:        End If

180:        On Error Resume Next
190:        m_bmp.Dispose()
200:        m_bmp = Nothing
210:        Err.Clear()
220:    End If

230:    Return strNewImagePath
240:    Exit Function
Error_Handler:
250:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "DocumentProcess.GetBestFitSize")
    End Function

    ''' <summary>
    ''' Saves with default PNG compression under a 7-character random name in the temp folder.
    ''' fncClearEndSlash trims the folder's trailing slash so exactly one backslash separates the
    ''' folder and the name. The file is not removed here. On failure the error is logged and the
    ''' function returns Nothing.
    ''' </summary>
    Public Function ConvertToPNG(ByVal m_bmp As Drawing.Bitmap) As String
10:     On Error GoTo Error_Handler
        Dim strPngFullName As String
20:     strPngFullName = mPDFMerger.fncClearEndSlash(mFileHandling.GetWindowsTempEpoFolder) & "\" & mFileHandling.GenerateRandomString(7) & ".png"
30:     FreeImageAPI.FreeImage.SaveBitmap(m_bmp, strPngFullName, FREE_IMAGE_SAVE_FLAGS.PNG_Z_DEFAULT_COMPRESSION)
40:     Return strPngFullName
        Exit Function
Error_Handler:
60:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mBestFitImage.ConvertToPNG")
    End Function
    ''' <summary>
    ''' Fits the image inside TargetWidth x TargetHeight keeping its aspect ratio and never enlarges
    ''' it. Width is first derived from the target height and clamped to the target width if too
    ''' wide. Example: 640x1600 into 604x907 gives width 363 and height 907. Example: 2000x1000 into
    ''' 1580x1008 derives width 2016, clamps it to 1580 and sets height 790. An image already within
    ''' both limits keeps its own size.
    ''' </summary>
    Public Function ScaleImage(ByVal OldImage As Drawing.Image, ByVal TargetHeight As Integer, ByVal TargetWidth As Integer) As Drawing.Image
        ' Provides function to right size image
        ' Gets passed image, new height and width, returns the new image
10:     On Error GoTo ErrorHandler
        Dim intHgt As Integer
        Dim intWid As Integer

20:     intHgt = TargetHeight
        ' Calculate the ratio change between the original image and the desired image and then calculate the new width
30:     intWid = CInt((intHgt / OldImage.Height) * OldImage.Width)
40:     If OldImage.Width > TargetWidth Then
50:         If intWid > TargetWidth Then
60:             intWid = TargetWidth
70:             intHgt = CInt((intWid / OldImage.Width) * OldImage.Height)
80:         End If
90:     Else
            If OldImage.Height <= TargetHeight Then
100:            intWid = OldImage.Width
110:            intHgt = OldImage.Height
            End If
120:    End If

        ' The new image is returned.
130:    Return New Drawing.Bitmap(OldImage, intWid, intHgt)

        Exit Function

ErrorHandler:
140:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "DocumentProcess.ScaleImage")
        ' Callers' DirectCast of Nothing also gives Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' validateImageData False reads the image header without fully validating the pixel data. The
    ''' nested Using keeps the stream open for as long as the image needs it. Any error, such as a
    ''' missing file, returns False and leaves TiffWidth and TiffHeight unchanged.
    ''' </summary>
    Public Function ReadImageWidth(ByVal strImageFile As String, ByRef TiffWidth As Single, ByRef TiffHeight As Single) As Boolean
10:     On Error GoTo Error_Handler
        ' if we cant chek the dimnsions because file cant be found
        ' give it false

20:     Using fs As New FileStream(strImageFile, FileMode.Open, FileAccess.Read)
30:         Using img As Drawing.Image = Drawing.Image.FromStream(fs, False, False)
40:             TiffWidth = img.Size.Width
50:             TiffHeight = img.Size.Height
60:         End Using
70:     End Using
80:     Return True
        Exit Function

Error_Handler:
100:    Err.Clear()
110:    Return False
    End Function
    ''' <summary>
    ''' Maps the listed integer codes to SelectPdf page sizes. Any unlisted code, including the
    ''' default -2, gives A4.
    ''' </summary>
    Public Function GetImageSize(Optional intPaperSize As Integer = -2) As SelectPdf.PdfCustomPageSize

10:     On Error GoTo Error_Handler
20:     Dim objImageSize As SelectPdf.PdfCustomPageSize


30:     Select Case intPaperSize


            Case 2
40:             objImageSize = SelectPdf.PdfCustomPageSize.Letter
70:         Case 19
80:             objImageSize = SelectPdf.PdfCustomPageSize.Ledger
90:         Case 4
100:            objImageSize = SelectPdf.PdfCustomPageSize.Legal
130:        Case 6
140:            objImageSize = SelectPdf.PdfCustomPageSize.A3
150:        Case 7
160:            objImageSize = SelectPdf.PdfCustomPageSize.A4
170:        Case 9
180:            objImageSize = SelectPdf.PdfCustomPageSize.A5
190:        Case 10
200:            objImageSize = SelectPdf.PdfCustomPageSize.B4
210:        Case 11
220:            objImageSize = SelectPdf.PdfCustomPageSize.B5
230:        Case 20
240:            objImageSize = SelectPdf.PdfCustomPageSize.Note
250:        Case 1
260:            objImageSize = SelectPdf.PdfCustomPageSize.Letter11x17
270:        Case Else
280:            objImageSize = SelectPdf.PdfCustomPageSize.A4
290:    End Select

300:    Return objImageSize

        Exit Function
Error_Handler:
320:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mSupportingFunctions.GetImageSize")
        Return Nothing
    End Function

End Module
