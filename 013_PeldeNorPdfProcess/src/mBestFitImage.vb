' Loads image files through FreeImage and rewrites them as PNG copies in a temp folder, and
' supplies helpers that fit an image into a target box, read its dimensions, and map paper-size
' codes to GemBox paper types. ProcessImageToPNG picks a load path by file type, then hands the
' bitmap to ConvertToPNG, which names and saves the temp file. ScaleImage and GetThumbailSize
' apply the same fitting rule, one returning a resized bitmap and the other only the numbers.
' Except in ReadImageWidth, failures are logged by subGlobalErrorHandler and the function returns
' its type's default.
Imports System.Runtime.InteropServices
Imports FreeImageAPI
Imports PeldeNor.PdfHelper

Public Module mBestFitImage
    Public Function ProcessImageToPNG(strImagePath As String) As String

10:     On Error GoTo ErrorHandler

30:     Dim strTempPath As String = ""
40:     Dim m_bmpImageStream As Bitmap = Nothing


60:     If mFileExtension.IsFreeImageRAW(strImagePath) Then
            ' A failed RAW_DISPLAY decode is suppressed so m_bmpImageStream stays Nothing and the
            ' embedded preview can be tried next.
            On Error Resume Next
70:         m_bmpImageStream = FreeImageAPI.FreeImage.LoadBitmap(strImagePath, FreeImageAPI.FREE_IMAGE_LOAD_FLAGS.RAW_DISPLAY, FreeImageAPI.FREE_IMAGE_FORMAT.FIF_RAW)


80:         If m_bmpImageStream Is Nothing Then
                ' The second attempt reads the file's preview image instead of the full RAW data;
                ' if it also fails the bitmap stays Nothing and an empty path is returned.
                On Error Resume Next
110:            m_bmpImageStream = FreeImageAPI.FreeImage.LoadBitmap(strImagePath, FreeImageAPI.FREE_IMAGE_LOAD_FLAGS.RAW_PREVIEW, FreeImageAPI.FREE_IMAGE_FORMAT.FIF_RAW)

            Else
                ' The full decode succeeded, so normal error routing is restored for the
                ' conversion step.
                On Error GoTo ErrorHandler
120:        End If

130:    Else
140:        Dim eFormat As FREE_IMAGE_FORMAT

150:        Dim dexFlags As FREE_IMAGE_LOAD_FLAGS = FREE_IMAGE_LOAD_FLAGS.DEFAULT

160:        eFormat = getFreeImageFormat(strImagePath, dexFlags)
170:        m_bmpImageStream = FreeImage.LoadBitmap(strImagePath, FREE_IMAGE_LOAD_FLAGS.DEFAULT, eFormat)
180:    End If


190:    If Not (m_bmpImageStream Is Nothing) Then


390:        strTempPath = ConvertToPNG(m_bmpImageStream)

410:        On Error Resume Next
420:        m_bmpImageStream.Dispose()
430:        m_bmpImageStream = Nothing
440:        Err.Clear()

450:    End If

470:    Return strTempPath
480:    Exit Function

' The file path is appended to the message; after logging the function ends without a Return, so
' callers get Nothing here, unlike the empty string returned when no bitmap loaded.
ErrorHandler:
490:    subGlobalErrorHandler(Err.Description & vbCrLf & _
            "file=" & strImagePath, Err.Number, Erl, "mBestFitImage.ProcessImageToPNG")
    End Function





    ''' <summary>
    ''' Writes the bitmap to a new PNG in the temp folder and returns its full path; the caller
    ''' keeps the bitmap and disposes it, as ProcessImageToPNG does.
    ''' </summary>
    Public Function ConvertToPNG(m_bmp As Bitmap) As String
10:     On Error GoTo ErrorHandler

20:     Dim tSrcFolder As String = fncClearEndSlash(mFileHandling.GetWindowsTempEpoFolder)
        ' fncClearEndSlash strips any trailing slash so that exactly one separator sits between
        ' folder and the random 7-character name.
        Dim tFileJpeg As String = "\" + mFileHandling.GenerateRandomString(7) + ".png"
        Dim tTempPath As String = tSrcFolder + tFileJpeg

