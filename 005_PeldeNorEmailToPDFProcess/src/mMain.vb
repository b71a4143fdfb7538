' Holds module-level state shared by the other parts of this partial module: strings start empty,
' flags start False, and export-mode fields start at fixed values.
Imports PeldeNor.EmailToPDFHelper

Partial Module mMain
    Public Const TOOLBARNAME As String = "Email to PDF for Outlook (Process)"
    Private frmOutlookAlert As New fOutlookAlert
    Private strXMLIndexFile As String = ""
    Private strXMLIndexContent As String = ""
    Private strEmailSubjectFromAddin As String = ""
    Private blnAdvancedMode As Boolean
    Private blnAutoMode As Boolean
    Private strAttachmentPrefix As String = ""
    ''' <summary>
    ''' Starts at -1, not the enum default of zero; VB allows any integer in an enum field.
    ''' </summary>
    Private intChosenPDFExportFile As mGlobal.enPDFExportMode = -1
    Private intChosenPDFExportFileChild As mGlobal.enPDFExportMode = -1
    ''' <summary>
    ''' Starts at 0, the value an enum field would have without an initializer.
    ''' </summary>
    Private intChosenPDFStickyFile As mGlobal.enPDFExportMode = 0
    ''' <summary>
    ''' Has no initializer, so it starts as Nothing rather than empty.
    ''' </summary>
    Private strSourceExtension As String
    Public WorkMode As eBatchMode
    Public PdfMode As ePdfMode
    Public blnForward As Boolean = False
    Public blnMergeItemsToPDF As Boolean = False
    Private AttachmentFileName As String = ""
    Public SourceFile As String = ""
    Private intOriginFileFormat As Integer
    Private strAttachmentsTempFolderPath As String = ""
    Private EmailEntryID As String = ""
    Private EmailStoreID As String = ""
    Private blnAppendToExistingPDF As Boolean = False
    Private OriginDestinationFile As String = ""


    Public PDFWatermark As mSecurityWatermark.sPDFWatermark
    Public PDFSecurity As mSecurityWatermark.sPDFSecurity
    Public PDFBates As mSecurityWatermark.sPDFBates

    Public IsEnterpriseSetup As Boolean = False
    Public strProcessedLogs As String = ""
End Module
