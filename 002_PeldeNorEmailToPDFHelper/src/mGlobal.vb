''' <summary>
''' The email tools' global state.
''' </summary>
Public Module mGlobal
    Public objGlobalSettings As cSettings
    Public blnAddinMode As Boolean
    Public TOOLBARNAME As String = "PeldeNor Email to PDF"
    Public IsEnterpriseSetup As Boolean
    Public blnDomainDeployMode As Boolean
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

    Public Enum enPDFExportMode
        None = -1
        Portfolio = 2
        EmbedAttachments
        MergeAllAttachmentsAndEmail
        EmailToPdfWithOriginalAttachments
        EmailBodyToPdfPageAndEmbedAttachments
    End Enum
End Module
