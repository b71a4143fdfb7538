''' <summary>
''' The phrases of the email tools' windows. They come from the language text (resource DEO of
''' LANG), one "LANG_NAME=phrase" per line, loaded by InitializeLanguagePhrases.
''' </summary>
Public Module mLanguages
    Public LANG_APPOINTMENT As String
    Public LANG_ATTACHMENTS_OUTPUT As String
    Public LANG_AUTO_CHECK_NEW_VERSION_FROM_WWW As String
    Public LANG_CHOOSE_A_LANGUAGE As String
    Public LANG_CONTEXT_MENU_ON_TOP As String
    Public LANG_CONVERT_MERGED_ALL_PDF_EMBED As String
    Public LANG_EXCLUDE_ATTACHMENTS_WHEN_FORWARDING As String
    Public LANG_EXCLUDE_ATTACHMNETS_OUTPUT_AUTO As String
    Public LANG_EXCLUDE_EML As String
    Public LANG_EXCLUDE_HIDDEN_ATTACHMENTS As String
    Public LANG_EXCLUDE_MSG As String
    Public LANG_EXCLUDE_ZIP As String
    Public LANG_EXIT As String
    Public LANG_EXPORT_ATTACHMENTS_TO_PDF As String
    Public LANG_IGNORE_STYLES As String
    Public LANG_INLINE_IMAGES As String
    Public LANG_LANDSCAPE As String
    Public LANG_MAIL As String
    Public LANG_MERGE_ALL_ATTACHMENTS_TO_SINGLE_PDF As String
    Public LANG_ORIENTATION As String
    Public LANG_OUTPUT_ATTACHMENTS_TO_SUBFOLDER As String
    Public LANG_OUTPUT_EXISTING_PDF As String
    Public LANG_OUTPUT_INDIVIDUAL_PDF As String
    Public LANG_OUTPUT_NEW_FILE As String
    Public LANG_OUTPUT_SETTINGS As String
    Public LANG_OUTPUT_TO_SUBFOLDER As String
    Public LANG_OVERWRITE_EXISTING_DOC As String
    Public LANG_PAGE_SETUP As String
    Public LANG_PAPER_SIZE As String
    Public LANG_PORTRAIT As String
    Public LANG_PUT_EMAIL_AT_THE_END_PDF As String
    Public LANG_SAVE As String
    Public LANG_SAVE_AS_PDF_PORTFOLIO As String
    Public LANG_SAVE_AS_PDF_WITH_ORIGINAL_ATTACHMENTS_AS_FILES As String
    Public LANG_TASK As String
    Public LANG_WHEN_APPENDING_TO_EXISTING_PDF As String
    Public LANG_lblRibbonRestartRequired As String
    ''' <summary>
    ''' The phrases of the add-in's ribbon and windows.
    ''' </summary>
    Public LANG_ABOUT As String
    Public LANG_APPEND_TO_EXISTING_PDF As String
    Public LANG_AS_ATTACHMENT_MSG_FILE As String
    Public LANG_AS_ATTACHMENT_PDF_FILE As String
    Public LANG_AS_ORIGINAL_ATTACHMENTS As String
    Public LANG_AS_PDF_PAGES As String
    Public LANG_AUTOMATIC_EXPORT As String
    Public LANG_AUTOMATION As String
    Public LANG_BATCH_EXPORT As String
    Public LANG_BATCH_INFO_STICKY As String
    Public LANG_CANCEL As String
    Public LANG_CHOOSE_ATLEAST_ONE_NAMING_SCHEME As String
    Public LANG_CHOOSE_FOLDER_TO_STORE As String
    Public LANG_CHOOSE_OPTION_TO_CONTINUE As String
    Public LANG_CHOOSE_VALID_FOLDER As String
    Public LANG_CLICK_UPDATE_INFO As String
    Public LANG_CONFIRM_AND_ADD As String
    Public LANG_CONFIRM_TO_ADD_FOLDER As String
    Public LANG_CONVERT_MERGED_ATTACHMENTS_PDF_EMBED As String
    Public LANG_DESTINATION_FOLDER As String
    Public LANG_DOCUMENT_NAME As String
    Public LANG_EXPORT_AS As String
    Public LANG_EXPORT_AS_PDF As String
    Public LANG_EXPORT_SETTINGS As String
    Public LANG_FORWARD_AS As String
    Public LANG_FORWARD_AS_PDF As String
    Public LANG_FORWARD_AS_PDF_PORTFOLIO As String
    Public LANG_FORWARD_AS_SEPARATE_PDFS As String
    Public LANG_FORWARD_COMBINE_ATTACHMENTS_TO_ONE_PDF As String
    Public LANG_FOWARD_AS_PDF_WITH_ORIGINAL_ATTACHMENTS_AS_FILES As String
    Public LANG_FrameNewFolder As String
    Public LANG_GENERIC_NAME As String
    Public LANG_HELP As String
    Public LANG_HELP_TOPICS As String
    Public LANG_HOME_PAGE As String
    Public LANG_INPUT_GENERIC_NAME_INFO As String
    Public LANG_LICENSE_INFORMATION As String
    Public LANG_LIMIT_REACHED As String
    Public LANG_MERGE_TO_SINGLE As String
    Public LANG_NAMING_SCHEME As String
    Public LANG_NEW_FOLDERS_FOR_AUTO_DOC As String
    Public LANG_NEW_FOLDERS_FOR_AUTO_DOC2 As String
    Public LANG_PLEASE_WAIT As String
    Public LANG_PROCEED As String
    Public LANG_PROCESS_ITEMS_IN_FOLDER As String
    Public LANG_PURCHASE_NOW As String
    Public LANG_REGISTER As String
    Public LANG_SELECTED_FOLDER_MAILBOX As String
    Public LANG_SELECT_FOLDER As String
    Public LANG_SEPARATOR As String
    Public LANG_SPECIFY_FOLDER_TO_SAVE_DOCS As String
    Public LANG_SUCCESS_PROCESS As String
    Public LANG_UPDATE_CHANGES As String
    Public LANG_USE_OUTLOOK_METADATA As String
    Public LANG_VIDEO_TOUR As String
    Public LANG_WHAT_DO_YOU_WANT_TO_DO As String
    Public LANG_lblMonitoredFoldersList As String
    Public LANG_optNothing As String
    Public Const CONST_CHECK_FOR_NEW_VERSION As String = "Check for a New Version"

    ''' <summary>
    ''' The languages of the phrases; the language text holds English.
    ''' </summary>
    Public Enum enumLanguages
        English = 0
    End Enum

    Public intLangIndex As enumLanguages = enumLanguages.English

    Public Sub InitializeLanguagePhrases()
        SetPhrasesFromText(GetType(mLanguages), ExtractResourceTextContent("LANG"))
    End Sub
End Module
