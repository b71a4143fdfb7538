''' <summary>
''' The settings of the PDF tools, kept in the registry through WriteSettingToRegistry. Each plain
''' field is stored under its own name, a Boolean as -1 or 0; a missing value keeps the field's
''' initial value. The template and folder lists are stored as one string each.
''' </summary>
Public Class cSettings
    Public Watermarks As New cWatermarks
    Public Securitys As New cSecuritys
    Public Bates As New cBates
    Public objAutomationList As New cAutomations
    Public dicBofList As New cSingleList
    Public dicEofList As New cSingleList

    Public DefaultTemplateWatermark As String = ""
    Public DefaultTemplateSecurity As String = ""
    Public DefaultTemplateBates As String = ""

    'PDF output
    Public intPdfConformanceLevel As Integer
    Public intEnableImageDpi As Integer
    Public intImageDPI As Integer = 2
    Public intExcelPrintHeadings As Integer
    Public intExcelPrintGridlines As Integer
    Public intExcelCenterHorizontally As Integer
    Public intExcelCenterVertically As Integer
    Public intAddTitleCaption As Integer
    Public strTitleCaption As String = ""
    Public intTitleCaptionLocation As Integer
    Public intAddPageNumber As Integer
    Public intPageNumberLocation As Integer = enBatesPlacement.BottomCenter
    Public intAddBookmark As Integer = 1
    Public intAddPagesCountInBookmark As Integer
    Public intPrintFileNameInHeader As Integer
    Public intPrintFileNameLocation As Integer
    Public intInsertFolderTitlePage As Integer
    Public intIncludeSubFolders As Integer = 1
    Public intDiscardMessageHeaders As Integer
    Public intEmbedUnsupportedFilesInOriginalFormat As Integer = 1
    Public intEncryptedPdfPolicy As Integer
    Public intEmbedPdfsBOF As Integer
    Public intEmbedPdfsEOF As Integer
    Public FlattenFormFields As Boolean
    Public RetainExistingBookmarksInCombinedPdf As Boolean = True
    Public IncludeCC As Boolean
    Public IncludeBCC As Boolean

    'Page setup
    Public intOverwritePageSetup As Integer
    Public intPaperSize As Integer
    Public intPaperOrientation As Integer

    'Naming and overwriting
    Public intNamingScheme As Integer
    Public DateFormatToUse As String = "yyyy-MM-dd-HH-mm-ss"
    Public intOverwritePdfOutput As Integer
    Public intAppendPDFOption As Integer

    'Context menu, zip, tiff, msg/eml, mbox and email choices
    Public intShowContextMenuQuickPDF As Integer = 1
    Public intShowContextMenuAppendPDF As Integer = 1
    Public intShowContextMenuEmailPDF As Integer = 1
    Public intShowClassicMenuInWin11 As Integer
    Public intZIPChoice As Integer = 1
    Public intZipFileToPDFSubfolder As Integer
    Public intZipFileToPDFOpenFolder As Integer
    Public intTiFFChoice As Integer
    Public intMSGChoice As Integer
    Public intMboxChoice As Integer
    Public intEmailChoice As Integer
    Public EmailOnePDFName As String = "MergedDocuments"
    Public EmailPortfolioName As String = "Portfolio"

    'Where watermark, security, Bates and signature apply
    Public intWatermarkPdfFileSystem As Integer = 1
    Public intWatermarkPdfEmailed As Integer = 1
    Public intWatermarkPdfAppended As Integer
    Public intWatermarkAutoPdf As Integer
    Public intSecurityPdfFileSystem As Integer
    Public intSecurityPdfEmailed As Integer
    Public intSecurityPdfAppended As Integer
    Public intSecurityAutoPdf As Integer
    Public intBatesPdfFileSystem As Integer = 1
    Public intBatesPdfEmailed As Integer = 1
    Public intBatesPdfAppended As Integer
    Public intBatesAutoPdf As Integer
    Public intSignaturePdfFileSystem As Integer
    Public intSignaturePdfEmailed As Integer
    Public intSignaturePdfAppended As Integer
    Public intSignatureAutoPdf As Integer

    'Encryption
    Public intApplyAdvancedEncryptionSettings As Integer
    Public intEncryptionAlgorithm As Integer = 2
    Public intEncryptAll As Integer = 1
    Public intEncryptContent As Integer
    Public intEncryptMetadata As Integer
    Public intEncryptEmbeddedFiles As Integer

    'Digital signature
    Public intAddSignature As Integer
    Public strSignaturePath As String = ""
    Public strSignaturePassword As String = ""
    Public strSignatureImagePath As String = ""
    Public strSignatureCRTFile As String = ""
    Public SignatureReason As String = ""
    Public SignatureLocation As String = ""
    Public ImprintDateToSign As Boolean

    'Unique file identifier
    Public EmbedUniqueIdentifierToPdf As Boolean
    Public IdentifierDigits As Integer = 6
    Public IdentifierStartAt As Integer = 1
    Public IdentifierPrefix As String = ""
    Public IdentifierSuffix As String = ""
    Public IdentifierFontName As String = "Helvetica"
    Public IdentifierFontSize As Integer = 10
    Public IdentifierPages As Integer
    Public IdentifierPlacement As Integer = enBatesPlacement.BottomRight

    'Automation
    Public intEnableAutomation As Integer

    ''' <summary>
    ''' The plain fields stored under their own names: every public String, Integer or Boolean field.
    ''' </summary>
    Private Function StoredFields() As IEnumerable(Of FieldInfo)
        Return [GetType]().GetFields().Where(Function(f) f.FieldType Is GetType(String) OrElse f.FieldType Is GetType(Integer) OrElse f.FieldType Is GetType(Boolean))
    End Function

    Public Sub ReadSettings()
