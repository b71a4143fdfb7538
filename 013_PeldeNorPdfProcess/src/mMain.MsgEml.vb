' Decides whether a conversion run produces portfolio output and unpacks zip archives into an
' output folder so that their entries can be converted. ExtractZipFile writes each entry as a file
' named after its zip and records it in mSettings.PDFParameters.dicFiles. Zip entries recurse back
' into ExtractZipFile through ExtractFilesFromMsgEmlZipAttachment, so nesting is handled to any
' depth. ExtractZipFile3 is a flat variant that prefixes names, overwrites files and registers
' nothing. Both can delete the source zip once its loop finishes, and errors go to
' subGlobalErrorHandler with the numbered line from Erl.
Imports System.IO
Imports System.IO.Compression
Imports PeldeNor.PdfHelper

Partial Public Module mMain

    ''' <summary>
    ''' Chooses a result from the current action type and the global settings, and returns False for
    ''' any action type not handled below. The settings intEmbedUnsupportedFilesInOriginalFormat and
    ''' intZIPChoice are integers tested as Booleans, so any nonzero value counts as True.
    ''' </summary>
    Private Function IsPortFolioOutput() As Boolean
10:     On Error GoTo ErrorHandler

20:     Dim blnPortFolioOutput As Boolean = False

30:     Select Case mSettings.ActionType
            ' PDFtoPDF and ZipToPDF depend only on the embed setting. FileToPDF and DWGToPDF are
            ' also True when the export mode is MergeAll, and MsgEmlToPDF depends only on whether
            ' the email choice equals Portfolio.
            Case mSettings.enActionType.PDFtoPDF
40:             If objGlobalSettings.intEmbedUnsupportedFilesInOriginalFormat Then
50:                 blnPortFolioOutput = True
60:             End If
70:         Case mSettings.enActionType.FileToPDF
80:             If mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.MergeAll Then
90:                 blnPortFolioOutput = True
100:            Else
110:                If objGlobalSettings.intEmbedUnsupportedFilesInOriginalFormat Then
120:                    blnPortFolioOutput = True
130:                End If
140:            End If
150:        Case mSettings.enActionType.DWGToPDF
160:            If mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.MergeAll Then
170:                blnPortFolioOutput = True
180:            Else
190:                If objGlobalSettings.intEmbedUnsupportedFilesInOriginalFormat Then
200:                    blnPortFolioOutput = True
210:                End If
220:            End If
230:        Case mSettings.enActionType.MsgEmlToPDF
240:            If objGlobalSettings.intEmailChoice = mGlobal.enPDFExportMode.Portfolio Then
250:                blnPortFolioOutput = True
260:            End If
270:        Case mSettings.enActionType.ZipToPDF
280:            If objGlobalSettings.intEmbedUnsupportedFilesInOriginalFormat Then
290:                blnPortFolioOutput = True
300:            End If
310:    End Select

320:    Return blnPortFolioOutput
' On error the handler runs and the function reaches End Function without a Return, so the caller
' gets the Boolean default of False.
ErrorHandler:
340:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.IsPortFolioOutput")
    End Function

End Module

Public Module mMsgEml

    ''' <summary>
    ''' Acts only when the attachment name is a zip. It passes True for blnDeleteParentFile, so the
    ''' nested zip is deleted after it is unpacked, and None for the local mode, so the MergeAll
    ''' check never blocks deeper recursion.
    ''' </summary>
    Private Sub ExtractFilesFromMsgEmlZipAttachment(strAttachmentName As String, strAttachmentPath As String, strAttachmentFolderPath As String, Optional intPDFType As mGlobal.enPDFExportMode = mGlobal.enPDFExportMode.None, Optional blnInnerChildFile As Boolean = False, Optional ParentRelativeFolderPath As String = "")
10:     On Error GoTo errHandler

140:    If mWordAutomation.IsZipFile(strAttachmentName) Then
190:        ExtractZipFile(strAttachmentPath, strAttachmentFolderPath, intPDFType, True, enPDFExportMode.None, blnInnerChildFile, ParentRelativeFolderPath)
210:    End If


