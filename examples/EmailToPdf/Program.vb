''' <summary>
''' The add-in's part for mail files (.eml, .msg): each mail is opened through Redemption, its
''' page written as HTML and its attachments saved to a folder (002's ReplaceinlineImageCIDToFilePath
''' and subSaveAttachmentsToFolder), then PeldeNor.EmailToPDFProcess is started with the command the
''' add-in gives it. The messages the process sends on the pipe PIPE_NAME are printed, with the
''' content of the index file each one names.
''' </summary>
Module Program
    Private Const USAGE As String = "EmailToPdf save|forward|sticky <mode> <mail> [<output without .pdf>]" & vbLf &
        "EmailToPdf merge|batch|append <mode> <output, folder or existing PDF> <forward 0|1> <mail>..." & vbLf &
        "EmailToPdf settings"

    Function Main(ByVal args As String()) As Integer
        If args.Length = 0 Then Console.WriteLine(USAGE) : Return 2
        objGlobalSettings = New cSettings
        objGlobalSettings.ReadSettings()
        Dim strCommand As String
        Select Case args(0)
            Case "settings"
                strCommand = "Settings|0|"
            Case "save", "forward", "sticky"
                ' -1 is the saved mode, which the add-in works out before it saves the attachments and starts the process.
                If args(0) <> "sticky" And args(1) = "-1" Then args(1) = CStr(CInt(objGlobalSettings.intAttachmentsPDF))
                Dim objMail As Object = CreateObject("Redemption.RDOSession").GetMessageFromMsgFile(args(2))
                Dim strPage As String = SaveMailPage(objMail)
                Dim strAttachments As String = SaveAttachments(objMail, CInt(args(1)), args(0) = "sticky")
                Dim strSubject As String = EncodeFriendlyCommandParameter(objMail.Subject)
                If args(0) = "sticky" Then
                    strCommand = EncodeFriendlyCommandParameter(strPage) & "|StickyPDF|" & objMail.EntryID & "|" & StoreID(objMail) & "|" & args(1) & "|" & EncodeFriendlyCommandParameter(strAttachments) & "|" & strSubject & "|"
                Else
                    Dim strOutput As String = If(args(0) = "forward", fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GetValidWindowsFileName(objMail.Subject), WindowsPath(args(3)))
                    strCommand = EncodeFriendlyCommandParameter(strPage) & "|" & EncodeFriendlyCommandParameter(strOutput) & "|17|" & CInt(args(0) = "forward") & "|" & args(1) & "|" &
                        EncodeFriendlyCommandParameter(strAttachments) & "|0|" & strSubject & "|0||" & objMail.EntryID & "|" & StoreID(objMail) & "|"
                End If
            Case "merge", "batch", "append"
                strCommand = EncodeFriendlyCommandParameter(WriteJobList(args)) & "|" & CInt(args(3) = "1") & "|" & args(1) & "|" &
                    CInt(args(0) <> "batch" And (args(0) = "merge" Or CInt(args(1)) = enPDFExportMode.CombineIntoDocx)) & "|" & CInt(args(0) = "append") & "|0|0||"
            Case Else
                Console.WriteLine(USAGE) : Return 2
        End Select
        Return RunProcess(strCommand)
    End Function

    ''' <summary>
    ''' A path as Windows writes it, which is how the helper and the process take paths apart
    ''' (MONO_IOMAP=all reads it back).
    ''' </summary>
    Private Function WindowsPath(ByVal strPath As String) As String
        Return Replace(Path.GetFullPath(strPath), "/", "\")
    End Function

    ''' <summary>
    ''' The store of the mail's folder, as the add-in reads it from the Outlook item.
    ''' </summary>
    Private Function StoreID(ByVal objMail As Object) As String
        Return CreateObject("Outlook.Application").Session.GetItemFromID(objMail.EntryID).Parent.StoreID
    End Function

    ''' <summary>
    ''' The mail's page as HTML in a folder of its own, as the add-in saves it for the process.
    ''' </summary>
    Private Function SaveMailPage(ByVal objMail As Object) As String
        Return ReplaceinlineImageCIDToFilePath(objMail, fncClearEndSlash(GetWindowsTempEpoSubFolder()) & "\" & GetValidWindowsFileName(objMail.Subject))
    End Function

    ''' <summary>
    ''' The attachments in a folder of their own; for a sticky PDF without the lists that the
    ''' conversion of several mails reads.
    ''' </summary>
    Private Function SaveAttachments(ByVal objMail As Object, ByVal intMode As enPDFExportMode, Optional ByVal blnSticky As Boolean = False) As String
        Dim blnExcludeInline As Boolean = objGlobalSettings.intExcludeInlineImages <> 0
        Dim blnExcludeHidden As Boolean = objGlobalSettings.intExcludeHiddenAttachments <> 0
        If blnSticky Then Return subSaveAttachmentsToFolderStickyPDF(objMail, GetWindowsTempEpoFolder(), GenerateRandomString(7), blnExcludeInline, blnExcludeHidden, False, True, "", intMode)
        Return subSaveAttachmentsToFolder(objMail, GetWindowsTempEpoFolder(), GenerateRandomString(7), blnExcludeInline, blnExcludeHidden, False, True, "", False, False, intMode)
    End Function

    ''' <summary>
    ''' The job list of several mails: one ConvertFile element each (format, page, destination,
    ''' attachment folder, caption) and the PDF they go into.
    ''' </summary>
    Private Function WriteJobList(ByVal args As String()) As String
        Dim objList As New XmlDocument
        Dim objRoot As XmlNode = objList.AppendChild(objList.CreateElement("DocumentProcess"))
        For intMail As Integer = 4 To args.Length - 1
            Dim objMail As Object = CreateObject("Redemption.RDOSession").GetMessageFromMsgFile(args(intMail))
            Dim strDestination As String = If(args(0) = "batch", fncClearEndSlash(WindowsPath(args(2))) & "\", fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & (intMail - 3) & " ") & GetValidWindowsFileName(objMail.Subject)
            Dim objFile As XmlNode = objRoot.AppendChild(objList.CreateElement("ConvertFile"))
            For Each strValue As String In {"17", SaveMailPage(objMail), strDestination, SaveAttachments(objMail, CInt(args(1))), "Email " & (intMail - 3) & ": " & objMail.Subject}
                objFile.AppendChild(objList.CreateElement("Value")).InnerText = strValue
            Next
        Next
        objRoot.AppendChild(objList.CreateElement("PDFFilePath")).InnerText = If(args(0) = "batch", "", GetFilePathWithoutExtensionGeneric(WindowsPath(args(2))))
        Dim strListPath As String = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateRandomString(7) & ".xml"
        objList.Save(strListPath)
        Return strListPath
    End Function

    ''' <summary>
    ''' Starts the process and prints each message until it has ended; returns its exit code.
    ''' </summary>
    Private Function RunProcess(ByVal strCommand As String) As Integer
        Console.WriteLine("PeldeNor.EmailToPDFProcess " & strCommand)
        Dim objListener As New Threading.Thread(AddressOf Listen) With {.IsBackground = True}
        objListener.Start()
        Dim strProgram As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PeldeNor.EmailToPDFProcess.exe")
        ' The backslashes are doubled as in subExecute: Mono splits the arguments as a shell does.
        Using objProcess As Process = Process.Start(New ProcessStartInfo("mono", """" & strProgram & """ " & Replace(strCommand, "\", "\\")) With {.UseShellExecute = False})
            objProcess.WaitForExit()
            Threading.Thread.Sleep(1000)
            SyncLock GetType(Program)
                Return objProcess.ExitCode
            End SyncLock
        End Using
    End Function

    ''' <summary>
    ''' Each message is one connection; the next instance of the pipe waits before a message is
    ''' read, so none is missed.
    ''' </summary>
    Private Sub Listen()
        Dim objNext As New NamedPipeServerStream(PIPE_NAME, PipeDirection.In, NamedPipeServerStream.MaxAllowedServerInstances)
        Do
            Dim objPipe As NamedPipeServerStream = objNext
            objPipe.WaitForConnection()
            objNext = New NamedPipeServerStream(PIPE_NAME, PipeDirection.In, NamedPipeServerStream.MaxAllowedServerInstances)
            SyncLock GetType(Program)
                Using objReader As New StreamReader(objPipe)
                    Dim strMessage As String = objReader.ReadToEnd()
                    Console.WriteLine("message: " & strMessage)
                    Dim strIndexFile As String = Split(strMessage, "|")(Math.Min(1, UBound(Split(strMessage, "|"))))
                    If LCase(Right(strIndexFile, 4)) = ".xml" AndAlso File.Exists(strIndexFile) Then Console.WriteLine(File.ReadAllText(strIndexFile))
                End Using
            End SyncLock
        Loop
    End Sub
End Module