30:     FreeImageAPI.FreeImage.SaveBitmap(m_bmp, tTempPath, FREE_IMAGE_SAVE_FLAGS.PNG_Z_DEFAULT_COMPRESSION)


40:     Return tTempPath

ErrorHandler:
60:     subGlobalErrorHandler(Err.Description,
            Err.Number,
            Erl, "mBestFitImage.ConvertToPNG")
    End Function
    ''' <summary>
    ''' Same naming scheme for a native FreeImage handle, saved through FreeImage.Save with an
    ''' explicit PNG format; the distinct routine name in the handler separates its log entries from
    ''' the Bitmap overload.
    ''' </summary>
    Public Function ConvertToPNG(m_bmp As Nullable(Of FIBITMAP)) As String
10:     On Error GoTo ErrorHandler

20:     Dim tSrcFolder As String = fncClearEndSlash(mFileHandling.GetWindowsTempEpoFolder)
        Dim tFileJpeg As String = "\" + mFileHandling.GenerateRandomString(7) + ".png"
        Dim tTempPath As String = tSrcFolder + tFileJpeg


        FreeImageAPI.FreeImage.Save(FREE_IMAGE_FORMAT.FIF_PNG, m_bmp, tTempPath, FREE_IMAGE_SAVE_FLAGS.PNG_Z_DEFAULT_COMPRESSION)

40:     Return tTempPath

ErrorHandler:
60:     subGlobalErrorHandler(Err.Description,
            Err.Number,
            Erl, "mBestFitImage.ConvertToPNG_Stream")
    End Function

    ''' <summary>
    ''' Height starts at the target and width follows the aspect ratio; / yields a Double, so the
    ''' ratio is not truncated before rounding. Example: a 2000-wide, 1000-high source into 600 wide
    ''' by 500 high gives width 1000, which exceeds 600, so width becomes 600 and height
    ''' 600/2000*1000 = 300. When the source width is within the target width, the original size is
    ''' kept.
    ''' </summary>
    Public Function ScaleImage(ByVal OldImage As Image, ByVal TargetHeight As Integer, ByVal TargetWidth As Integer) As Image

10:     On Error GoTo ErrorHandler

        Dim NewHeight, NewWidth As Integer
        Dim ImageCanvas As Bitmap

        ' Initialize Height of the new image.  
20:     NewHeight = TargetHeight

        ' Calculate ratio of new image vs. old image, and use this ratio to determine
        ' width of the new image.
        ' Height and width will vary based on ratio of image placement.

30:     NewWidth = NewHeight / OldImage.Height * OldImage.Width
40:     If OldImage.Width > TargetWidth Then
50:         If NewWidth > TargetWidth Then
60:             NewWidth = TargetWidth
70:             NewHeight = NewWidth / OldImage.Width * OldImage.Height
80:         End If
90:     Else
100:        NewWidth = OldImage.Width
110:        NewHeight = OldImage.Height
120:    End If

        ' Initialize the image to be returned to the screen to fill as much space as possible.
130:    ImageCanvas = New Bitmap(OldImage, NewWidth, NewHeight)

        ' The new Bitmap belongs to the caller; the source image is left undisposed.
        Return ImageCanvas