10:     On Error GoTo L0
20:     For Each objField As FieldInfo In StoredFields()
30:         Dim strValue As String = ReadSettingFromRegistry("", objField.Name, Nothing)
40:         If strValue IsNot Nothing Then objField.SetValue(Me, CTypeDynamic(strValue, objField.FieldType))
45:     Next
50:     Watermarks.FromText(ReadSettingFromRegistry("", "WatermarkTemplates", ""))
60:     Securitys.FromText(UnprotectSetting(ReadSettingFromRegistry("", "SecurityTemplates", "")))
70:     Bates.FromText(ReadSettingFromRegistry("", "BatesTemplates", ""))
80:     objAutomationList.FromText(ReadSettingFromRegistry("", "AutomationFolders", ""))
90:     dicBofList.FromString(ReadSettingFromRegistry("", "BofList", ""), vbNewLine)
100:    dicEofList.FromString(ReadSettingFromRegistry("", "EofList", ""), vbNewLine)
110:    Exit Sub
L0:
120:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cSettings.ReadSettings")
    End Sub

    Public Sub WriteSettings()
10:     On Error GoTo L0
20:     For Each objField As FieldInfo In StoredFields()
30:         WriteSettingToRegistry("", objField.Name, objField.GetValue(Me))
40:     Next
50:     SaveWatermarkTemplates()
60:     SaveSecurityTemplates()
70:     SaveBatesTemplates()
80:     WriteSettingToRegistry("", "AutomationFolders", objAutomationList.ToText)
90:     WriteSettingToRegistry("", "BofList", dicBofList.ToStringValues(vbNewLine))
100:    WriteSettingToRegistry("", "EofList", dicEofList.ToStringValues(vbNewLine))
110:    Exit Sub
L0:
120:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cSettings.WriteSettings")
    End Sub

    Public Sub SaveWatermarkTemplates()
        WriteSettingToRegistry("", "WatermarkTemplates", Watermarks.ToText)
    End Sub

    Public Sub SaveSecurityTemplates()
        WriteSettingToRegistry("", "SecurityTemplates", ProtectSetting(Securitys.ToText))
    End Sub

    Public Sub SaveBatesTemplates()
        WriteSettingToRegistry("", "BatesTemplates", Bates.ToText)
    End Sub

    Public Function GetLastCombineAllDialogDirectory() As String
        Return ReadSettingFromRegistry("", "LastCombineAllDialogDirectory", "")
    End Function

    Public Sub SaveLastCombineAllDialogDirectory(ByVal strFolder As String)
        WriteSettingToRegistry("", "LastCombineAllDialogDirectory", strFolder)
    End Sub
End Class
