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

    Public Sub InitializeLanguagePhrases()
        For Each strLine As String In Split(Replace(ExtractResourceTextContent("LANG"), vbCr, ""), vbLf)
            Dim objField As Reflection.FieldInfo = GetType(mLanguages).GetField(GetContentBeforePhrase(strLine, "="))
            If objField IsNot Nothing Then objField.SetValue(Nothing, GetContentAfterPhrase(strLine, "="))
        Next
    End Sub
End Module
