''' <summary>
''' Tells the kind of a file from its extension, in any letter case. Each list names the
''' extensions the tools convert through that route.
''' </summary>
Partial Public Module mFileExtension
    Private Const WORD_EXTENSIONS As String = "doc docx docm dot dotx dotm rtf odt wpd wps txt log xml htm html mht mhtml vb c h config ini css"
    Private Const EXCEL_EXTENSIONS As String = "xl xls xlsx xlsm xlsb xlam xltx xltm xlt xla xlm xlw odc uxdc ods csv prn"
    Private Const POWERPOINT_EXTENSIONS As String = "ppt pptx pptm ppsx pps ppsm potx pot potm odp"
    Private Const GDIPLUS_IMAGE_EXTENSIONS As String = "bmp gif jpg jpeg png tif tiff ico wmf emf"
    Private Const WEB_IMAGE_EXTENSIONS As String = "gif jpg jpeg png bmp"
    Private Const FREEIMAGE_EXTENSIONS As String = "cut dds lbm pcd pcx pic psd sgi tga j2k jp2 jb2 jbig2 exr hdr iff jng ppm pgm pbm pfm ras wbmp xbm xpm mng koa"
    Private Const RAW_EXTENSIONS As String = "raw nef nrw cr2 crw pef arw srw sr2 orf mrw mdc dcr kdc mos erf raf 3fr dng mef rw2 x3f srf ari bay cri cap iiq eip dcs drf k25 fff ptx pxn r3d rwl rwz cs1 cxi j6i"
    Private Const EMAIL_EXTENSIONS As String = "msg eml zip mbox mbx"
    Private Const BANNED_EXTENSIONS As String = "exe dll vbs application pif gadget msi msp com scr hta cpl msc jar bat cmd vbe js jse ws wsf wsc wsh ps1 ps1xml ps2 ps2xml psc1 psc2 msh msh1 msh2 scf lnk inf reg"

    Private Function HasExtension(ByVal strFile As String, ByVal strExtensions As String) As Boolean
        Dim strExtension As String = LCase(GetExtensionNameWithoutDotFromFileName(strFile))
        Return strExtension <> "" AndAlso Array.IndexOf(Split(strExtensions, " "), strExtension) >= 0
    End Function

    Public Function IsPdfFile(ByVal strFile As String) As Boolean
        Return HasExtension(strFile, "pdf")
    End Function

    Public Function IsTiffFile(ByVal strFile As String) As Boolean
        Return HasExtension(strFile, "tif tiff")
    End Function

    Public Function IsWordDocs(ByVal strFile As String) As Boolean
        Return HasExtension(strFile, WORD_EXTENSIONS)
    End Function

    Public Function IsHTMLDocs(ByVal strFile As String) As Boolean
        Return HasExtension(strFile, "htm html mht mhtml")
    End Function

    Public Function IsExcelDocs(ByVal strFile As String) As Boolean
        Return HasExtension(strFile, EXCEL_EXTENSIONS)
    End Function

    Public Function IsPowerPointDocs(ByVal strFile As String) As Boolean
        Return HasExtension(strFile, POWERPOINT_EXTENSIONS)
    End Function

    ''' <summary>
    ''' The documents, spreadsheets and presentations converted without Office.
    ''' </summary>
    Public Function IsGemBoxDocumentDocs(ByVal strFile As String) As Boolean
        Return HasExtension(strFile, "docx docm dotx dotm doc dot rtf odt txt htm html mht mhtml xml")
    End Function

    Public Function IsGemBoxSpreadSheetDocs(ByVal strFile As String) As Boolean
        Return HasExtension(strFile, "xlsx xlsm xltx xltm xls xlt ods csv")
    End Function

    Public Function IsGemBoxPresentationDocs(ByVal strFile As String) As Boolean
        Return HasExtension(strFile, "pptx pptm ppsx ppsm potx potm ppt pps pot odp")
    End Function

    Public Function IsGDIPlusSupportedImageFormat(ByVal strFile As String) As Boolean
        Return HasExtension(strFile, GDIPLUS_IMAGE_EXTENSIONS)
    End Function

    Public Function IsWebImages(ByVal strFile As String) As Boolean
        Return HasExtension(strFile, WEB_IMAGE_EXTENSIONS)
    End Function

    Public Function IsFreeImageRAW(ByVal strFile As String) As Boolean
        Return HasExtension(strFile, RAW_EXTENSIONS)
    End Function

    ''' <summary>
    ''' Every image the tools read: GDI+ formats, the other FreeImage formats and camera RAW files.
    ''' </summary>
    Public Function IsImageDocs(ByVal strFile As String) As Boolean
        Return IsGDIPlusSupportedImageFormat(strFile) Or HasExtension(strFile, FREEIMAGE_EXTENSIONS) Or IsFreeImageRAW(strFile)
    End Function

    Public Function IsImageFile(ByVal strFile As String) As Boolean
        Return IsImageDocs(strFile)
    End Function

    Public Function IsEmailMBoxFormat(ByVal strFile As String) As Boolean
        Return HasExtension(strFile, "mbox mbx")
    End Function

    ''' <summary>
    ''' Files that are converted to PDF: documents, spreadsheets, presentations, images, email
    ''' containers and PDF itself.
    ''' </summary>
    Public Function IsSupportedSourceFileFormat(ByVal strFile As String) As Boolean
        Return IsPdfFile(strFile) Or IsWordDocs(strFile) Or IsExcelDocs(strFile) Or IsPowerPointDocs(strFile) Or IsImageDocs(strFile) Or HasExtension(strFile, EMAIL_EXTENSIONS)
    End Function

    ''' <summary>
    ''' Files converted as they are, without first unpacking a zip, msg, eml or mbox container.
    ''' </summary>
    Public Function IsSupportedSourceFileFormatForDirectConversion(ByVal strFile As String) As Boolean
        Return IsSupportedSourceFileFormat(strFile) And Not HasExtension(strFile, EMAIL_EXTENSIONS)
    End Function

    Public Function IsFileExtensionSupported(ByVal strFile As String) As Boolean
        Return IsSupportedSourceFileFormat(strFile)
    End Function

    ''' <summary>
    ''' Web pages and images inside an email are part of its body, so they aren't converted on
    ''' their own.
    ''' </summary>
    Public Function IsExemptedFileFormat(ByVal strFile As String) As Boolean
        Return HasExtension(strFile, "htm html css js")
    End Function

    ''' <summary>
    ''' Programs, scripts and Windows links, which are never opened or converted.
    ''' </summary>
    Public Function IsBannedFileFormat(ByVal strFile As String) As Boolean
        Return HasExtension(strFile, BANNED_EXTENSIONS)
    End Function

    Public Function IsBannedFileExtension(ByVal strFile As String) As Boolean
        Return IsBannedFileFormat(strFile)
    End Function

    ''' <summary>
    ''' The filter of an open-file dialog for every supported file, then one entry per kind.
    ''' </summary>
    Public Function GetSupportedFileFilters() As String
        Dim arrKinds(,) As String = {{"Word Documents", WORD_EXTENSIONS}, {"Excel Spreadsheets", EXCEL_EXTENSIONS}, {"PowerPoint Presentations", POWERPOINT_EXTENSIONS},
                                     {"Images", GDIPLUS_IMAGE_EXTENSIONS & " " & FREEIMAGE_EXTENSIONS & " " & RAW_EXTENSIONS}, {"Emails and Zip Files", EMAIL_EXTENSIONS}, {"PDF Files", "pdf"}}
        Dim strAll As String = ""
        Dim strKinds As String = ""
        For intKind As Integer = 0 To arrKinds.GetUpperBound(0)
            Dim strPattern As String = "*." & Replace(arrKinds(intKind, 1), " ", ";*.")
            strAll &= IIf(strAll = "", "", ";") & strPattern
            strKinds &= "|" & arrKinds(intKind, 0) & "|" & strPattern
        Next
        Return "All Supported Files|" & strAll & strKinds
    End Function
End Module
