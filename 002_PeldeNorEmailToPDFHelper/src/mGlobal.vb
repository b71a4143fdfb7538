''' <summary>
''' The email tools' global state.
''' </summary>
Public Module mGlobal
    Public objGlobalSettings As cSettings
    Public blnAddinMode As Boolean
    Public TOOLBARNAME As String = "PeldeNor Email to PDF"
    Public IsEnterpriseSetup As Boolean
    Public blnDomainDeployMode As Boolean
    ''' <summary>
    ''' Shows the process's messages about files it could not make.
    ''' </summary>
    Public blnDebugMode As Boolean
    Public blnMultipleItemsModeExplorer As Boolean
    ''' <summary>
    ''' Set to stop a run over many items.
    ''' </summary>
    Public blnStopProcessing As Boolean
    Public intOutlookVersion As Integer
    Public objAddinInstance As Object
    ''' <summary>
    ''' The folder monitors of the add-in, keyed by folder path.
    ''' </summary>
    Public colFolderMonitors As Collection

    ''' <summary>
    ''' The pipe the Outlook add-in listens on for the messages of the email tools.
    ''' </summary>
    Public Const PIPE_NAME As String = "PeldeNor.EPO"

    ''' <summary>
    ''' The following options are check boxes stored as their Checked value, so 0 is off and -1
    ''' (True) is on.
    ''' </summary>
    Public Enum enOverwriteAttachments
        Yes = -1
    End Enum

    Public Enum enDiscardHeaders
        No = 0
    End Enum

    Public Enum enDiscardEmailAddresses
        No = 0
    End Enum

    Public Enum enEmailIncludeMarkup
        None = 0
    End Enum

    Public Enum enUseMemoFirstPageEmailInPdf
        Disabled = 0
    End Enum

    ''' <summary>
    ''' What is made of a mail and its attachments. The add-in passes the number on the command
    ''' line of the process and the settings store it (intAttachmentsPDF), so every name the tools
    ''' give one choice has its value: -1 not given, 0 separate PDFs, 1 the attachments combined in
    ''' a second PDF, 2 mail and attachments in one PDF, 3 a portfolio (the attachments embedded),
    ''' 4 the PDF with the original attachments beside it; the attachment-PDF modes of a mail
    ''' (sticky PDF, dropped attachments) follow the same numbers, the batch and append modes follow
    ''' from 5.
    ''' </summary>
    Public Enum enPDFExportMode
        None = -1
        Undefined = None
        NotSet = None
        StandardOptions = None

        SeparatePDF = 0
        IndividualFiles = SeparatePDF
        IntegratedPDF = SeparatePDF
        IndividualFilesConversionToPDF = SeparatePDF
        SaveAsSingleFile = SeparatePDF
        CreatePDFPerEmailInfolder = SeparatePDF
        peSinglePasswordProtectedOutlookEmailPDF = SeparatePDF
        OUTPUT_BOTH_ORIGINAL_EMAIL_AND_ATTACHMENTS = SeparatePDF
        enPDF_SeparatePdfAndAttachments = SeparatePDF

        OnePDF = 1
        AllAvailableAttachmentsIntoOne = OnePDF
        FilesToPDFsWithoutAttachments = OnePDF
        MergedPDF = OnePDF
        AllAttachmentsPDF = OnePDF
        CombineAllInOnePDF = OnePDF
        MergedAttachments2 = OnePDF
        enPDF_MergeEmailAndAttachments = OnePDF

        EmailPDF = 2
        BothAttachmentsAndEmail = EmailPDF
        IntegratedPDF_and_MultipleSourcePDFs = EmailPDF
        WholeEmailAndAttachmentsPDF = EmailPDF
        ExportToEmbeddedWord = EmailPDF
        CreatePDFPerEmail = EmailPDF
        MergeAllAttachmentsAndEmail = EmailPDF
        MergedEmailAttachments2 = EmailPDF
        enPDF_MergeEmailAndAttachmentsAndAttachmentsIntoPDF = EmailPDF

        Portfolio = 3
        FilesToPDFsWithAttachments = Portfolio
        EmbedAttachmentsInOnePDF = Portfolio
        OUTPUT_ATTACHMENTS_ONLY = Portfolio
        Collection = Portfolio
        MergedAttachments = Portfolio

        OriginalPDFAttachments = 4
        EmbedAttachmentsIntoEMailPdf = OriginalPDFAttachments
        OUTPUT_ATTACHMENTS_ONLY_IN_SUB_FOLDER = OriginalPDFAttachments
        EmailToPdfWithOriginalAttachments = OriginalPDFAttachments
        AttachmentsAsPdf = OriginalPDFAttachments
        enPDF_PdfWithOriginalAttachments = OriginalPDFAttachments

        OUTPUT_ORIGINAL_EMAIL = 5
        MsgNative = OUTPUT_ORIGINAL_EMAIL
        MsgAttachments = OUTPUT_ORIGINAL_EMAIL

        OUTPUT_INLINE_ATTACHMENTS_ONLY = 6
        EmbedAttachments = OUTPUT_INLINE_ATTACHMENTS_ONLY
        SeparateAttMsgEml = OUTPUT_INLINE_ATTACHMENTS_ONLY
        OriginalAttachments = OUTPUT_INLINE_ATTACHMENTS_ONLY

        APPEND_ATTACHMENTS_TO_EXISTING_PDF = 7
        EmailBodyToPdfPageAndEmbedAttachments = APPEND_ATTACHMENTS_TO_EXISTING_PDF
        CombineIntoDocx = APPEND_ATTACHMENTS_TO_EXISTING_PDF
        enPDF_AddOrReorderPdfPage = APPEND_ATTACHMENTS_TO_EXISTING_PDF

        OUTPUT_ACCORDING_TO_EMAIL_LEVEL = 8
        FilesFoldersEmailsToPdfPerAttachment = OUTPUT_ACCORDING_TO_EMAIL_LEVEL

        OUTPUT_ONLY_ATTACHMENTS_AND_EMBED_IT_TO_ORIGINAL_EMAIL = 9
        StickyPDF = 10
        SimpleCopyOutlookReceived = 11
    End Enum

    Public Enum enApplyPdfCompression
        CompressPdfFile = -1
    End Enum
End Module
