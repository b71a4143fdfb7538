''' <summary>
''' The phrases of the licence dialog. They come from the language text (resource DEO), one
''' "LANG_NAME=phrase" per line, and are loaded once before first use.
''' </summary>
Public Module mTranslation
    Public LANG_ACTIVATE As String
    Public LANG_DAYS_LEFT As String
    Public LANG_EXIT As String
    Public LANG_LICENSE_APPLIED_SUCCESSFULLY As String
    Public LANG_LICENSE_DESC As String
    Public LANG_LICENSE_ENTER_AGAIN As String
    Public LANG_LICENSE_FAILED_POSSIBLE_REASON As String
    Public LANG_LICENSE_INFORMATION As String
    Public LANG_LICENSE_INVALID As String
    Public LANG_LICENSE_NOTE As String
    Public LANG_PURCHASE_LICENSE As String
    Public LANG_REGISTER As String
    Public LANG_REGISTERED_EMAIL As String
    Public LANG_REGISTREATION_KEY As String
    Public LANG_RESET As String
    Public LANG_TRAIL_EXTENDED As String

    Private ReadOnly blnPhrasesLoaded As Boolean = LoadLanguagePhrases()

    Public Sub InitializeLanguagePhrases()
        LoadLanguagePhrases()
    End Sub

    Private Function LoadLanguagePhrases() As Boolean
        SetPhrasesFromText(GetType(mTranslation), ExtractResourceTextContent("LANG"))
        Return True
    End Function
End Module