230:    Exit Sub
errHandler:
240:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mMsgEml.ExtractFilesFromMsgEmlZipAttachment")
    End Sub
    ''' <summary>
    ''' Works like ExtractFilesFromMsgEmlZipAttachment but for the ExtractZipFile3 path, so it
    ''' passes no child flag and no relative folder.
    ''' </summary>
    Private Sub ExtractFilesFromMsgEmlZipAttachment3(strAttachmentName As String, strAttachmentPath As String, strAttachmentFolderPath As String, Optional intPDFType As mGlobal.enPDFExportMode = mGlobal.enPDFExportMode.None)
10:     On Error GoTo errHandler

140:    If mWordAutomation.IsZipFile(strAttachmentName) Then
190:        ExtractZipFile3(strAttachmentPath, strAttachmentFolderPath, intPDFType, True, enPDFExportMode.None)
210:    End If


230:    Exit Sub
errHandler:
240:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mMsgEml.ExtractFilesFromMsgEmlZipAttachment3")
    End Sub
    ''' <summary>
    ''' Uses the optional arguments to control recursion. intPDFType decides whether entries receive
    ''' a relative OutputFile and whether nested zips get their own folder. blnInnerChildFile stops
    ''' files from being registered in dicFiles, and ParentRelativeFolderPath replaces each entry's
    ''' own folder path. A MergeAll local mode turns off all nested extraction.
    ''' </summary>
    Public Sub ExtractZipFile(strZipFile As String, strOutputFolder As String, Optional intPDFType As mGlobal.enPDFExportMode = mGlobal.enPDFExportMode.None, Optional blnDeleteParentFile As Boolean = False,
                              Optional intLocalPDFExportMode As mGlobal.enPDFExportMode = mGlobal.enPDFExportMode.None, Optional blnInnerChildFile As Boolean = False, Optional ParentRelativeFolderPath As String = "")
10:     On Error GoTo errHandler

20:     Dim strOutputFileName As String = ""
30:     Dim strOutputFilePath As String = ""
40:     Dim strBaseZipName As String = ""
50:     Dim strExtension As String = ""
60:     Dim strFileFirst60Characters As String = ""

70:     strBaseZipName = mFileHandling.GetFileNameWithoutExtension(strZipFile)
80:     If strBaseZipName <> "" Then
90:         strBaseZipName = strBaseZipName & ".zip"
100:    End If

        ' A new cFileInfo is created for each extracted file, so every dictionary key gets its own
        ' details object.
        Dim objFileDetails As mSettings.cFileInfo
130:    Dim strAttacmentsFolder As String = ""
140:    Dim blnInnerFilesAvailable As Boolean = False
150:    Dim strOutputPDFFilePath As String = ""
160:    Dim strRelativeZipFolderPath As String = ""

        'Extract all files into ZIP file and create new file in Output Folder.
        'To extract all files into zip file, first open ZipArchive object of Zip file.

170:    Using archive As Compression.ZipArchive = ZipFile.OpenRead(strZipFile)

180:        For Each entry As Compression.ZipArchiveEntry In archive.Entries

190:            strAttacmentsFolder = ""
200:            strOutputPDFFilePath = ""
210:            blnInnerFilesAvailable = False
220:            strRelativeZipFolderPath = mFileHandling.fncGetFolderPathForwardSlash(entry.FullName)

230:            strExtension = LCase(mFileHandling.GetExtensionNameWithoutDotFromFileName(entry.Name))

240:            Select Case LCase(strExtension)
                    ' Zip entries have their base name shortened by GetFileName25characters before
                    ' ".zip" is added back, which keeps the names bounded as prefixes build up
                    ' through nesting. Other entries keep their full name.
                    Case "zip"
250:                    strFileFirst60Characters = mFileHandling.GetFileName25characters(mFileHandling.GetFileNameWithoutExtension(entry.Name)) & "." & strExtension
260:                Case Else
270:                    strFileFirst60Characters = entry.Name
280:            End Select
                ' Folder paths are dropped, so an entry "a/report.pdf" in "Docs.zip" becomes
                ' "Docs.zip---report.pdf". Directory entries have an empty Name and produce no
                ' file. ExtractToFile is called with overwrite False, so an existing target throws
                ' and control jumps to errHandler.
                strOutputFileName = If(entry.Name <> "", strBaseZipName & "---" & strFileFirst60Characters, "")

290:            If strOutputFileName <> "" Then
300:                strOutputFilePath = Path.GetFullPath(Path.Combine(strOutputFolder, strOutputFileName))
310:                entry.ExtractToFile(strOutputFilePath, False)

