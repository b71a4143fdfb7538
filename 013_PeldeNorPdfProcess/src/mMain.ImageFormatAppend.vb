' Maps an image file's extension to a FreeImage format plus matching load flags, and runs the
' interactive flow that appends the queued input to a PDF the user picks. getFreeImageFormat gives
' its result twice: the format as the return value and the load flags through the ByRef argument.
' AppendToExistingPDF fills the shared PDFParameters object (default watermark, security and Bates
' templates, target PDF, output folder) and only then opens frmProgress modally. Both routines
' report runtime errors through subGlobalErrorHandler together with the Erl line label.
Imports PeldeNor.PdfHelper
Imports PeldeNor.PdfHelper.mGlobal
Imports PeldeNor.PdfHelper.mSettings
Imports System.IO
Imports System.Drawing.Printing
Imports GemBox.Document
Imports GemBox.Spreadsheet
Imports GemBox.Presentation
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports FreeImageAPI
Imports System.Data.SqlClient
Imports GemBox.Email
Imports PeldeNor.PdfProcess.mMsgEml
Imports PeldeNor.PdfProcess.mSP
Imports System.Text
Imports System.Net.Mail
Imports GemBox.Pdf.Ocr
Imports System.Reflection
Imports GemBox.Pdf.Security
Imports GemBox.Pdf
Imports System.Security.Cryptography
Partial Public Module mMain

    ''' <summary>
    ''' The extension is lowercased before matching, so case does not matter: 'Photo.JPG' becomes
    ''' 'jpg', which returns FIF_JPEG with intLoad set to JPEG_FAST. intLoad is reset to 0 before
    ''' the Select. A format with no flag of its own, or an extension that matches no case,
    ''' therefore hands the caller 0 rather than a value left over from an earlier call.
    ''' </summary>
    Function getFreeImageFormat(strFile As String, Optional ByRef intLoad As FreeImageAPI.FREE_IMAGE_LOAD_FLAGS = 0) As FreeImageAPI.FREE_IMAGE_FORMAT
10:     On Error GoTo Error_Handler

20:     Dim eFormat As FREE_IMAGE_FORMAT
30:     Dim strExt As String

40:     strExt = GetExtensionNameWithoutDotFromFileName(strFile)
50:     intLoad = 0

60:     Select Case LCase(strExt)
            Case "bmp" 'Windows or OS/2 Bitmap File (*.BMP)
70:             eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_BMP
            Case "ico" 'MS Windows Icon Image (*.ICO)
90:             eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_ICO
            ' All three JPEG spellings share one format and the JPEG_FAST flag.
            Case "jpg", "jpeg", "jif"
110:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_JPEG
120:            intLoad = FREE_IMAGE_LOAD_FLAGS.JPEG_FAST
            Case "jng" 'JPEG Network Graphics (*.JNG)
140:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_JNG
            Case "koa" 'Koala Image File (*.KOA)
160:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_KOALA
            ' The lbm and iff cases assign the same value, so both extensions load as FIF_LBM.
            Case "lbm" 'Amiga IFF (*.LBM)
180:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_LBM
            Case "iff" 'Amiga IFF (*.IFF)
200:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_LBM
            Case "mng" 'Multiple Network Graphics (*.MNG)
220:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_MNG
            Case "pbm" 'Portable Bitmap (ASCII) (*.PBM)
240:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_PBM
            Case "pcx" 'PCX File (*.PCX)
260:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_PCX

            ' PhotoCD is one of the cases that also hands back a load flag, PCD_BASE.
            Case "pcd" 'Kodak PhotoCD File (*.PCD)
280:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_PCD
290:            intLoad = FReeImageAPI.FREE_IMAGE_LOAD_FLAGS.PCD_BASE
            ' PNG passes PNG_DEFAULT explicitly instead of leaving the reset value.
            Case "png" 'Portable Network Graphics (*.PNG)
310:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_PNG
320:            intLoad = FreeImageAPI.FREE_IMAGE_LOAD_FLAGS.PNG_DEFAULT
            Case "ppm" 'Portable Pixelmap (ASCII) (*.PPM)
340:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_PPM

            Case "ras" 'Sun Raster Image (*.RAS)
360:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_RAS

            Case "tga" 'Truevision Targa Image (*.TGA)
380:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_TARGA

            ' The tif case and the tiff case below make identical assignments, so both spellings
            ' behave the same.
            Case "tif" 'TIFF - Tagged Image File Format (*.TIF)
400:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_TIFF
410:            intLoad = FreeImageAPI.FREE_IMAGE_LOAD_FLAGS.TIFF_DEFAULT
            ' 'scan.TIFF' lowercases to 'tiff' and lands here, giving FIF_TIFF with TIFF_DEFAULT,
            ' exactly as tif does.
            Case "tiff" 'TIFF - Tagged Image File Format (*.TIF)
                eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_TIFF
                intLoad = FreeImageAPI.FREE_IMAGE_LOAD_FLAGS.TIFF_DEFAULT
            Case "wbmp" 'Wireless Bitmap (*.WBMP)
430:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_WBMP

            Case "psd" 'Adobe Photoshop (*.PSD)
450:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_PSD

            Case "cut" 'Dr. Halo (*.CUT)
470:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_CUT

            Case "xbm" 'X11 Bitmap Format (*.XBM)

490:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_XBM

            Case "xpm" 'X11 Pixmap Format (*.XPM)
510:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_XPM

            Case "dds" 'DirectX Surface (*.DDS)
530:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_DDS

            ' GIF_PLAYBACK is the flag handed back for GIF files.
            Case "gif" 'Graphics Interchange Format (*.GIF)
550:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_GIF
560:            intLoad = FreeImageAPI.FREE_IMAGE_LOAD_FLAGS.GIF_PLAYBACK
            Case "hdr" 'High Dynamic Range (*.HDR)
580:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_HDR

            Case "sgi" 'Silicon Graphics Image (*.SGI)
600:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_SGI
            ' Only the j2k spelling is matched, so a .j2c file falls to Case Else and returns
            ' FIF_UNKNOWN.
            Case "j2k" '(*.J2K, *.J2C)
620:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_J2K
            Case "jp2"
640:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_JP2
            Case "pfm"
660:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_PFM
            ' Both pict and pic resolve to FIF_PICT.
            Case "pict", "pic"
680:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_PICT
            ' Raw camera files get RAW_PREVIEW as their load flag.
            Case "raw"
700:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_RAW
710:            intLoad = FREE_IMAGE_LOAD_FLAGS.RAW_PREVIEW

            ' Any extension not listed returns FIF_UNKNOWN, and intLoad stays at 0.
            Case Else
730:            eFormat = FreeImageAPI.FREE_IMAGE_FORMAT.FIF_UNKNOWN
        End Select

750:    Return eFormat

