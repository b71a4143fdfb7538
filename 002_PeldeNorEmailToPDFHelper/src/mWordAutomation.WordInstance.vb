''' <summary>
''' The part of mWordAutomation that the email and the PDF tools share: the Word instance, the
''' clean-up of temporary files and the email container checks.
''' </summary>
Partial Public Module mWordAutomation
    ''' <summary>
    ''' This Word instance is shared and reused across conversions; ShutdownWord quits it and resets
    ''' it to Nothing.
    ''' </summary>
    Public objWordApplication As Object = Nothing

    ''' <summary>
    ''' Does nothing when objWordApplication is Nothing. Errors from an instance that has already
    ''' exited are ignored, and the reference is cleared so the next conversion starts a new one.
    ''' </summary>
    Public Sub ShutdownWord()
        On Error Resume Next
        If objWordApplication IsNot Nothing Then
            objWordApplication.Quit(0)
            mOutlookCode.ReleaseCOM(objWordApplication, True)
            objWordApplication = Nothing
        End If
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Tries the version-specific ProgIDs newest first and the version-independent one last, and
    ''' returns Nothing when none can be created.
    ''' </summary>
    Public Function GetWordObject() As Object
        Dim objWordObject As Object = Nothing

        On Error Resume Next
        objWordObject = CreateObject("Word.Application.17")
        Err.Clear()

        If objWordObject Is Nothing Then
            On Error Resume Next
            objWordObject = CreateObject("Word.Application.16")
            Err.Clear()
            If objWordObject Is Nothing Then
                On Error Resume Next
                objWordObject = CreateObject("Word.Application.15")
                Err.Clear()
                If objWordObject Is Nothing Then
                    On Error Resume Next
                    objWordObject = CreateObject("Word.Application.14")
                    Err.Clear()
                    If objWordObject Is Nothing Then
                        On Error Resume Next
                        objWordObject = CreateObject("Word.Application.12")
                        Err.Clear()
                        If objWordObject Is Nothing Then
                            On Error Resume Next
                            objWordObject = CreateObject("Word.Application")
                            Err.Clear()
                        End If
                    End If
                End If
            End If
        End If

        Return objWordObject
    End Function

    Public Sub subDeleteTempFilesFolder(ByVal strHTMLRawPath As String)
        'DELETE FILE
        Dim strFolderPath As String
        Dim strHTMFileName As String = ""
        Dim strHTMLFilesFolderName As String
        On Error Resume Next
        Dim objFileInfo As FileInfo = My.Computer.FileSystem.GetFileInfo(strHTMLRawPath)
        If objFileInfo IsNot Nothing Then
            strHTMFileName = objFileInfo.Name
        End If
        strHTMLFilesFolderName = strHTMFileName & "_files"

        strFolderPath = ((fncClearEndSlash(Left(strHTMLRawPath, InStrRev(strHTMLRawPath, "\"))) & "\" & strHTMLFilesFolderName))
        Dim strHTMLPath As String = (fncClearEndSlash(Left(strHTMLRawPath, InStrRev(strHTMLRawPath, "\"))) & "\" & strHTMFileName)

        On Error Resume Next
        ' Each delete runs under its own Resume Next, so a missing file or folder does not stop
        ' the others. OnlyErrorDialogs can still show a dialog on failure.
        My.Computer.FileSystem.DeleteFile(strHTMLRawPath)
        Err.Clear()
        On Error Resume Next
        My.Computer.FileSystem.DeleteDirectory(strFolderPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
        Err.Clear()
        On Error Resume Next
        My.Computer.FileSystem.DeleteDirectory(strHTMLPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
        Err.Clear()

        strHTMLFilesFolderName = GetFileNameWithoutExtension(strHTMFileName) & "_files"
        strFolderPath = ((fncClearEndSlash(Left(strHTMLRawPath, InStrRev(strHTMLRawPath, "\"))) & "\" & strHTMLFilesFolderName))
        strHTMLPath = (fncClearEndSlash(Left(strHTMLRawPath, InStrRev(strHTMLRawPath, "\"))) & "\" & GetFileNameWithoutExtension(strHTMFileName))
        On Error Resume Next
        My.Computer.FileSystem.DeleteDirectory(strFolderPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
        Err.Clear()
        On Error Resume Next
        My.Computer.FileSystem.DeleteDirectory(strHTMLPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
        Err.Clear()
    End Sub

    ''' <summary>
    ''' IsMsgFile, IsZipFile and IsEmlFile check the extension only, ignoring case; file contents
    ''' are not inspected.
    ''' </summary>
    Public Function IsMsgFile(ByVal strFile As String) As Boolean
        Dim strExtension As String = mFileHandling.GetExtensionNameWithoutDotFromFileName(strFile)
        Select Case LCase(strExtension)
            Case "msg"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Function IsZipFile(ByVal strFile As String) As Boolean
        Dim strExtension As String = mFileHandling.GetExtensionNameWithoutDotFromFileName(strFile)
        Select Case LCase(strExtension)
            Case "zip"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Function IsEmlFile(ByVal strFile As String) As Boolean
        Dim strExtension As String = mFileHandling.GetExtensionNameWithoutDotFromFileName(strFile)
        Select Case LCase(strExtension)
            Case "eml"
                Return True
            Case Else
                Return False
        End Select
    End Function
End Module