320:                If My.Computer.FileSystem.FileExists(strOutputFilePath) Then
330:                    objFileDetails = New mSettings.cFileInfo
340:                    objFileDetails.SourceFile = strOutputFilePath
                        ' SourceFolder is the folder of the zip, not of the extracted file. The
                        ' OutputFile set next stores a relative folder, and the parent's relative
                        ' path wins when this call is a nested one.
                        objFileDetails.SourceFolder = fncClearEndSlash(mFileHandling.fncGetFolderPath(strZipFile))

350:                    If intPDFType = enPDFExportMode.IndividualPDF Or intPDFType = enPDFExportMode.None Then
360:                        If ParentRelativeFolderPath <> "" Then
370:                            objFileDetails.OutputFile = ParentRelativeFolderPath
380:                        Else
390:                            objFileDetails.OutputFile = strRelativeZipFolderPath
400:                        End If
410:                    End If
420:                    If blnInnerChildFile = False Then
430:                        If Not mSettings.PDFParameters.dicFiles.ContainsKey(objFileDetails.SourceFile) Then
                                ' Only top-level calls register files, once per full path. Files
                                ' from nested zips are reached through the parent's
                                ' AttachmentsFolder instead.
                                mSettings.PDFParameters.dicFiles.Add(objFileDetails.SourceFile, objFileDetails)
                            End If
440:                    End If

450:                    If intLocalPDFExportMode <> enPDFExportMode.MergeAll Then
460:                        If intPDFType <> enPDFExportMode.IndividualPDF Then 'It will only extract the file if the output is a portfolio
470:                            If mWordAutomation.IsZipFile(strOutputFileName) Then
                                    'Extract the files into any zip into the folder in the temporary folder extraction path inside a folder with a random name, so that it does not conflict with anything
480:                                strAttacmentsFolder = fncClearEndSlash(strOutputFolder) & "\" & mFileHandling.GenerateRandomString(6) & "\"
490:                                blnInnerFilesAvailable = True
540:                            End If
550:                            If blnInnerFilesAvailable Then
560:                                If My.Computer.FileSystem.DirectoryExists(strAttacmentsFolder) = False Then
                                        ' The random six-character folder sits inside the output
                                        ' folder. The nested call passes True as the child flag
                                        ' and this entry's relative folder, so inner files stay
                                        ' unregistered and inherit the parent's folder path.
                                        ' AttachmentsFolder is set only if the folder still
                                        ' exists. When intZIPChoice is nonzero, OutputFile is
                                        ' redirected to a ".pdf.tmp" path beside the source zip,
                                        ' named after the extracted zip.
                                        My.Computer.FileSystem.CreateDirectory(strAttacmentsFolder)
                                    End If
570:                                ExtractFilesFromMsgEmlZipAttachment(strOutputFileName, strOutputFilePath, strAttacmentsFolder, intPDFType, True, strRelativeZipFolderPath)
580:                                If My.Computer.FileSystem.DirectoryExists(strAttacmentsFolder) Then
                                        'If the folder exists, update it in Attachments folder
590:                                    objFileDetails.AttachmentsFolder = strAttacmentsFolder
600:                                End If
690:                                If objGlobalSettings.intZIPChoice Then
700:                                    strOutputPDFFilePath = fncClearEndSlash(mFileHandling.fncGetFolderPath(strZipFile)) & "\" & mFileHandling.GetFileNameWithoutExtension(strOutputFileName) & ".pdf.tmp"
710:                                    objFileDetails.OutputFile = strOutputPDFFilePath
720:                                End If


740:                            End If
750:                        Else
760:                            ExtractFilesFromMsgEmlZipAttachment(strOutputFileName, strOutputFilePath, strOutputFolder, intPDFType, blnInnerChildFile)
                                ' In the IndividualPDF branch, nested zips unpack into the same
                                ' folder with the current child flag, so their contents register
                                ' directly. The helper deletes the nested zip after unpacking it,
                                ' so when the file is gone its entry is removed and only the
                                ' contents are converted. Entries that are not zips stay in
                                ' dicFiles.
                                If Not My.Computer.FileSystem.FileExists(strOutputFilePath) Then mSettings.PDFParameters.dicFiles.Remove(strOutputFilePath)
770:                        End If
780:                    End If