' Reached through On Error. Erl gives the last numbered label that ran, so an error in the
' unlabeled tiff lines is reported under the label of the numbered statement before them.
Error_Handler:
770:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.getFreeImageFormat")
        ' Leaves with no result assigned, so the caller receives the FREE_IMAGE_FORMAT default and
        ' whatever intLoad held when the error struck.
        Exit Function

    End Function

    ''' <summary>
    ''' Default watermark, security and Bates templates are copied into PDFParameters only when the
    ''' settings name one and its dictionary holds that key. In single-file mode the first dicFiles
    ''' entry is the source, so dicFiles must not be empty. A zip source outside IndividualPDF mode
    ''' is extracted to a temp subfolder, which is recorded as that file's AttachmentsFolder.
    ''' Cancelling the dialog, or picking a PDF in use, clears the local blnContinue, while
    ''' PDFParameters.blnContinue is set True either way. Only when blnContinue holds does the
    ''' chosen PDF's folder become the output folder and frmProgress run modally; the temp folder is
    ''' deleted afterwards, and DirectoryExists on an empty path skips that when nothing was
    ''' extracted.
    ''' </summary>
    Private Sub AppendToExistingPDF()
10:     On Error GoTo Error_Handler

20:     Dim strFile As String = ""
30:     Dim strPDFLinearisedFile As String = ""
40:     Dim strTempFolder As String = ""
50:     Dim objFileInfo As cFileInfo
70:     Dim blnContinue As Boolean = True
80:     Dim objFileDialog As New OpenFileDialog
90:     Dim strPath As String = ""
        'Get default values from global settings
110:    If Trim(objGlobalSettings.DefaultTemplateWatermark) <> "" Then
120:        If objGlobalSettings.Watermarks.dicList.ContainsKey(objGlobalSettings.DefaultTemplateWatermark) Then
130:            PDFParameters.PDFWatermark = objGlobalSettings.Watermarks.dicList(objGlobalSettings.DefaultTemplateWatermark)
            End If
        End If

150:    If Trim(objGlobalSettings.DefaultTemplateSecurity) <> "" Then
160:        If objGlobalSettings.Securitys.dicList.ContainsKey(objGlobalSettings.DefaultTemplateSecurity) Then
170:            PDFParameters.PDFSecurity = objGlobalSettings.Securitys.dicList(objGlobalSettings.DefaultTemplateSecurity)
            End If
        End If
1501:   If Trim(objGlobalSettings.DefaultTemplateBates) <> "" Then
1601:       If objGlobalSettings.Bates.dicList.ContainsKey(objGlobalSettings.DefaultTemplateBates) Then
1701:           PDFParameters.PDFBates = objGlobalSettings.Bates.dicList(objGlobalSettings.DefaultTemplateBates)
            End If
        End If

200:    If blnSingleFileMode Then
210:        strFile = PDFParameters.dicFiles.First.Key
220:        Dim strFilePathWithoutExt = GetFileNameWithoutExtension(strFile)
230:        objFileInfo = PDFParameters.dicFiles(strFile)

240:        objFileDialog.FileName = ""
250:        objFileDialog.Filter = "PDF files (*.pdf)|*.pdf"

260:        If objFileDialog.ShowDialog = DialogResult.OK Then

270:            strPDFLinearisedFile = objFileDialog.FileName
280:            If mFileHandling.IsFileInUse(strPDFLinearisedFile) Then
290:                subSendMessage("The chosen PDF file '" & strPDFLinearisedFile & "' is already in used by another process. Close the program using it and try again.")
300:                strPath = ""
310:                blnContinue = False
                End If
330:            PDFParameters.blnAppendToExistingPDF = True
340:            PDFParameters.ExistingPDFFile = strPDFLinearisedFile
350:            strPath = mFileHandling.fncGetFolderPath(strPDFLinearisedFile)

            Else
370:            strPath = ""
380:            blnContinue = False
            End If
400:        If PDFParameters.PDFExportMode <> enPDFExportMode.IndividualPDF Then
                'Extract attachments 
420:            If mWordAutomation.IsZipFile(strFile) Then
                    'Extract files in sub folder to avoid clashing with output
430:                strTempFolder = fncClearEndSlash(GetWindowsTempEpoSubFolder())
440:                ExtractZipFile3(strFile, strTempFolder, enPDFExportMode.MergeAll, False, enPDFExportMode.None, "")
450:                objFileInfo.AttachmentsFolder = strTempFolder
                End If
            End If


        Else
690:        objFileDialog.FileName = ""
700:        objFileDialog.Filter = "PDF files (*.pdf)|*.pdf"
710:        If objFileDialog.ShowDialog = DialogResult.OK Then

720:            strPDFLinearisedFile = objFileDialog.FileName
730:            If mFileHandling.IsFileInUse(strPDFLinearisedFile) Then
740:                subSendMessage("The chosen PDF file '" & strPDFLinearisedFile & "' is already in used by another process. Close the program using it and try again.")
750:                strPath = ""
760:                blnContinue = False
                End If
780:            PDFParameters.blnAppendToExistingPDF = True
790:            PDFParameters.ExistingPDFFile = strPDFLinearisedFile
800:            strPath = mFileHandling.fncGetFolderPath(strPDFLinearisedFile)

            Else
820:            strPath = ""
830:            blnContinue = False

            End If

        End If


860:    PDFParameters.blnContinue = True

870:    If blnContinue Then

            'Reset output path
880:        If strPath <> "" Then
890:            PDFParameters.OutputFolderPath = strPath
            End If
910:        fProgress = New frmProgress
920:        fProgress.ShowDialog()
930:        If My.Computer.FileSystem.DirectoryExists(strTempFolder) Then
940:            DeleteFolderRobust(strTempFolder)
            End If

        End If

970:    Exit Sub

' A failure before the progress form opens ends here, for example an empty dicFiles in single-file
' mode or a zip extraction error. In that case frmProgress is not shown, and any temp folder
' already extracted is not deleted.
Error_Handler:
980:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMain.AppendToExistingPDF")
    End Sub

End Module
