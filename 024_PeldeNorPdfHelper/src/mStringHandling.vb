Public Module mStringHandling

    ''' <summary>
    ''' The path to write a new output to under the overwrite policy (intOverwritePdfOutput of the
    ''' settings, or of the monitored folder given): 0 overwrites, 1 first renames an existing file
    ''' to "name.bak", any other value keeps it and returns the next free name.
    ''' </summary>
    Public Function GetFileNamePathAfterOverwritePolicy(ByVal strFile As String, Optional ByVal objMonitoredFolder As Object = Nothing) As String
        On Error GoTo L0
        Dim intPolicy As Integer = If(objMonitoredFolder Is Nothing, objGlobalSettings.intOverwritePdfOutput, objMonitoredFolder.intOverwritePdfOutput)
        If Not My.Computer.FileSystem.FileExists(strFile) Or intPolicy = 0 Then Return strFile
        If intPolicy = 1 Then
            DeleteFileIOWithoutConfirmation(strFile & ".bak")
            My.Computer.FileSystem.MoveFile(strFile, strFile & ".bak")
            Return strFile
        End If
        Return GetFileNamePathWithoutOverwriting(strFile)
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mStringHandling.GetFileNamePathAfterOverwritePolicy")
        Return strFile
    End Function

    ''' <summary>
    ''' The text before the first strPhrase, "" when it isn't there.
    ''' </summary>
    Public Function GetContentBeforePhrase(ByVal strText As String, ByVal strPhrase As String) As String
        Dim intPos As Integer = InStr(strText, strPhrase)
        Return If(intPos > 0, Left(strText, intPos - 1), "")
    End Function

    ''' <summary>
    ''' The text before the last strPhrase, "" when it isn't there.
    ''' </summary>
    Public Function GetContentBeforePhraseRev(ByVal strText As String, ByVal strPhrase As String) As String
        Dim intPos As Integer = InStrRev(strText, strPhrase)
        Return If(intPos > 0, Left(strText, intPos - 1), "")
    End Function

    ''' <summary>
    ''' The text after the first strPhrase, "" when it isn't there.
    ''' </summary>
    Public Function GetContentAfterPhrase(ByVal strText As String, ByVal strPhrase As String) As String
        Dim intPos As Integer = InStr(strText, strPhrase)
        Return IIf(intPos > 0, Mid(strText, intPos + Len(strPhrase)), "")
    End Function

    ''' <summary>
    ''' The text between the first strStart and the next strEnd after it; strText itself when
    ''' either is missing.
    ''' </summary>
    Public Function GetContentBetweenTwoPhrases(ByVal strText As String, ByVal strStart As String, ByVal strEnd As String) As String
        Dim intStart As Integer = InStr(strText, strStart)
        If intStart = 0 Then Return strText
        intStart += Len(strStart)
        Dim intEnd As Integer = InStr(intStart, strText, strEnd)
        If intEnd = 0 Then Return strText
        Return Mid(strText, intStart, intEnd - intStart)
    End Function

    ''' <summary>
    ''' The text between the last strEnd and the last strStart before it; strText itself when
    ''' either is missing. "a (1) (3 Pages)" with "(" and " Pages)" gives "3".
    ''' </summary>
    Public Function GetContentBetweenTwoPhrasesRev(ByVal strText As String, ByVal strStart As String, ByVal strEnd As String) As String
        Dim intEnd As Integer = InStrRev(strText, strEnd)
        If intEnd = 0 Then Return strText
        Dim intStart As Integer = InStrRev(strText, strStart, intEnd)
        If intStart = 0 Then Return strText
        Return Mid(strText, intStart + Len(strStart), intEnd - intStart - Len(strStart))
    End Function

    ''' <summary>
    ''' Sets the phrase fields of a language module (objModule) from the language text, one
    ''' "LANG_NAME=phrase" per line; lines naming no field of it are passed over.
    ''' </summary>
    Public Sub SetPhrasesFromText(ByVal objModule As Type, ByVal strText As String)
        For Each strLine As String In Split(Replace(strText, vbCr, ""), vbLf)
            Dim objField As Reflection.FieldInfo = objModule.GetField(GetContentBeforePhrase(strLine, "="))
            If objField IsNot Nothing Then objField.SetValue(Nothing, GetContentAfterPhrase(strLine, "="))
        Next
    End Sub

    ''' <summary>
    ''' Shortens a file name to intMaxLength characters, keeping its extension.
    ''' </summary>
    Public Function TruncateFileNamesWithInnerAttachmentSpace(ByVal strFileName As String, ByVal intMaxLength As Integer) As String
        If Len(strFileName) <= intMaxLength Then Return strFileName
        Dim strExtension As String = GetExtensionNameFromFileName(strFileName)
        Return Left(GetFileNameWithoutExtension(strFileName), Math.Max(1, intMaxLength - Len(strExtension))) & strExtension
    End Function

    Public Function RemoveDiacritics(ByVal strText As String) As String
        Return New String(strText.Normalize(NormalizationForm.FormD).Where(Function(c) CharUnicodeInfo.GetUnicodeCategory(c) <> UnicodeCategory.NonSpacingMark).ToArray).Normalize(NormalizationForm.FormC)
    End Function

    Private Function CipherOf(ByVal blnEncrypt As Boolean) As ICryptoTransform
        Using objMD5 As MD5 = MD5.Create()
            Dim objTripleDES As TripleDES = TripleDES.Create()
            objTripleDES.Key = objMD5.ComputeHash(Encoding.UTF8.GetBytes("PeldeNor settings"))
            objTripleDES.Mode = CipherMode.ECB
            Return IIf(blnEncrypt, objTripleDES.CreateEncryptor(), objTripleDES.CreateDecryptor())
        End Using
    End Function

    ''' <summary>
    ''' Encrypts a settings value so that it isn't stored as plain text; "" stays "".
    ''' </summary>
    Public Function fncEncrypt(ByVal strText As String) As String
        If fNZ(strText, VariantType.Char) = "" Then Return ""
        Dim arrBytes() As Byte = Encoding.UTF8.GetBytes(strText)
        Return Convert.ToBase64String(CipherOf(True).TransformFinalBlock(arrBytes, 0, arrBytes.Length))
    End Function

    ''' <summary>
    ''' Reverses fncEncrypt; a value it can't read gives "".
    ''' </summary>
    Public Function fncDecrypt(ByVal strText As String) As String
        Try
            If fNZ(strText, VariantType.Char) = "" Then Return ""
            Dim arrBytes() As Byte = Convert.FromBase64String(strText)
            Return Encoding.UTF8.GetString(CipherOf(False).TransformFinalBlock(arrBytes, 0, arrBytes.Length))
        Catch ex As Exception When TypeOf ex Is FormatException Or TypeOf ex Is CryptographicException
            Return ""
        End Try
    End Function
End Module