' After logging, the function returns Nothing.
ErrorHandler:
140:    subGlobalErrorHandler(Err.Description, _
            Err.Number, _
            Erl, "mBestFitImage.ScaleImage")

    End Function


    ''' <summary>
    ''' Computes the same size as ScaleImage without creating a bitmap; the early Exit Sub replaces
    ''' ScaleImage's Else branch, so an 800-wide, 1600-high source in a 600 by 500 box yields 250 by
    ''' 500 in both. On error the ByRef values keep whatever was assigned before the failure.
    ''' </summary>
    Public Sub GetThumbailSize(ByVal OldImage As Image, ByVal TargetHeight As Integer, ByVal TargetWidth As Integer,
                               ByRef NewWidth As Integer, ByRef NewHeight As Integer)

10:     On Error GoTo ErrorHandler

        ' Initialize Height of the new image.  
20:     NewHeight = TargetHeight

        ' Calculate ratio of new image vs. old image, and use this ratio to determine
        ' width of the new image.
        ' Height and width will vary based on ratio of image placement.

30:     NewWidth = NewHeight / OldImage.Height * OldImage.Width
40:     If OldImage.Width > TargetWidth Then
50:         If NewWidth > TargetWidth Then
60:             NewWidth = TargetWidth
70:             NewHeight = NewWidth / OldImage.Width * OldImage.Height
80:         End If

90:         Exit Sub    ' Return  

        End If

100:    NewWidth = OldImage.Width
110:    NewHeight = OldImage.Height

120:    Exit Sub
ErrorHandler:
140:    subGlobalErrorHandler(Err.Description, _
            Err.Number, _
            Erl, "mBestFitImage.GetThumbailSize")

    End Sub

    ''' <summary>
    ''' Reads only the dimensions, opening the file read-only and skipping validation of the image
    ''' data; the Using blocks release the image and file handle before True is returned.
    ''' </summary>
    Public Function ReadImageWidth(ByVal strImageFile As String, ByRef TiffWidth As Single,
                                           ByRef TiffHeight As Single) As Boolean
10:     On Error GoTo ErrorHandler

20:     Using stream = New IO.FileStream(strImageFile, IO.FileMode.Open, IO.FileAccess.Read)
30:         Using myImage As Image = Image.FromStream(stream, False, False)

40:             TiffWidth = myImage.Width

50:             TiffHeight = myImage.Height
60:         End Using

70:     End Using

80:     Return True

' Any failure, such as a missing or unreadable file, clears the error and returns False without
' logging, leaving the ByRef sizes unchanged.
ErrorHandler:
100:    Err.Clear()
110:    Return False

    End Function

    ''' <summary>
    ''' Maps the application's paper-size codes 0 to 9, listed below, to GemBox paper types by
    ''' casting fixed numbers to the enum.
    ''' </summary>
    Public Function GetPdfPageSize_GemBoxLib(intPaperSize As Integer) As GemBox.Document.PaperType
10:     On Error GoTo ErrorHandler

20:     Dim ePaperType As GemBox.Document.PaperType

        'Pdf_PaperSize_A3 = 0
        'Pdf_PaperSize_A4 = 1
        'Pdf_PaperSize_A5 = 2
        'Pdf_PaperSize_B4 = 3
        'Pdf_PaperSize_B5 = 4
        'Pdf_PaperSize_Executive = 5
        'Pdf_PaperSize_Legal = 6
        'Pdf_PaperSize_Letter = 7
        'Pdf_PaperSize_Tabloid = 8
        'Pdf_PaperSize_Default = 9


30:     Select Case intPaperSize

            ' Any code outside 0 to 9 falls to Case Else, which uses the same value as code 4.
            Case 0      'Pdf_PaperSize_A3
40:             ePaperType = CType(1, GemBox.Document.PaperType)
50:         Case 1      'Pdf_PaperSize_A4
60:             ePaperType = CType(5, GemBox.Document.PaperType)
70:         Case 2      'Pdf_PaperSize_A5
80:             ePaperType = CType(66, GemBox.Document.PaperType)
90:         Case 3      'Pdf_PaperSize_B4
100:            ePaperType = CType(8, GemBox.Document.PaperType)
110:        Case 4      'Pdf_PaperSize_B5
120:            ePaperType = CType(9, GemBox.Document.PaperType)
130:        Case 5      'Pdf_PaperSize_Executive
140:            ePaperType = CType(11, GemBox.Document.PaperType)
150:        Case 6      'Pdf_PaperSize_Legal
160:            ePaperType = CType(70, GemBox.Document.PaperType)
170:        Case 7      'Pdf_PaperSize_Letter
180:            ePaperType = CType(12, GemBox.Document.PaperType)
190:        Case 8      'Pdf_PaperSize_Tabloid
200:            ePaperType = CType(34, GemBox.Document.PaperType)
210:        Case 9      'Pdf_PaperSize_Default
220:            ePaperType = CType(17, GemBox.Document.PaperType)
230:        Case Else
240:            ePaperType = CType(9, GemBox.Document.PaperType)
250:    End Select

260:    Return ePaperType

' After logging, the function returns the enum's default value.
ErrorHandler:
280:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mBestFitImage.GetPdfPageSize_GemBoxLib")
    End Function
End Module