790:                End If

800:            End If

810:        Next

820:    End Using

        'Delete the zip file
830:    If blnDeleteParentFile Then
840:        On Error Resume Next
850:        mFileHandling.DeleteFileIOWithoutConfirmation(strZipFile)
860:        Err.Clear()
870:    End If

880:    Exit Sub
' A permission error returns silently. Any error skips the remaining entries and leaves the
' parent zip in place.
errHandler:
890:    If TypeOf Err.GetException() Is System.UnauthorizedAccessException Then 'Permission error caught when access denied for files
900:        Err.Clear()
910:        Exit Sub
920:    Else
930:        subGlobalErrorHandler(Err.Description & vbNewLine & "strAttacmentsFolder=" & strAttacmentsFolder, Err.Number, Erl(), "mMsgEml.ExtractZipFile")
940:    End If

950:    Err.Clear()
    End Sub
    ''' <summary>
    ''' Extracts with overwrite True into one flat folder, and strParentFolderNamePrefix goes in
    ''' front of each output name. No path is normalised and no file details are recorded. Nested
    ''' zips unpack into the same folder and are then deleted. The nested call passes no prefix, so
    ''' each inner zip builds its names from the already prefixed file name.
    ''' </summary>
    Public Sub ExtractZipFile3(strZipFile As String, strOutputFolder As String, Optional intPDFType As mGlobal.enPDFExportMode = mGlobal.enPDFExportMode.None, Optional blnDeleteParentFile As Boolean = False,
                              Optional intLocalPDFExportMode As mGlobal.enPDFExportMode = mGlobal.enPDFExportMode.None, Optional strParentFolderNamePrefix As String = "")
10:     On Error GoTo errHandler

20:     Dim strOutputFileName As String = ""
30:     Dim strOutputFilePath As String = ""
40:     Dim strBaseZipName As String = ""
50:     Dim strExtension As String = ""
60:     Dim strFileFirst60Characters As String = ""

70:     strBaseZipName = mFileHandling.GetFileNameWithoutExtension(strZipFile)
80:     If strBaseZipName <> "" Then
90:         strBaseZipName = strBaseZipName & ".zip"
100:    End If

110:    If strParentFolderNamePrefix <> "" Then
120:        strBaseZipName = strParentFolderNamePrefix & strBaseZipName
130:    End If

140:    Using archive As Compression.ZipArchive = ZipFile.OpenRead(strZipFile)

150:        For Each entry As Compression.ZipArchiveEntry In archive.Entries

160:            strExtension = LCase(mFileHandling.GetExtensionNameWithoutDotFromFileName(entry.Name))

170:            Select Case LCase(strExtension)
                    Case "zip"
180:                    strFileFirst60Characters = mFileHandling.GetFileName25characters(mFileHandling.GetFileNameWithoutExtension(entry.Name)) & "." & strExtension
190:                Case Else
200:                    strFileFirst60Characters = entry.Name
210:            End Select
                ' Entries with an empty Name, which are directory entries, are skipped. Because
                ' overwrite is True, entries with the same name in different folders of the
                ' archive leave only the last one written.
                strOutputFileName = If(entry.Name <> "", strBaseZipName & "---" & strFileFirst60Characters, "")

220:            If strOutputFileName <> "" Then
230:                strOutputFilePath = Path.Combine(strOutputFolder, strOutputFileName)
240:                entry.ExtractToFile(strOutputFilePath, True)

250:                If My.Computer.FileSystem.FileExists(strOutputFilePath) Then
260:                    If intLocalPDFExportMode <> enPDFExportMode.MergeAll Then
270:                        ExtractFilesFromMsgEmlZipAttachment3(strOutputFileName, strOutputFilePath, strOutputFolder, intPDFType)
280:                    End If
290:                End If
300:            End If

310:        Next

320:    End Using

        'Delete the zip file
330:    If blnDeleteParentFile Then
340:        On Error Resume Next
350:        mFileHandling.DeleteFileIOWithoutConfirmation(strZipFile)
360:        Err.Clear()
370:    End If

380:    Exit Sub
' Every error is reported here, including access denied, which ExtractZipFile ignores silently.
' The remaining entries and the deletion of the parent zip are skipped.
errHandler:
390:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "mMsgEml.ExtractZipFile3")

400:    Err.Clear()
    End Sub

End Module
