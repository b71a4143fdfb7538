' Turns a folder of extracted email attachments into PDFs, and lists the files in that folder.
' AttachmentsToPDF reads the global settings and the chosen PDF export mode to decide whether
' attachments are exported and into which folder. It creates that folder when needed and hands the
' actual conversion to ConvertAttachmentsToPDF. The three listing functions walk one folder, skip
' the ExtLst.txt and ReorderList.txt control files, and return full paths as a string array built
' by joining with newlines and splitting again. IsChildAttachment compares two attachment names
' around the " --- " and ".pdf #" markers, and every function sends runtime errors to
' subGlobalErrorHandler and then returns its type's default value.
Imports PeldeNor.EmailToPDFHelper
Imports PeldeNor.EmailToPDFHelper.mGlobal

Partial Module mMain

    ''' <summary>
    ''' Returns whatever ConvertAttachmentsToPDF returns, or an empty string when export is switched
    ''' off, the format is not PDF or the temp folder is missing. strSourceFilesInFolder and
    ''' intConvertedPdfs are passed through ByRef so the converter can fill them.
    ''' strDestinationAttachmentsFolder is reset here and is set only when a common attachments
    ''' subfolder is built.
    ''' </summary>
    Public Function AttachmentsToPDF(ByVal DestinationFile As String,
                                     ByVal strAttachmentsTempFolderPath As String,
                                     ByVal intFileFormat As Integer,
                                     ByRef BackgroundWorker1 As System.ComponentModel.BackgroundWorker,
                                     ByRef e As System.ComponentModel.DoWorkEventArgs,
                                     ByVal intEmailCounter As Integer,
                                     Optional ByVal strParentMergedPDFPath As String = "",
                                     Optional ByVal blnLocalForward As Boolean = False,
                                     Optional ByVal blnAdvancedMode As Boolean = False,
                                     Optional ByRef strSourceFilesInFolder As String = "",
                                     Optional ByVal blnOutputRawPDFOnly As Boolean = False,
                                     Optional ByRef intConvertedPdfs As Integer = 0,
                                     Optional ByRef strDestinationAttachmentsFolder As String = "") As String

        On Error GoTo ErrLabel

        If objGlobalSettings Is Nothing Then

            Exit Function

        End If

        Dim functionReturnValue As String
        Dim blnExportPDFs As Boolean

        functionReturnValue = ""
        strDestinationAttachmentsFolder = ""

        blnExportPDFs = True

        ' Only locally forwarded mails consult intExcludeAttachmentPDFs; for other mails the flag
        ' stays True until the check below.
        If blnLocalForward = True Then

            If objGlobalSettings.intExcludeAttachmentPDFs = 0 Then

                blnExportPDFs = True

            Else

                blnExportPDFs = False

            End If

        End If

        ' Export also requires intExportAttachmentsToPDF; any nonzero value enables
        ' it.
        blnExportPDFs = blnExportPDFs AndAlso CBool(objGlobalSettings.intExportAttachmentsToPDF)

        If blnExportPDFs = True Then

            'file is only processed if OutputFileType is PDF
            If strAttachmentsTempFolderPath <> "" And intFileFormat = typExportToFile.wdFormatPDF Then

                If My.Computer.FileSystem.DirectoryExists(strAttachmentsTempFolderPath) = True Then

                    Dim strParentPath As String = ""
                    Dim DestinationFileShortName As String

                    ' The folder and base name come from the merged parent PDF when one is given,
                    ' otherwise from DestinationFile itself.
                    If strParentMergedPDFPath = "" Then

                        strParentPath = fncClearEndSlash(mWordAutomation.GetParentFolderFromChildFolderPath(DestinationFile))
                        DestinationFileShortName = mFileHandling.GetFileNameWithoutExtension(mFileHandling.GetFolderNameFromPath(DestinationFile))

                    Else

                        strParentPath = fncClearEndSlash(mWordAutomation.GetParentFolderFromChildFolderPath(strParentMergedPDFPath))
                        DestinationFileShortName = mFileHandling.GetFileNameWithoutExtension(mFileHandling.GetFolderNameFromPath(strParentMergedPDFPath))

                    End If

                    ' With no Case Else, any other export mode keeps strParentPath as derived
                    ' above.
                    Select Case intChosenPDFExportFile

                        Case enPDFExportMode.IntegratedPDF, enPDFExportMode.MergedPDF

                            If objGlobalSettings.intOutputToSubFolder Then

                                Dim strCommonPDFsPath As String = ""

                                ' The folder is built as parent plus the destination's short name
                                ' plus a suffix, e.g. parent C:\Out and short name Mail1 give
                                ' C:\Out\Mail1_PDFs or C:\Out\Mail1_Attachments_PDFs.
                                strCommonPDFsPath = fncClearEndSlash(strParentPath) & "\" & DestinationFileShortName

                                'plausible morphing between attachments path and email pdf export path if the later is enabled as subfolder
                                If objGlobalSettings.intOutputEmailPDFToSubFolder Then

                                    ' The truncation is asked to leave room for the suffix
                                    ' appended next: 5 characters for "_PDFs" and 17 for
                                    ' "_Attachments_PDFs".
                                    strCommonPDFsPath = mFileHandling.GetTruncatedFullFolderPath(strCommonPDFsPath, Len("_PDFs"))
                                    strParentPath = fncClearEndSlash(strCommonPDFsPath) & "_PDFs"

                                Else

                                    strCommonPDFsPath = mFileHandling.GetTruncatedFullFolderPath(strCommonPDFsPath, Len("_Attachments_PDFs"))
                                    strParentPath = fncClearEndSlash(strCommonPDFsPath) & "_Attachments_PDFs"

                                End If

                                ' Reported to the caller only in this branch, so callers see a
                                ' non-empty folder only when a common subfolder was chosen.
                                strDestinationAttachmentsFolder = strParentPath

                            Else

                                strParentPath = fncClearEndSlash(strParentPath)

                            End If

                        Case enPDFExportMode.IntegratedPDF_and_MultipleSourcePDFs

                            ' Blanking the path skips folder creation and passes "" as the target
                            ' folder to ConvertAttachmentsToPDF.
                            strParentPath = ""

                    End Select

                    If strParentPath <> "" Then

                        If My.Computer.FileSystem.DirectoryExists(strParentPath) = False Then

                            ' Switching to inline handling lets a failed CreateDirectory be caught
                            ' here instead of jumping to ErrLabel.
                            On Error Resume Next

                            My.Computer.FileSystem.CreateDirectory(strParentPath)

                            ' If the folder cannot be created, nothing is converted and the
                            ' function returns Nothing. strDestinationAttachmentsFolder may
                            ' already hold the folder that failed.
                            If Err.Number <> 0 Then

                                Err.Clear()
                                Exit Function

                            End If

                        End If

                    End If

                    functionReturnValue = ConvertAttachmentsToPDF(strAttachmentsTempFolderPath,
                                                                                          strParentPath,
                                                                                          DestinationFile,
                                                                                          BackgroundWorker1,
                                                                                          e,
                                                                                          intEmailCounter,
                                                                                          blnLocalForward,
                                                                                          blnAdvancedMode,
                                                                                          strSourceFilesInFolder,
                                                                                          blnOutputRawPDFOnly,
                                                                                          intConvertedPdfs)

                End If

            End If

        End If

        Return functionReturnValue
        Exit Function

' Errors are logged with the procedure name, and the function then ends and returns Nothing.
ErrLabel:

        'Work Item 6085
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.AttachmentsToPDF")

    End Function

    ''' <summary>
    ''' Has no declared return type, so it returns Object holding the String array from Split. The
    ''' ByRef count is a separate figure and may be larger than the array.
    ''' </summary>
    Public Function GetAttachmentsInfo(ByVal strAttachmentFolderPath As String,
                                       Optional ByRef intTotalAttachments As Integer = 0)

        On Error GoTo ErrLabel

        Dim strAllPDFsName As String = ""
        Dim directory As System.IO.DirectoryInfo
        Dim inthighest As Integer = 0

        If My.Computer.FileSystem.DirectoryExists(strAttachmentFolderPath) Then

            directory = My.Computer.FileSystem.GetDirectoryInfo(strAttachmentFolderPath)

            If Not directory Is Nothing Then

                ' Counts every file, including the two control files and "Untitled Attachment"
                ' files that the loop leaves out. For example, five files of which two are control
                ' files give a count of 5 but only three paths.
                inthighest = (From file In directory.GetFiles()).Count

                For Each Attachment As System.IO.FileInfo In directory.GetFiles()

                    If Attachment.Name <> "ExtLst.txt" And Attachment.Name <> "ReorderList.txt" Then

                        ' The match is case-sensitive and can fall anywhere in the name.
                        If InStr(Attachment.Name, "Untitled Attachment", CompareMethod.Binary) = 0 Then

                            If strAllPDFsName = "" Then

                                strAllPDFsName = Attachment.FullName

                            Else

                                strAllPDFsName = strAllPDFsName & vbNewLine & Attachment.FullName

                            End If

                        End If

                    End If

                Next

            End If

        End If

        ' Zero when the folder does not exist.
        intTotalAttachments = inthighest

        ' Split of an empty string yields a one-element array holding "", so callers get one blank
        ' entry, not an empty array, when nothing matched. GetFiles gives no guaranteed order, so
        ' the order of paths is not guaranteed either.
        GetAttachmentsInfo = Split(strAllPDFsName, vbNewLine)


        Exit Function

ErrLabel:

        'Work Item 6085
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.GetAttachmentsInfo")

    End Function
    ''' <summary>
    ''' Lists files that should be embedded as they are instead of converted, under the same
    ''' skipping rules as GetAttachmentsInfo, and returns a newline-split array in the same way.
    ''' </summary>
    Public Function GetUnsupportedAttachmentsInfo(ByVal strAttachmentFolderPath As String)

        On Error GoTo ErrLabel

        Dim strAllPDFsName As String = ""
        Dim directory As System.IO.DirectoryInfo
        Dim inthighest As Integer = 0

        If My.Computer.FileSystem.DirectoryExists(strAttachmentFolderPath) Then

            directory = My.Computer.FileSystem.GetDirectoryInfo(strAttachmentFolderPath)

            If Not directory Is Nothing Then

                inthighest = (From file In directory.GetFiles()).Count

                For Each Attachment As System.IO.FileInfo In directory.GetFiles()

                    If Attachment.Name <> "ExtLst.txt" And Attachment.Name <> "ReorderList.txt" Then

                        If InStr(Attachment.Name, "Untitled Attachment", CompareMethod.Binary) = 0 Then

                            ' Unsupported formats are listed only when
                            ' intEmbedUnsupportedAttachmentsInOriginalFormat is nonzero and the
                            ' name carries no " ---" marker.
                            If Not mFileFormats.IsSupportedSourceFileFormat(Attachment.Name) Then

                                If objGlobalSettings.intEmbedUnsupportedAttachmentsInOriginalFormat Then

                                    If InStr(Attachment.Name, " ---", CompareMethod.Binary) = 0 Then

                                        If strAllPDFsName = "" Then

                                            strAllPDFsName = Attachment.FullName

                                        Else

                                            strAllPDFsName = strAllPDFsName & vbNewLine & Attachment.FullName

                                        End If

                                    End If

                                End If

                            Else

                                ' Supported formats are listed only if they are also exempted and
                                ' intEmbedExemptedAttachmentsToPdf is nonzero.
                                If mFileFormats.IsExemptedFileFormat(Attachment.Name) Then

                                    If objGlobalSettings.intEmbedExemptedAttachmentsToPdf Then

                                        If strAllPDFsName = "" Then

                                            strAllPDFsName = Attachment.FullName

                                        Else

                                            strAllPDFsName = strAllPDFsName & vbNewLine & Attachment.FullName

                                        End If

                                    End If

                                End If

                            End If

                        End If

                    End If

                Next

            End If

        End If

        GetUnsupportedAttachmentsInfo = Split(strAllPDFsName, vbNewLine)


        Exit Function

ErrLabel:

        'Work Item 6085
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.GetUnsupportedAttachmentsInfo")

    End Function

    ''' <summary>
    ''' Lists every file except the two control files, including "Untitled Attachment" files, using
    ''' no settings. An empty or missing folder again gives a single "" entry.
    ''' </summary>
    Public Function GetAllFilesInArrayFromFolder(ByVal strTempFolder As String)

        On Error GoTo ErrLabel

        Dim strAllPDFsName As String = ""
        Dim directory As System.IO.DirectoryInfo

        If My.Computer.FileSystem.DirectoryExists(strTempFolder) Then

            directory = My.Computer.FileSystem.GetDirectoryInfo(strTempFolder)

            If Not directory Is Nothing Then

                For Each Attachment As System.IO.FileInfo In directory.GetFiles()

                    If Attachment.Name <> "ExtLst.txt" And Attachment.Name <> "ReorderList.txt" Then

                        If strAllPDFsName = "" Then

                            strAllPDFsName = Attachment.FullName

                        Else

                            strAllPDFsName = strAllPDFsName & vbNewLine & Attachment.FullName

                        End If

                    End If

                Next

            End If

        End If

        GetAllFilesInArrayFromFolder = Split(strAllPDFsName, vbNewLine)


        Exit Function

ErrLabel:

        'Work Item 6085
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.GetAllFilesInArrayFromFolder")

    End Function

    ''' <summary>
    ''' True when the name before " --- " in the current attachment appears inside the segment of
    ''' the last attachment's name that follows ".pdf #".
    ''' </summary>
    Private Function IsChildAttachment(ByVal strCurrentAttachmentName As String,
                                            ByVal strLastAttachmentName As String) As Boolean
        On Error GoTo ErrLabel

        Dim functionReturnValue As Boolean = False

        Dim strAttachmentNameBefore As String = ""
        Dim strAttachmentNameBetwen As String = ""

        ' A name whose text before " --- " is blank or whitespace never counts as a child.
        strAttachmentNameBefore = Trim(GetContentBeforePhrase(strCurrentAttachmentName, " --- "))

        If strAttachmentNameBefore <> "" Then

            strAttachmentNameBetwen = Trim(GetContentBetweenTwoPhrases(strLastAttachmentName, ".pdf #", " --- "))

            ' When the between-phrases helper gives back the whole last name, the code falls back
            ' to taking all text after ".pdf #".
            If strAttachmentNameBetwen = strLastAttachmentName Then

                strAttachmentNameBetwen = Trim(GetContentAfterPhrase(strLastAttachmentName, ".pdf #"))

            End If

            If strAttachmentNameBetwen <> "" Then

                ' Case-sensitive substring test. For example, a prefix of "Report" inside a
                ' segment of "Mail Report" gives True, while a segment of "report" gives False.
                If InStr(strAttachmentNameBetwen, strAttachmentNameBefore, CompareMethod.Binary) > 0 Then

                    functionReturnValue = True

                End If

            End If

        End If

        Return functionReturnValue
        Exit Function

' After logging, the function ends without reaching Return and yields False.
ErrLabel:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.IsChildAttachment")

    End Function
End Module
