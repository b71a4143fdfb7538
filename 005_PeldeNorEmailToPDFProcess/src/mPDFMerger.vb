' Merges PDF files named in a pipe-separated command into one output PDF with generated bookmarks,
' and carries the files embedded in the sources, and in an appended target, over to the result.
' PerformPDFMerger parses the command and orders the file list: it places the appended target,
' puts the global lists before and after the sources, and sorts out password-protected inputs. It
' then calls CombinePdfs, which appends each readable source's pages, builds a nested outline from
' the paired display names, saves, moves the result into place and deletes consumed inputs.
' Afterwards the extracted attachments are embedded again, and a command file plus a message tell
' the rest of the program what to do with the output. The remaining routines post-process a saved
' PDF (page numbers, footer, watermark, Bates numbers, security, compression, embedded files) and
' share one pattern for opening files that may need a password, asking the user up to twice.
Imports SelectPdf
Imports SelectPdf.Compressor
Imports System.Drawing
Imports System.IO

Imports PeldeNor.EmailToPDFHelper

Public Module mPDFMerger

    ''' <summary>
    ''' Holds one embedded file as GetAttachments returns it, as its stored name and its raw bytes;
    ''' PerformPDFMerger writes each one into a temp folder under a cleaned-up version of Name.
    ''' </summary>
    Public Class FileContent
        Public Property Name() As String
        Public Property Content() As Byte()
    End Class

    ''' <summary>
    ''' Page_Start and Page_End frame the page-count suffix that CombinePdfs adds to multi-page
    ''' bookmark names, e.g. 'Mail.msg (3 Pages)'; GetBookmarkNameWithoutPagesTitle strips the
    ''' suffix again before a name is used as a key.
    ''' </summary>
    Private Const Page_Start As String = "("
    Private Const Page_End As String = " Pages)"

    ''' <summary>
    ''' Fields of strCommand, split on '|': 0 source paths and 1 display names (decoded CRLF lists),
    ''' 2 destination, 3 insert-at-top, 4 embed-document, 5 append, 6 create-new-file, 7 a name or
    ''' the literal CORN, 8 and 9 lists passed on for embedding, 10 embed-unsupported flag, 11 and
    ''' 12 unsupported-item files. Returns the final output path, which CombinePdfs or
    ''' ProcessPasswordAction may have changed, or nothing when the command is empty, has no
    ''' destination or fails early. correctPassword carries the password of an appended destination
    ''' in and out.
    ''' </summary>
    Public Function PerformPDFMerger(strCommand As String, Optional ByRef correctPassword As String = "") As String
        On Error GoTo L1

        Dim blnEmbedUnsupportedAttachmentsToPDF As Boolean = False
        Dim strSourcePdfs As String = ""
        Dim strSourceNames As String = ""
        Dim strDestinationPdf As String = ""
        Dim blnEmbedDocument As Boolean
        Dim blnAppendMode As Boolean
        Dim intCreateNewFile As Integer

        ' An empty command does nothing and returns no path.
        If strCommand = "" Then
            Exit Function
        End If

        Dim arrDocuments() As String = Split(strCommand, "|")
        Dim strCornFolderName As String = ""
        ' This instance is used only to read the appended destination's embedded files.
        Dim objPdfManipulation As New PdfManipulation2
        Dim blnInsertAtTop As Boolean = False
        Dim strNamesListsToEmbed As String = ""
        Dim strFilesListsToEmbed As String = ""
        Dim blnAddBookmark As Boolean = True
        Dim blnCornMode As Boolean
        Dim strUnsupportedNameFile As String = ""
        Dim strUnsupportedItemsFiles As String = ""
        Dim strExistingAttachmentsFolder As String = ""
        Dim strDestinationAttachmentsFolder As String = ""

        ' Fields 0 to 4 are read without a bounds check, so a command with fewer than five fields
        ' jumps to the handler at L1.
        strSourcePdfs = DecodeFriendlyCommandParameter(arrDocuments(0))
        strSourceNames = DecodeFriendlyCommandParameter(arrDocuments(1))
        strDestinationPdf = DecodeFriendlyCommandParameter(arrDocuments(2))
        ' The destination is trimmed after GetTruncatedFullFilePath, and a blank result ends the
        ' call with no output path.
        strDestinationPdf = Trim(fNZ(GetTruncatedFullFilePath(strDestinationPdf), VariantType.Char))
        If strDestinationPdf = "" Then
            Exit Function
        End If

        ' Fields 3 and 4 go through implicit String-to-Boolean conversion, so they must be text
        ' such as True, False or a number; anything else raises an error that still reaches L1 at
        ' this point.
        blnInsertAtTop = arrDocuments(3)
        blnEmbedDocument = arrDocuments(4)

        ' From here until the handler is set back to L1 after the merge, an error in any statement
        ' is skipped and execution goes on with the next one. Failures in parsing, ordering,
        ' attachment extraction or the CombinePdfs call therefore never reach L1.
        On Error Resume Next
        ' The append flag is read only when the command has at least six fields.
        If UBound(arrDocuments) >= 5 Then
            blnAppendMode = arrDocuments(5)
        End If

        ' The create-new-file value and field 7 are read only when at least eight fields exist.
        If UBound(arrDocuments) >= 7 Then
            On Error Resume Next
            intCreateNewFile = arrDocuments(6)
            Err.Clear()
            On Error Resume Next
            strCornFolderName = DecodeFriendlyCommandParameter(arrDocuments(7))
            ' A decoded field 7 equal to CORN switches on Corn mode, which flips the append order
            ' below and makes CombinePdfs keep its source files.
            If strCornFolderName = "CORN" Then
                blnCornMode = True
            End If
            Err.Clear()
        End If

        ' Each of fields 8 to 12 is assigned on its own line, so a command with nine to twelve
        ' fields fills the fields that exist and leaves the rest at their defaults, the
        ' out-of-range reads being skipped.
        If UBound(arrDocuments) >= 8 Then
            On Error Resume Next
            strNamesListsToEmbed = arrDocuments(8)
            strFilesListsToEmbed = arrDocuments(9)
            blnEmbedUnsupportedAttachmentsToPDF = arrDocuments(10)
            strUnsupportedNameFile = DecodeFriendlyCommandParameter(arrDocuments(11))
            strUnsupportedItemsFiles = DecodeFriendlyCommandParameter(arrDocuments(12))
            Err.Clear()
        End If

        Dim blnFlagSuccess As Boolean = False
        ' Append mode adds the existing destination to the merge list, and no display name is
        ' added for it. In Corn mode insert-at-top puts the destination first; outside Corn mode
        ' insert-at-top puts the new sources first and the destination last, and with the flag off
        ' both placements swap.
        If blnAppendMode Then
            If blnCornMode Then
                If blnInsertAtTop Then
                    strSourcePdfs = strDestinationPdf & vbCrLf & strSourcePdfs
                Else
                    strSourcePdfs = strSourcePdfs & vbCrLf & strDestinationPdf
                End If
            Else
                If blnInsertAtTop Then
                    strSourcePdfs = strSourcePdfs & vbCrLf & strDestinationPdf
                Else
                    strSourcePdfs = strDestinationPdf & vbCrLf & strSourcePdfs
                End If
            End If
        End If

        ' Files from dicBofList go before all sources and their names before all source names, so
        ' those entries stay paired by position; dicEofList below does the same at the end.
        If objGlobalSettings.intEmbedPdfsBOF <> 0 Then
            If objGlobalSettings.dicBofList.dicList.Count > 0 Then
                Dim strBofPdfFiles As String = ""
                ' Nothing is added when the list text comes back empty, even if the dictionary has
                ' entries.
                strBofPdfFiles = objGlobalSettings.dicBofList.ToStringFiles(vbCrLf)
                If strBofPdfFiles <> "" Then
                    strSourcePdfs = strBofPdfFiles & vbCrLf & strSourcePdfs
                    strSourceNames = objGlobalSettings.dicBofList.ToStringNamesOnly(vbCrLf) & vbCrLf & strSourceNames
                End If
            End If
        End If

        If objGlobalSettings.intEmbedPdfsEOF <> 0 Then
            If objGlobalSettings.dicEofList.dicList.Count > 0 Then
                Dim strEofPdfFiles As String = ""
                strEofPdfFiles = objGlobalSettings.dicEofList.ToStringFiles(vbCrLf)
                If strEofPdfFiles <> "" Then
                    strSourcePdfs = strSourcePdfs & vbCrLf & strEofPdfFiles
                    strSourceNames = strSourceNames & vbCrLf & objGlobalSettings.dicEofList.ToStringNamesOnly(vbCrLf)
                End If
            End If
        End If

        Dim arrMergeFiles() As String
        Dim arrMergeFileNames() As String
        Dim strResult As String
        Dim strNewPdf As String
        Dim intFilesCounter As Integer
        Dim strExistingPdf As String

        ' Both lists are split on CRLF; CombinePdfs pairs file i with name i.
        arrMergeFiles = Split(strSourcePdfs, vbCrLf)
        arrMergeFileNames = Split(strSourceNames, vbCrLf)
        strResult = ""
        intFilesCounter = 0
        strExistingPdf = ""

        ' An entry with the .PASSWORD marker loses it, and if the file exists and cannot be opened
        ' without a password, intEncryptedPdfPolicy decides what happens. Policy 1 moves the path
        ' to strResult so it is embedded as an attachment after the merge, and policy 2 drops it.
        ' Any other value keeps it in the merge, where GetPdfReader asks for its password.
        ' Example: policy 1 with a locked C:\a.pdf.PASSWORD empties that slot and adds C:\a.pdf to
        ' strResult.
        For Each strNewPdf In arrMergeFiles
            If InStr(strNewPdf, ".PASSWORD") > 0 Then
                strExistingPdf = Replace(strNewPdf, ".PASSWORD", "")
                ' A marked entry whose file does not exist keeps its marker, so CombinePdfs finds
                ' no file under that name and skips it.
                If My.Computer.FileSystem.FileExists(strExistingPdf) Then
                    If IsPdfPasswordProtected(strExistingPdf) Then
                        If objGlobalSettings.intEncryptedPdfPolicy <> 2 _
                         Or (strExistingPdf = Replace(strDestinationPdf, ".PASSWORD", "") And blnAppendMode) Then
                            If objGlobalSettings.intEncryptedPdfPolicy <> 1 _
                             Or (strExistingPdf = Replace(strDestinationPdf, ".PASSWORD", "") And blnAppendMode) Then
                                ' Kept entries are stored without the marker so CombinePdfs can
                                ' find the file.
                                arrMergeFiles(intFilesCounter) = strExistingPdf
                            Else
                                If strResult = "" Then
                                    strResult = strExistingPdf
                                Else
                                    strResult = strResult & vbCrLf & strExistingPdf
                                End If
                                ' An emptied slot is skipped by CombinePdfs, because blank entries
                                ' are ignored there.
                                arrMergeFiles(intFilesCounter) = ""
                            End If
                        Else
                            arrMergeFiles(intFilesCounter) = ""
                        End If
                    Else
                        ' An unprotected file only loses its marker.
                        arrMergeFiles(intFilesCounter) = strExistingPdf
                    End If
                End If
            End If

            ' The counter mirrors the For Each position, so the array slot being visited can be
            ' rewritten.
            intFilesCounter = intFilesCounter + 1
        Next
        ' The destination loses the marker only now; the comparisons above strip it themselves for
        ' that reason.
        strDestinationPdf = Replace(strDestinationPdf, ".PASSWORD", "")

        If blnAppendMode Then
            ' When the appended destination is missing under its .pdf.tmp name, the same path
            ' ending in .pdf is used if that file exists.
            If Not My.Computer.FileSystem.FileExists(strDestinationPdf) Then
                If InStr(strDestinationPdf, ".pdf.tmp") > 0 Then
                    Dim strNoTMPFile As String = ""
                    strNoTMPFile = Replace(strDestinationPdf, ".pdf.tmp", ".pdf")
                    If My.Computer.FileSystem.FileExists(strNoTMPFile) Then
                        strDestinationPdf = strNoTMPFile
                    End If
                End If
            End If
            ' The destination's own embedded files are saved to a temp subfolder now and embedded
            ' into the merged result later, because CombinePdfs takes attachments only from
            ' sources other than the output path.
            If My.Computer.FileSystem.FileExists(strDestinationPdf) Then
                strDestinationAttachmentsFolder = fncClearEndSlash(GetWindowsTempEpoSubFolder()) & "\"
                Dim lstAttachments As List(Of FileContent)
                Dim strAttachmentFile As String = ""
                lstAttachments = objPdfManipulation.GetAttachments(strDestinationPdf, correctPassword)
                If Not lstAttachments Is Nothing Then
                    If lstAttachments.Count > 0 Then
                        My.Computer.FileSystem.CreateDirectory(strDestinationAttachmentsFolder)
                        Dim objFile As FileContent
                        For Each objFile In lstAttachments
                            ' A name already written is not overwritten, so the first embedded
                            ' file with a given cleaned name wins.
                            strAttachmentFile = fncClearEndSlash(strDestinationAttachmentsFolder) & "\" & GetValidWindowsFileName(objFile.Name)
                            If Not My.Computer.FileSystem.FileExists(strAttachmentFile) Then
                                File.WriteAllBytes(strAttachmentFile, objFile.Content)
                            End If
                        Next
                        lstAttachments.Clear()
                    End If
                End If
            End If
        Else
            ' Without append, GetFileNamePathAfterOverwritePolicy decides the output name before
            ' merging.
            strDestinationPdf = GetFileNamePathAfterOverwritePolicy(strDestinationPdf)
        End If

        ' strDestinationPdf is passed by reference and comes back renamed when append mode creates
        ' a new file. Corn mode is passed as the skip-delete flag, so sources survive in that
        ' mode, and the bookmark argument is always True from here.
        blnFlagSuccess = CombinePdfs(blnAppendMode, arrMergeFiles, arrMergeFileNames, strDestinationPdf, intCreateNewFile <> 0, blnAddBookmark, blnCornMode, strExistingAttachmentsFolder, correctPassword)

        Dim strCommandToRead As String
        Dim strCommandFileName As String
        Dim strCommandToMsgAction As String
        Dim strCornNewFolder As String
        Dim strExtraAttachment As String

        strCommandToRead = ""
        strCommandFileName = ""
        strCommandToMsgAction = ""
        strCornNewFolder = ""
        strExtraAttachment = ""

        ' Every post-merge step runs only when CombinePdfs reported success.
        If blnFlagSuccess Then
            Dim arrPasswordFiles() As String
            If strResult <> "" Then
                arrPasswordFiles = Split(strResult, vbCrLf)
                ' Locked files set aside by policy 1 become attachments of the output, described
                ' as 'Attachment 1', 'Attachment 2' and so on.
                EmbedAttachmentToExistingPdfFile(strDestinationPdf, arrPasswordFiles, "", 1, "", correctPassword, False)
            End If

            'pdf_attachments_embedding
            If strExistingAttachmentsFolder <> "" Then
                ' Files extracted from the merged sources are embedded into the output, then their
                ' temp folder is removed with errors ignored.
                EmbedAttachmentsFromFolderToPdf(strExistingAttachmentsFolder, strDestinationPdf, correctPassword, True)
                On Error Resume Next
                My.Computer.FileSystem.DeleteDirectory(strExistingAttachmentsFolder, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
                Err.Clear()
            End If
            ' Errors go to L1 again until the next Resume Next.
            On Error GoTo L1

            If blnAppendMode Then
                ' In append mode the destination's own embedded files, saved before merging, are
                ' put back without a password and their folder deleted.
                If My.Computer.FileSystem.DirectoryExists(strDestinationAttachmentsFolder) Then
                    EmbedAttachmentsFromFolderToPdf(strDestinationAttachmentsFolder, strDestinationPdf, "", False)
                    ' This Resume Next stays in force for the rest of the success path, except
                    ' where the new-mail branch sets L1 again.
                    On Error Resume Next
                    My.Computer.FileSystem.DeleteDirectory(strDestinationAttachmentsFolder, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
                    Err.Clear()
                End If
            End If

            Dim blnDeleteNewPdfFiles As Boolean
            ' With the unsupported-items flag, the output first gets the unsupported items
            ' embedded, then page numbers and footer, then the password action.
            If blnEmbedUnsupportedAttachmentsToPDF Then
                EmbedUnsupportedAttachmentsToPdf(strUnsupportedNameFile, strDestinationPdf, "")
                AddPageNumberAndFooterCaption(strDestinationPdf, False, "")
                ' ProcessPasswordAction can return a different path; later steps and the return
                ' value use that path.
                strDestinationPdf = ProcessPasswordAction(strDestinationPdf, False, "")

                ' In the batch embed work mode the receiver is told to delete the new PDFs; CInt
                ' writes True as -1 and False as 0.
                If WorkMode = eBatchMode.eBatchPDFEmbed Then
                    blnDeleteNewPdfFiles = True
                End If

                ' Nothing is sent unless both embed lists are present.
                If strNamesListsToEmbed <> "" And strFilesListsToEmbed <> "" Then
                    strCommandToRead = strDestinationPdf & "|" & strNamesListsToEmbed & "|" & strFilesListsToEmbed & "|" & _
                                EncodeFriendlyCommandParameter(strUnsupportedItemsFiles) & "|" & CInt(blnDeleteNewPdfFiles) & "|"

                    ' Instructions are handed over in a temp file with a random seven-character
                    ' name, and only that file's path goes into the message.
                    strCommandFileName = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateRandomString(7) & ".xml"
                    My.Computer.FileSystem.WriteAllText(strCommandFileName, strCommandToRead, False)

                    strCommandToMsgAction = "ATTACH_FILES_TO_ORIGINAL_MAIL|" & strCommandFileName & "|"
                    Call subSendMessage(strCommandToMsgAction)
                End If
            ElseIf blnEmbedDocument Then
                ' Same handover as above, without the unsupported-items fields.
                If strNamesListsToEmbed <> "" And strFilesListsToEmbed <> "" Then
                    strCommandToRead = strDestinationPdf & "|" & strNamesListsToEmbed & "|" & strFilesListsToEmbed & "|"

                    strCommandFileName = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateRandomString(7) & ".xml"
                    My.Computer.FileSystem.WriteAllText(strCommandFileName, strCommandToRead, False)

                    strCommandToMsgAction = "ATTACH_FILES_TO_ORIGINAL_MAIL|" & strCommandFileName & "|"
                    Call subSendMessage(strCommandToMsgAction)
                Else
                    ' Without embed lists a new mail is requested: the output path goes on the
                    ' first line and, when field 7 names an existing file, that file goes on a
                    ' second line.
                    strCornNewFolder = strDestinationPdf

                    strExtraAttachment = strCornFolderName
                    If My.Computer.FileSystem.FileExists(strExtraAttachment) Then
                        strCornNewFolder = strCornNewFolder & vbCrLf & strExtraAttachment
                    End If

                    On Error GoTo L1

                    strCommandToRead = strCornNewFolder

                    strCommandFileName = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateRandomString(7) & ".xml"
                    My.Computer.FileSystem.WriteAllText(strCommandFileName, strCommandToRead, False)

                    strCommandToMsgAction = "ATTACH_FILES_TO_NEW_MAIL|" & strCommandFileName & "|"
                    Call subSendMessage(strCommandToMsgAction)
                End If
            Else
                ' With neither embed option, only the generated PDF path is announced.
                Call subSendMessage("PDF_GENERATED|" & strDestinationPdf & "|")
            End If
        End If

        objPdfManipulation = Nothing

        Return strDestinationPdf

        Exit Function
L1:
        ' The handler logs the error, and the function then returns no path.
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentMerger.Main")
    End Function


    ''' <summary>
    ''' Drops one trailing slash or backslash so callers can append '\' themselves: 'C:\Temp\'
    ''' becomes 'C:\Temp', and 'C:\Temp\\' loses only its last backslash.
    ''' </summary>
    Public Function fncClearEndSlash(strPath As String) As String
        On Error Resume Next

        Dim strResult As String = ""

        If Right(strPath, 1) = "/" Or Right(strPath, 1) = "\" Then
            strResult = Left(strPath, Len(strPath) - 1)
        Else
            strResult = strPath
        End If
        Return strResult

        Err.Clear()

    End Function

    ''' <summary>
    ''' Removes the tail of two spaces, a dash and '.htm' from a display name, so 'Report  -.htm'
    ''' becomes 'Report'; other names pass through unchanged.
    ''' </summary>
    Public Function GetFormattedSourceNameForMsgEml(strName As String) As String

        On Error GoTo L1
        On Error Resume Next

        Dim strSource As String
        strSource = fNZ(strName, VariantType.Char)

        strSource = Replace(strSource, "  -.htm", "")
        Err.Clear()

        Return strSource

        Exit Function
L1:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.GetFormattedSourceNameForMsgEml")
    End Function

    ''' <summary>
    ''' Clears every bookmark of a source document before its pages are appended, so the merged
    ''' outline is made of the bookmarks CombinePdfs builds.
    ''' </summary>
    Private Sub RemoveExistingBookmarks(ByRef objPdfDoc As PdfDocument)

        On Error GoTo L0

        Dim intPdfBookmarksCount As Integer

        intPdfBookmarksCount = objPdfDoc.Bookmarks.Count
        If intPdfBookmarksCount > 0 Then
            ' Removing from the last index down keeps the remaining indexes valid; with three
            ' bookmarks it removes 2, then 1, then 0.
            For intCount As Integer = intPdfBookmarksCount - 1 To 0 Step -1
                objPdfDoc.Bookmarks.RemoveAt(intCount)
            Next

        End If

        Exit Sub

L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.RemoveExistingBookmarks")
    End Sub
    ''' <summary>
    ''' Returns a bookmark name without its page-count suffix, which is the key under which .msg and
    ''' .eml bookmarks are stored. With 'Mail.msg (3 Pages)', if GetContentBetweenTwoPhrasesRev
    ''' returns '3', the text '(3 Pages)' is removed and the trimmed result is 'Mail.msg'.
    ''' </summary>
    Private Function GetBookmarkNameWithoutPagesTitle(strBookmarkName As String) As String
        On Error GoTo L0

        Dim strPageNumber As String = ""
        Dim strFinalName As String = ""
        strPageNumber = GetContentBetweenTwoPhrasesRev(strBookmarkName, Page_Start, Page_End)

        strFinalName = Trim(Replace(strBookmarkName, Page_Start & strPageNumber & Page_End, ""))
        Return strFinalName

L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.GetBookmarkNameWithoutPagesTitle")
    End Function
    ''' <summary>
    ''' Appends the pages of every existing, openable file in NewpdfFiles to one document, adds
    ''' bookmarks from the paired sourceFiles names, saves, and returns True once at least one
    ''' source was appended. In append mode the result is built in a new temp file and moved over
    ''' outputPath, or to a non-overwriting name when CreateNewFile is set. Otherwise an existing
    ''' outputPath is opened and extended in place. strExistingAttachmentsOfPdf_folder returns the
    ''' temp folder holding other sources' embedded files, and correctPassword opens the appended
    ''' output.
    ''' </summary>
    Public Function CombinePdfs(blnAppendMode As Boolean, ByVal NewpdfFiles() As String, ByVal sourceFiles() As String,
                                ByRef outputPath As String, ByVal CreateNewFile As Boolean,
                                 ByVal blnAddBookmark As Boolean, Optional blnSkipDeleteOfOriginalFile As Boolean = False,
                                Optional ByRef strExistingAttachmentsOfPdf_folder As String = "", Optional ByRef correctPassword As String = "") As Boolean

        On Error GoTo L4
        Dim blnFlagSuccess As Boolean = False

        Dim objReader As PdfDocument = Nothing
        Dim objMsgEmlBookmark As PdfBookmark = Nothing
        Dim objCornBookmark As PdfBookmark = Nothing
        Dim objCurrentPage As PdfPage = Nothing
        Dim objNewPdf As PdfDocument = Nothing
        Dim strSourceFileName As String = String.Empty
        Dim strBookmarkName As String = ""
        Dim blnSourceIsAttachment As Boolean = False
        Dim strOriginalFileName As String = String.Empty

        If blnAppendMode Then
            ' GetTempFileName creates an empty file and returns its path; it serves only as the
            ' save target, because append mode never opens it.
            strOriginalFileName = My.Computer.FileSystem.GetTempFileName
        Else
            strOriginalFileName = outputPath
        End If

        ' Outside append mode an existing output file is loaded, so the new pages are added after
        ' its current pages.
        If My.Computer.FileSystem.FileExists(strOriginalFileName) And Not blnAppendMode Then
            objNewPdf = New PdfDocument(strOriginalFileName)
        Else
            objNewPdf = New PdfDocument
        End If

        With objNewPdf
            ' Outline page mode makes viewers show the bookmark panel on open, and the title comes
            ' from the output file name.
            .ViewerPreferences.PageMode = PdfViewerPageMode.UseOutlines
            .DocumentInformation.Title = Path.GetFileNameWithoutExtension(outputPath)
            .DocumentInformation.Author = "Email to PDF for Outlook"
            .DocumentInformation.Subject = "Merged PDF generated from PeldeNor Email to PDF add-in"
            .DocumentInformation.Keywords = "Report, Merged PDF" & Path.GetFileName(outputPath)
            .DocumentInformation.CreationDate = DateTime.Now
        End With

        Dim strFiles As String            'files parsed from the string
        Dim intPdfFilesCount As Integer
        Dim intTotalPages As Integer
        Dim IntFiles As Integer
        Dim objTempLastMsgEmlBookmark As PdfBookmark = Nothing

        ' colExistingPdfMsgFiles keeps every opened source so all can be closed after the save.
        ' dictNameBookmarkKey maps a name key to the bookmark made for it, so later entries can
        ' nest under it.
        Dim colExistingPdfMsgFiles As New Collection
        Dim dictNameBookmarkKey As New Collection
        Dim strParentBookmarkKey As String = ""
        Dim strExistingPdfName As String = ""

        intPdfFilesCount = NewpdfFiles.Length

        If intPdfFilesCount > 0 Then
            For IntFiles = 0 To NewpdfFiles.Length - 1
                strFiles = NewpdfFiles(IntFiles)
                strExistingPdfName = ""
                ' Blank entries, such as slots emptied by the password policy, are skipped.
                If Trim(fNZ(strFiles, VariantType.Char)) <> "" Then

                    ' A missing .pdf.tmp path falls back to the same name ending in .pdf, matching
                    ' the fallback PerformPDFMerger applies to an appended destination.
                    If Not My.Computer.FileSystem.FileExists(strFiles) Then
                        strFiles = Replace(strFiles, ".pdf.tmp", ".pdf")
                    End If

                    If My.Computer.FileSystem.FileExists(strFiles) Then

                        ' The appended output opens with the caller's password. Any other file
                        ' starts without one, and GetPdfReader leaves the password it accepted in
                        ' strExistingPdfName, which then opens that file's embedded files.
                        If blnAppendMode And Replace(outputPath, ".PASSWORD", "") = strFiles Then
                            objReader = GetPdfReader(strFiles, correctPassword)
                        Else
                            objReader = GetPdfReader(strFiles, strExistingPdfName)
                        End If

                        ' An unreadable file (missing, password cancelled, invalid) yields Nothing
                        ' and contributes neither pages nor bookmarks.
                        If Not objReader Is Nothing Then
                            Call RemoveExistingBookmarks(objReader)
                            colExistingPdfMsgFiles.Add(objReader)
                            strSourceFileName = ""
                            On Error Resume Next
                            ' The name is picked by the same index as the file; when the names
                            ' list is shorter, the index error is skipped, the name stays empty
                            ' and no bookmark is made.
                            If sourceFiles.Count > 0 Then
                                strSourceFileName = GetFormattedSourceNameForMsgEml(sourceFiles(IntFiles))
                            End If
                            Err.Clear()
                            On Error Resume Next
                            intTotalPages = objReader.Pages.Count
                            On Error GoTo L4
                            ' Files with no pages are neither bookmarked nor appended. For more
                            ' than one page the name gets a suffix, so 'Mail.msg' with 3 pages
                            ' becomes 'Mail.msg (3 Pages)'.
                            If intTotalPages > 0 Then
                                If intTotalPages > 1 Then
                                    If strSourceFileName <> "" Then
                                        strSourceFileName = strSourceFileName & " (" & intTotalPages & Page_End
                                    End If
                                End If

                                ' Embedded files of every source except the output itself are
                                ' copied into one temp GUID folder. The folder is created on first
                                ' need, returned to the caller through the ByRef parameter, and
                                ' each copy is prefixed with its PDF's name.
                                If Replace(outputPath, ".PASSWORD", "") <> strFiles Then
                                    If strExistingAttachmentsOfPdf_folder = "" Then
                                        strExistingAttachmentsOfPdf_folder = GetWindowsTempFolderGUID()
                                    End If
                                    If strExistingAttachmentsOfPdf_folder <> "" Then
                                        Call GetExistingAttachmentsFromPdf(objReader, GetPdfNameWithoutTMP(strFiles), strExistingAttachmentsOfPdf_folder, strExistingPdfName)
                                    End If
                                End If

                                ' Bookmarks are built only when the global setting, a non-empty
                                ' name and the blnAddBookmark argument all allow it. Names join a
                                ' parent key and a child with ' --- ', and an 'Attachment:' prefix
                                ' marks items that nest.
                                If objGlobalSettings.intAddBookmark Then
                                    If strSourceFileName <> "" Then
                                        If blnAddBookmark Then
                                            strBookmarkName = ""
                                            ' '.msg.htm' and '.eml.htm' are shortened to '.msg'
                                            ' and '.eml', so labels and keys show the mail file
                                            ' name.
                                            strBookmarkName = Replace(strSourceFileName, ".msg.htm", ".msg")
                                            strBookmarkName = Replace(strBookmarkName, ".eml.htm", ".eml")
                                            ' A name without the 11-character 'Attachment:' prefix
                                            ' gets a top-level bookmark; a name with the prefix is
                                            ' nested.
                                            If Left(strSourceFileName, 11) <> "Attachment:" Then
                                                blnSourceIsAttachment = True
                                            Else
                                                blnSourceIsAttachment = False
                                            End If
                                            If strBookmarkName <> "" Then
                                                ' Every bookmark points to the top-left of the
                                                ' source's first page, and that document is then
                                                ' appended.
                                                objCurrentPage = objReader.Pages(0)

                                                If blnSourceIsAttachment Then
                                                    ' A new top-level entry becomes the fallback parent
                                                    ' for the following nested items.
                                                    objMsgEmlBookmark = objNewPdf.AddBookmark(strBookmarkName, New PdfDestination(objCurrentPage, New PointF(0, 0)))

                                                    objCornBookmark = Nothing
                                                    ' The key map is cleared so keys from the previous
                                                    ' top-level item cannot capture this one's children.
                                                    dictNameBookmarkKey.Clear()

                                                Else
                                                    'Is not a corn file
                                                    'check weather the msg.eml name exist

                                                    strParentBookmarkKey = GetParentBookmarkKey(strBookmarkName)
                                                    ' When the parent key ends in .zip, the archive gets
                                                    ' its own bookmark unless one is already registered
                                                    ' for it. It nests under the bookmark registered for
                                                    ' the archive key's own parent, or else under the
                                                    ' current top-level bookmark. It is then registered
                                                    ' under the archive key so the archive's entries
                                                    ' nest beneath it.
                                                    If GetExtensionNameFromFileName(strParentBookmarkKey) = ".zip" Then
                                                        'Is a corn file
                                                        objTempLastMsgEmlBookmark = GetBookmarkKeyFromCollection(dictNameBookmarkKey, strBookmarkName)
                                                        If objTempLastMsgEmlBookmark Is Nothing Then
                                                            objTempLastMsgEmlBookmark = GetBookmarkKeyFromCollection(dictNameBookmarkKey, strParentBookmarkKey)
                                                            If objTempLastMsgEmlBookmark Is Nothing Then
                                                                objTempLastMsgEmlBookmark = objMsgEmlBookmark
                                                            End If
                                                            If Not objTempLastMsgEmlBookmark Is Nothing Then
                                                                objCornBookmark = objNewPdf.AddBookmark(GetChildFileNameFromBookmarkKey(strParentBookmarkKey), New PdfDestination(objCurrentPage, New PointF(0, 0)), objTempLastMsgEmlBookmark)
                                                            Else
                                                                objCornBookmark = objNewPdf.AddBookmark(GetChildFileNameFromBookmarkKey(strParentBookmarkKey), New PdfDestination(objCurrentPage, New PointF(0, 0)))
                                                            End If
                                                            ' A key is registered once; later bookmarks with the
                                                            ' same key do not replace the first.
                                                            If Not dictNameBookmarkKey.Contains(strParentBookmarkKey) Then
                                                                dictNameBookmarkKey.Add(objCornBookmark, strParentBookmarkKey)
                                                            End If
                                                        End If

                                                    End If

                                                    ' Mail items are recognised as .msg or .eml from the
                                                    ' lowercased name without its page suffix. They nest
                                                    ' under their parent from the key map, or else under
                                                    ' the current top-level bookmark, and are registered
                                                    ' under that suffix-free name so items whose parent
                                                    ' key equals it nest beneath them.
                                                    If GetExtensionNameFromFileName(LCase(Trim(GetBookmarkNameWithoutPagesTitle(strBookmarkName)))) = ".msg" Then
                                                        objTempLastMsgEmlBookmark = GetBookmarkKeyFromCollection(dictNameBookmarkKey, strBookmarkName)
                                                        If objTempLastMsgEmlBookmark Is Nothing Then
                                                            objTempLastMsgEmlBookmark = objMsgEmlBookmark
                                                        End If
                                                        If Not objTempLastMsgEmlBookmark Is Nothing Then
                                                            objCornBookmark = objNewPdf.AddBookmark(GetChildFileNameFromBookmarkKey(strBookmarkName), New PdfDestination(objCurrentPage, New PointF(0, 0)), objTempLastMsgEmlBookmark)
                                                        Else
                                                            objCornBookmark = objNewPdf.AddBookmark(GetChildFileNameFromBookmarkKey(strBookmarkName), New PdfDestination(objCurrentPage, New PointF(0, 0)))
                                                        End If
                                                        If Not dictNameBookmarkKey.Contains(GetBookmarkNameWithoutPagesTitle(strBookmarkName)) Then
                                                            dictNameBookmarkKey.Add(objCornBookmark, GetBookmarkNameWithoutPagesTitle(strBookmarkName))
                                                        End If

                                                    ElseIf GetExtensionNameFromFileName(LCase(Trim(GetBookmarkNameWithoutPagesTitle(strBookmarkName)))) = ".eml" Then
                                                        objTempLastMsgEmlBookmark = GetBookmarkKeyFromCollection(dictNameBookmarkKey, strBookmarkName)
                                                        If objTempLastMsgEmlBookmark Is Nothing Then
                                                            objTempLastMsgEmlBookmark = objMsgEmlBookmark
                                                        End If
                                                        If Not objTempLastMsgEmlBookmark Is Nothing Then
                                                            objCornBookmark = objNewPdf.AddBookmark(GetChildFileNameFromBookmarkKey(strBookmarkName), New PdfDestination(objCurrentPage, New PointF(0, 0)), objTempLastMsgEmlBookmark)
                                                        Else
                                                            objCornBookmark = objNewPdf.AddBookmark(GetChildFileNameFromBookmarkKey(strBookmarkName), New PdfDestination(objCurrentPage, New PointF(0, 0)))
                                                        End If
                                                        If Not dictNameBookmarkKey.Contains(GetBookmarkNameWithoutPagesTitle(strBookmarkName)) Then
                                                            dictNameBookmarkKey.Add(objCornBookmark, GetBookmarkNameWithoutPagesTitle(strBookmarkName))
                                                        End If
                                                    Else
                                                        ' Any other item nests the same way but is not
                                                        ' registered, so nothing can nest under it.
                                                        objTempLastMsgEmlBookmark = GetBookmarkKeyFromCollection(dictNameBookmarkKey, strBookmarkName)
                                                        If objTempLastMsgEmlBookmark Is Nothing Then
                                                            objTempLastMsgEmlBookmark = objMsgEmlBookmark
                                                        End If
                                                        If Not objTempLastMsgEmlBookmark Is Nothing Then
                                                            objNewPdf.AddBookmark(GetChildFileNameFromBookmarkKey(strBookmarkName), New PdfDestination(objCurrentPage, New PointF(0, 0)), objTempLastMsgEmlBookmark)
                                                        Else
                                                            objNewPdf.AddBookmark(GetChildFileNameFromBookmarkKey(strBookmarkName), New PdfDestination(objCurrentPage, New PointF(0, 0)))
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' Pages are appended whether or not a bookmark was made.
                                objNewPdf.Append(objReader)
                            End If

                        End If

                    End If
                End If
            Next


            On Error GoTo L4


            ' With no source opened the function returns False without saving or deleting
            ' anything.
            If colExistingPdfMsgFiles.Count = 0 Then
                Exit Function
            End If

            ' The sources stay open until the merged document has been saved, since its pages were
            ' appended from them.
            objNewPdf.Save(strOriginalFileName)

            dictNameBookmarkKey.Clear()
            dictNameBookmarkKey = Nothing

            For Each objReader In colExistingPdfMsgFiles
                objReader.Close()
                objReader = Nothing
            Next
            colExistingPdfMsgFiles.Clear()
            colExistingPdfMsgFiles = Nothing

            objNewPdf.Close()
            objNewPdf = Nothing
            Dim strTemporaryOriginalFileName As String = ""
            ' The requested output path is kept before any rename, so that neither the old nor the
            ' new name is deleted as a source below.
            strTemporaryOriginalFileName = outputPath

            If blnAppendMode Then
                If My.Computer.FileSystem.FileExists(strOriginalFileName) Then
                    ' Without CreateNewFile the old output is deleted and, after a one-second
                    ' pause, replaced by the temp file. With it, GetFileNamePathWithoutOverwriting
                    ' picks another name, which the caller receives through outputPath.
                    If Not CreateNewFile Then
                        If My.Computer.FileSystem.FileExists(outputPath) Then
                            My.Computer.FileSystem.DeleteFile(outputPath)
                            Call Threading.Thread.Sleep(1000)
                        End If
                    Else
                        outputPath = GetFileNamePathWithoutOverwriting(outputPath)
                    End If
                    My.Computer.FileSystem.MoveFile(strOriginalFileName, outputPath)
                End If
            End If

            ' Each source entry is deleted unless it matches the final or the requested output
            ' path, ignoring case, or is a key of dicBofList or dicEofList, which are looked up in
            ' lower case. Deletion errors, including those for empty entries, are skipped.
            If Not blnSkipDeleteOfOriginalFile Then

                Dim strFileToDeleteName As String
                Dim blnDoNotDeleteFlag As Boolean = False
                For Each strFileToDeleteName In NewpdfFiles
                    blnDoNotDeleteFlag = False
                    If LCase(strFileToDeleteName) <> LCase(outputPath) And LCase(strFileToDeleteName) <> LCase(strTemporaryOriginalFileName) Then
                        If objGlobalSettings.intEmbedPdfsBOF <> 0 Then
                            If objGlobalSettings.dicBofList.dicList.ContainsKey(LCase(strFileToDeleteName)) Then
                                blnDoNotDeleteFlag = True
                            End If
                        End If

                        If objGlobalSettings.intEmbedPdfsEOF <> 0 Then
                            If objGlobalSettings.dicEofList.dicList.ContainsKey(LCase(strFileToDeleteName)) Then
                                blnDoNotDeleteFlag = True
                            End If
                        End If

                        If Not blnDoNotDeleteFlag Then
                            On Error Resume Next
                            Dim strDirectoryName As String = My.Computer.FileSystem.GetParentPath(strFileToDeleteName)
                            My.Computer.FileSystem.DeleteFile(strFileToDeleteName)
                            Err.Clear()
                        End If
                    End If
                Next

            End If

            ' Success is reported only after the save, move and cleanup have run.
            blnFlagSuccess = True

        End If

        Return blnFlagSuccess

        Exit Function
L4:

        ' On error the bookmark name being built is logged with the message, every opened document
        ' is closed, and the function returns False.
        Call subGlobalErrorHandler(Err.Description & vbCrLf & strBookmarkName, Err.Number, Erl, "DocumentProcess.CombinePdfs")
        Call CloseMergeDocuments(colExistingPdfMsgFiles, objNewPdf)

    End Function

    ''' <summary>
    ''' Closes each reader and the target document with errors ignored, so a failure partway through
    ''' a merge does not leave documents open.
    ''' </summary>
    Private Sub CloseMergeDocuments(colReaders As Collection, objDocument As PdfDocument)
        On Error Resume Next
        If Not colReaders Is Nothing Then
            For Each objItem As Object In colReaders
                CType(objItem, PdfDocument).Close()
            Next
            colReaders.Clear()
        End If
        If Not objDocument Is Nothing Then
            objDocument.Close()
        End If
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Returns the trimmed part of a key after ' --- ', which is the label shown for a nested item;
    ''' a key without the separator is returned whole. 'Attachment: a.msg --- b.pdf' gives 'b.pdf'.
    ''' </summary>
    Private Function GetChildFileNameFromBookmarkKey(strBookmarkName As String) As String
        On Error GoTo L0
        Dim strChildFileName As String = ""
        Dim intBookmarkKeyPos As Integer

        intBookmarkKeyPos = InStrRev(strBookmarkName, " --- ")
        If intBookmarkKeyPos > 0 Then
            strChildFileName = GetContentAfterPhrase(strBookmarkName, " --- ")
        Else
            strChildFileName = strBookmarkName
        End If

        Return Trim(strChildFileName)

L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.GetChildFileNameFromBookmarkKey")

    End Function
    ''' <summary>
    ''' Returns the trimmed part of a key before its last ' --- ', which is the key of the item it
    ''' nests under, or an empty string when there is no separator. 'Attachment: a.msg --- b.pdf'
    ''' gives 'Attachment: a.msg'.
    ''' </summary>
    Private Function GetParentBookmarkKey(strBookmarkName As String) As String
        On Error GoTo L0

        Dim strParents As String = ""
        Dim intBookmarkKeyPos As Integer

        intBookmarkKeyPos = InStrRev(strBookmarkName, " --- ")
        If intBookmarkKeyPos > 0 Then
            strParents = GetContentBeforePhraseRev(strBookmarkName, " --- ")
        End If

        Return Trim(strParents)

L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.GetParentBookmarkKey")

    End Function
    ''' <summary>
    ''' Looks up the bookmark registered for the parent of a name, not for the name itself; Nothing
    ''' makes the caller fall back to the current top-level bookmark.
    ''' </summary>
    Private Function GetBookmarkKeyFromCollection(colBookmarks As Collection, strBookmarkName As String) As PdfBookmark
        On Error GoTo L0

        Dim strParentBookmarKey As String = ""
        Dim objLastParentBookmark As PdfBookmark = Nothing
        strParentBookmarKey = GetParentBookmarkKey(strBookmarkName)

        If colBookmarks.Contains(strParentBookmarKey) Then
            objLastParentBookmark = colBookmarks.Item(strParentBookmarKey)
        End If

        Return objLastParentBookmark
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.GetBookmarkKeyFromCollection")

    End Function

    ''' <summary>
    ''' Returns a whole number from Lowerbound up to but not including Upperbound: Rnd lies in [0,
    ''' 1) and Int rounds down, so GetRandom(1, 10) yields 1 to 9. Randomize reseeds from the timer
    ''' on every call.
    ''' </summary>
    Public Function GetRandom(Lowerbound As Integer, Upperbound As Integer)
        Randomize()
        GetRandom = Int((Upperbound - Lowerbound) * Rnd + Lowerbound)
    End Function

    ''' <summary>
    ''' Returns the EPO subfolder of the user's temp folder with a trailing backslash and creates it
    ''' when missing; callers strip that backslash with fncClearEndSlash before adding a name.
    ''' </summary>
    Private Function GetWindowsTempEpoFolder() As String
        Dim strNewFolder As String = ""
        On Error GoTo L0

        strNewFolder = fncClearEndSlash(My.Computer.FileSystem.SpecialDirectories.Temp) & "\EPO\"
        If Not My.Computer.FileSystem.DirectoryExists(strNewFolder) Then
            My.Computer.FileSystem.CreateDirectory(strNewFolder)
        End If
        Return strNewFolder
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.GetWindowsTempEpoFolder")
    End Function
    ''' <summary>
    ''' Creates a GUID-named subfolder of that folder for one batch of extracted files and returns
    ''' it without a trailing backslash.
    ''' </summary>
    Private Function GetWindowsTempFolderGUID() As String
        Dim strNewFolder As String = ""
        On Error GoTo L0

        strNewFolder = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateGUID()
        If Not My.Computer.FileSystem.DirectoryExists(strNewFolder) Then
            My.Computer.FileSystem.CreateDirectory(strNewFolder)
        End If
        Return strNewFolder
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DocumentProcess.GetWindowsTempFolderGUID")
    End Function
    ''' <summary>
    ''' Returns a new GUID in its default 36-character hyphenated form.
    ''' </summary>
    Private Function GenerateGUID() As String
        On Error GoTo L0
        'Generate GUID
        Dim strGUID As String

        strGUID = Guid.NewGuid().ToString
        Return strGUID

L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileHandling.GenerateGUID")
    End Function

    ''' <summary>
    ''' Applies open or permissions passwords and a signature to strSourcePDF, writing strOutputPDF,
    ''' but only the parts that the current PdfMode enables in the global settings. A PdfMode not
    ''' listed enables nothing. The result says whether anything was handed to SetSecurityPasswords,
    ''' not what that call achieved.
    ''' </summary>
    Public Function ApplyPassword(strSourcePDF As String, strOutputPDF As String, Optional ByRef SuccessPassword As String = "") As Boolean
        On Error GoTo L0

        Dim blnApplySignature As Boolean = False
        Dim blnApplySecurity As Boolean = False
        Dim blnSecurityEnabled As Boolean = False
        Dim blnSignatureEnabled As Boolean = False
        Dim objPdfManipulation As New PdfManipulation2

        Select Case PdfMode
            Case ePdfMode.eSave
                If objGlobalSettings.intSecurityPdfFileSystem <> 0 Then
                    blnSecurityEnabled = True
                End If
                If objGlobalSettings.intSignaturePdfFileSystem <> 0 Then
                    blnSignatureEnabled = True
                End If
            Case ePdfMode.eForward
                If objGlobalSettings.intSecurityPdfForwarded <> 0 Then
                    blnSecurityEnabled = True
                End If
                If objGlobalSettings.intSignaturePdfForwarded <> 0 Then
                    blnSignatureEnabled = True
                End If
            Case ePdfMode.eAppend
                If objGlobalSettings.intSecurityPdfAppended <> 0 Then
                    blnSecurityEnabled = True
                End If
                If objGlobalSettings.intSignaturePdfAppended <> 0 Then
                    blnSignatureEnabled = True
                End If
            Case ePdfMode.eConverted
                If objGlobalSettings.intSecurityPdfConverted <> 0 Then
                    blnSecurityEnabled = True
                End If
                If objGlobalSettings.intSignaturePdfConverted <> 0 Then
                    blnSignatureEnabled = True
                End If
            Case ePdfMode.eEmbed
                If objGlobalSettings.intSecurityPdfEmbeded <> 0 Then
                    blnSecurityEnabled = True
                End If
                If objGlobalSettings.intSignaturePdfEmbedded <> 0 Then
                    blnSignatureEnabled = True
                End If
        End Select

        ' Security is requested only for a flagged password that is also non-empty; either of the
        ' two passwords suffices.
        If PDFSecurity.blnOpenPassword Then
            If PDFSecurity.strOpenPassword <> "" Then
                blnApplySecurity = True
            End If
        End If

        If PDFSecurity.blnPermissionsPassword Then
            If PDFSecurity.strPermissionsPassword <> "" Then
                blnApplySecurity = True
            End If
        End If

        ' A signature needs both a non-blank path and a non-blank password.
        If Trim(objGlobalSettings.strSignaturePath) <> "" And Trim(objGlobalSettings.strSignaturePassword) <> "" Then
            blnApplySignature = True
        End If

        ' Example: with an open password set but security for appended PDFs switched off, eAppend
        ' mode applies no security step.
        blnApplySecurity = blnApplySecurity And blnSecurityEnabled
        blnApplySignature = blnApplySignature And blnSignatureEnabled

        Dim blnResult As Boolean = blnApplySecurity Or blnApplySignature
        If blnApplySecurity Or blnApplySignature Then
            objPdfManipulation.SetSecurityPasswords(strSourcePDF, strOutputPDF, blnApplySecurity, blnApplySignature, SuccessPassword)
        End If

        objPdfManipulation = Nothing
        Return blnResult
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMerger.ApplyWatermarkOrPassword")
    End Function

    ''' <summary>
    ''' Adds page numbers, a footer caption, a watermark and Bates numbers to a saved PDF in place,
    ''' each only when the global settings and the current PdfMode enable it. Embedded files are
    ''' preserved across the save, and SuccessPassword returns the password that opened the file.
    ''' </summary>
    Public Sub AddPageNumberAndFooterCaption(strPdfFile As String, Optional blnAppendMode As Boolean = False, Optional ByRef SuccessPassword As String = "")
        Dim sngX As Single
        Dim sngY As Single
        On Error GoTo L2

        Dim blnAddPageNumber As Boolean = False
        Dim blnAddFooterCaption As Boolean = False
        Dim blnApplyChanges As Boolean = False
        Dim blnAddWatermark As Boolean = False
        Dim blnWatermarkEnabled As Boolean = False
        Dim blnBatesTemplate As Boolean = False
        Dim objResizeManager As New PdfResizeManager
        Dim blnSaveDocument As Boolean = False
        Dim blnAddBates As Boolean = False
        Dim strPortfolioFolder As String = ""
        Dim strPassword As String = ""
        Dim strPdfFileName As String = ""

        ' The .PASSWORD marker is removed after either '.pdf' or '.pdf.tmp', and a missing file
        ' ends the call.
        strPdfFileName = Replace(strPdfFile, ".pdf.PASSWORD", ".pdf")
        strPdfFileName = Replace(strPdfFileName, ".pdf.tmp.PASSWORD", ".pdf.tmp")
        If Not My.Computer.FileSystem.FileExists(strPdfFileName) Then
            Exit Sub
        End If

        blnAddPageNumber = objGlobalSettings.intAddPageNumber <> 0
        If blnAddPageNumber Then
            ' Appended PDFs need a second setting as well before they get page numbers.
            If blnAppendMode Then
                blnAddPageNumber = objGlobalSettings.intAddPageNumberToAppendedPDF <> 0
            End If
        End If

        If Trim(objGlobalSettings.strFooterCaption) <> "" Then
            blnAddFooterCaption = objGlobalSettings.intAddFooterCaption <> 0
        End If

        ' A Bates template name is required, besides the per-mode flag, before numbers are
        ' stamped.
        If Trim(PDFBates.BatesTemplateName) <> "" Then
            blnBatesTemplate = True
        End If

        Select Case PdfMode
            Case ePdfMode.eSave
                If objGlobalSettings.intWatermarkPdfFileSystem <> 0 Then
                    blnWatermarkEnabled = True
                End If
                If objGlobalSettings.intBatesPdfFileSystem <> 0 Then
                    blnAddBates = True
                End If
            Case ePdfMode.eForward
                If objGlobalSettings.intWatermarkPdfForwarded <> 0 Then
                    blnWatermarkEnabled = True
                End If
                If objGlobalSettings.intBatesPdfForwarded <> 0 Then
                    blnAddBates = True
                End If
            Case ePdfMode.eAppend
                If objGlobalSettings.intWatermarkPdfAppended <> 0 Then
                    blnWatermarkEnabled = True
                End If
                If objGlobalSettings.intBatesPdfAppended <> 0 Then
                    blnAddBates = True
                End If
            Case ePdfMode.eConverted
                If objGlobalSettings.intWatermarkPdfConverted <> 0 Then
                    blnWatermarkEnabled = True
                End If
                If objGlobalSettings.intBatesPdfConverted <> 0 Then
                    blnAddBates = True
                End If
            Case ePdfMode.eEmbed
                If objGlobalSettings.intWatermarkPdfEmbeded <> 0 Then
                    blnWatermarkEnabled = True
                End If
                If objGlobalSettings.intBatesPdfEmbeded <> 0 Then
                    blnAddBates = True
                End If
        End Select

        Dim objDocument As PdfDocument
        Dim objFont As PdfFont
        Dim objTemplate As PdfTemplate
        Dim objTextElement As PdfTextElement

        ' A watermark needs an image path, or text that is not blank once its lines are joined.
        If PDFWatermark.WatermarkType = mSecurityWatermark.enWatermarkType.Image Then
            If PDFWatermark.WatermarkImagePath <> "" Then
                blnAddWatermark = True
            End If
        ElseIf PDFWatermark.WatermarkType = mSecurityWatermark.enWatermarkType.Text Then
            If Not PDFWatermark.watermarkText Is Nothing Then
                Dim strWatermarkText As String = Trim(String.Join(vbCrLf, PDFWatermark.watermarkText))
                If strWatermarkText <> "" Then
                    blnAddWatermark = True
                End If
            End If
        End If

        blnAddBates = blnBatesTemplate And blnAddBates
        blnAddWatermark = blnAddWatermark And blnWatermarkEnabled
        ' The file is opened only when at least one step applies.
        blnApplyChanges = blnAddPageNumber Or blnAddFooterCaption Or blnAddWatermark Or blnAddBates

        If blnApplyChanges Then
            ' Opening allows up to two password prompts; a failed open skips every step.
            If TryPasswordProtectedPDF(objResizeManager, strPdfFileName, strPassword) Then
                objDocument = objResizeManager.GetDocument()
                SuccessPassword = strPassword

                objFont = objDocument.AddFont(CType(1, PdfStandardFont))
                objFont.Size = 11
                objTemplate = Nothing
                objTextElement = Nothing

                If blnAddPageNumber Then
                    Select Case objGlobalSettings.intPageNumberLocation
                        Case 0, 1, 2
                            ' Locations 0 to 2 use a template as wide as the first page and 90
                            ' high. Any other value uses a 40-high band at the bottom of the first
                            ' page's client area.
                            objTemplate = objDocument.AddTemplate(objDocument.Pages(0).ClientRectangle.Width, 90)
                        Case Else
                            objTemplate = objDocument.AddTemplate(New RectangleF(0, objDocument.Pages(0).ClientRectangle.Height - 40, objDocument.Pages(0).ClientRectangle.Width, 40))
                    End Select
                End If

                ' X is first set per location and then, for centre and right, recalculated from
                ' the width of the sample '11 of 99'. With a 595-wide template and a sample 40
                ' wide, centre gives (595 - 40) / 2 = 277.5 and right gives 595 - 50 - 40 = 505. A
                ' location outside 0 to 5 leaves X and Y at 0.
                If blnAddPageNumber Then
                    Select Case objGlobalSettings.intPageNumberLocation
                        Case 0
                            sngX = 50
                            sngY = 10
                        Case 1
                            sngX = objTemplate.Width / 2
                            sngY = 10
                        Case 2
                            sngX = objTemplate.Width - 100
                            sngY = 10
                        Case 3
                            sngX = 50
                            sngY = 10
                        Case 4
                            sngX = objTemplate.Width / 2
                            sngY = 10
                        Case 5
                            sngX = objTemplate.Width - 100
                            sngY = 10
                    End Select

                    ' The text holds the {page_number} and {total_pages} placeholders, which the
                    ' library fills in for each page.
                    objTextElement = New PdfTextElement(sngX, sngY, "{page_number} of {total_pages}", objFont)
                    objTextElement.ForeColor = System.Drawing.Color.Black

                    Select Case objGlobalSettings.intPageNumberLocation
                        Case 1
                            sngX = (objTemplate.Width - objTextElement.Font.GetTextWidth("11 of 99")) / 2
                        Case 2
                            sngX = objTemplate.Width - 50 - objTextElement.Font.GetTextWidth("11 of 99")
                        Case 4
                            sngX = (objTemplate.Width - objTextElement.Font.GetTextWidth("11 of 99")) / 2
                        Case 5
                            sngX = objTemplate.Width - 50 - objTextElement.Font.GetTextWidth("11 of 99")
                    End Select
                    objTextElement.X = sngX
                    objTemplate.Add(objTextElement)
                    blnAddPageNumber = True
                End If

                ' The footer gets its own 40-high bottom band, centred by the caption's own width,
                ' at Y 20.
                If blnAddFooterCaption Then
                    If Trim(objGlobalSettings.strFooterCaption) <> "" Then
                        objTemplate = objDocument.AddTemplate(New RectangleF(0, objDocument.Pages(0).ClientRectangle.Height - 40, objDocument.Pages(0).ClientRectangle.Width, 40))
                        objTextElement = New PdfTextElement(objTemplate.Width / 2, 20, Trim(objGlobalSettings.strFooterCaption), objFont)
                        objTextElement.ForeColor = System.Drawing.Color.Black
                        objTextElement.X = (objTemplate.Width - objTextElement.Font.GetTextWidth(Trim(objGlobalSettings.strFooterCaption))) / 2
                        objTemplate.Add(objTextElement)
                    End If
                End If

                ' The watermark and Bates flags take their functions' results, so a failed step on
                ' its own does not cause a save.
                If blnAddWatermark Then
                    blnAddWatermark = ApplyWatermark(objDocument)
                End If

                If blnAddBates Then
                    blnAddBates = AddBates(objDocument)
                End If

                blnSaveDocument = blnAddPageNumber Or blnAddFooterCaption Or blnAddWatermark Or blnAddBates
                If blnSaveDocument Then
                    ' The embedded files are copied to a temp folder before saving; after the
                    ' document is closed they are embedded again and the folder is deleted, with
                    ' errors ignored.
                    strPortfolioFolder = GetPdfPortFolioFiles(strPdfFileName, strPassword)
                    objDocument.Save(strPdfFileName)
                End If

                objTextElement = Nothing
                objTemplate = Nothing
                objDocument.Close()
                objDocument = Nothing

                If strPortfolioFolder <> "" Then
                    If My.Computer.FileSystem.DirectoryExists(strPortfolioFolder) Then
                        EmbedAttachmentsFromFolderToPdf(strPortfolioFolder, strPdfFileName, strPassword, False)
                        On Error Resume Next
                        If My.Computer.FileSystem.DirectoryExists(strPortfolioFolder) Then
                            My.Computer.FileSystem.DeleteDirectory(strPortfolioFolder, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
                        End If
                        Err.Clear()
                    End If
                End If

                ' The manager that opened the file is closed only after the embedded files have
                ' been put back.
                objResizeManager.Close()
            End If
        End If

        objResizeManager = Nothing
        Exit Sub
L2:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "EmailToPDFManipulation.AddPageNumber")
    End Sub

    ''' <summary>
    ''' Writes each file embedded in an open source document to strFolder as '&lt;pdf
    ''' name&gt;_&lt;cleaned name&gt;', e.g. 'Report.pdf_notes.txt', so files from several sources
    ''' can share one folder; FileMode.Create overwrites an earlier file of the same name.
    ''' </summary>
    Private Sub GetExistingAttachmentsFromPdf(docPdf As PdfDocument, filename As String, strFolder As String, CorrectPassword As String)
        On Error GoTo L0

        Dim objPortfolio As New PdfPortfolioManager
        If CorrectPassword = "" Then
            objPortfolio.Load(docPdf)
        Else
            objPortfolio.Load(docPdf, CorrectPassword)
        End If

        If objPortfolio.Files.Count > 0 Then
            Dim strFileName As String = ""
            For intFile As Integer = 0 To objPortfolio.Files.Count - 1
                Dim objFile As PdfPortfolioFile = objPortfolio.Files(intFile)
                strFileName = fncClearEndSlash(strFolder) & "\" & filename & "_" & GetValidWindowsFileName(objFile.Name)
                Dim objStream As New FileStream(strFileName, FileMode.Create)
                objStream.Write(objFile.Content, 0, objFile.Content.Length)
                objStream.Dispose()
            Next
        End If

        objPortfolio.Close()
        objPortfolio = Nothing

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "EmailToPDFManipulation.GetExistingAttachmentsFromPdf")
    End Sub

    ''' <summary>
    ''' Copies the files embedded in the PDF at a path to a new GUID folder and returns that folder.
    ''' When there are none it returns an empty string, so callers skip putting files back.
    ''' </summary>
    Private Function GetPdfPortFolioFiles(strPortfolioPdf As String, CorrectPassword As String) As String
        On Error GoTo L0

        Dim strFolder As String = ""
        Dim objPortfolio As New PdfPortfolioManager
        If CorrectPassword = "" Then
            objPortfolio.Load(strPortfolioPdf)
        Else
            objPortfolio.Load(strPortfolioPdf, CorrectPassword)
        End If

        If objPortfolio.Files.Count > 0 Then
            strFolder = GetWindowsTempFolderGUID()
            Dim strFileName As String = ""
            For intFile As Integer = 0 To objPortfolio.Files.Count - 1
                Dim objFile As PdfPortfolioFile = objPortfolio.Files(intFile)
                strFileName = fncClearEndSlash(strFolder) & "\" & GetValidWindowsFileName(objFile.Name)
                Dim objStream As New FileStream(strFileName, FileMode.Create)
                objStream.Write(objFile.Content, 0, objFile.Content.Length)
                objStream.Dispose()
            Next
        End If

        objPortfolio.Close()
        objPortfolio = Nothing
        Return strFolder
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "EmailToPDFManipulation.GetPdfPortFolioFiles")
    End Function

    ''' <summary>
    ''' Draws an image or text watermark according to PDFWatermark.WatermarkType and returns the
    ''' drawing result; any other type returns False.
    ''' </summary>
    Public Function ApplyWatermark(ByRef reader As PdfDocument) As Boolean
        On Error GoTo L0

        Dim blnResult As Boolean = False
        Dim objPdfManipulation As New PdfManipulation2

        If PDFWatermark.WatermarkType = mSecurityWatermark.enWatermarkType.Image Then
            blnResult = objPdfManipulation.AddWatermarkImage(reader, PDFWatermark.WatermarkImagePath, PDFWatermark.watermarkFontOpacity)
        ElseIf PDFWatermark.WatermarkType = mSecurityWatermark.enWatermarkType.Text Then
            blnResult = objPdfManipulation.AddWatermarkText(reader, PDFWatermark.watermarkText, PDFWatermark.Font, PDFWatermark.watermarkFontSize, PDFWatermark.watermarkFontColor, PDFWatermark.watermarkFontOpacity)
        End If

        objPdfManipulation = Nothing
        Return blnResult
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "FileToPDFMerger.ApplyWatermarkOrPassword")
    End Function

    ''' <summary>
    ''' Stamps one Bates number on each page and stores the last number used in the registry under
    ''' 'BATES_' plus the template name, so the next document with that template continues the
    ''' sequence.
    ''' </summary>
    Public Function AddBates(ByRef reader As PdfDocument) As Boolean
        Dim sngY As Single
        Dim sngX As Single
        On Error GoTo L0

        Dim strBatesText As String = ""
        ' Without a stored value the counter starts at batesStartAt - 1 and is raised before each
        ' page. Start 1 with three pages gives 1, 2, 3, stores 3, and the next run begins at 4.
        Dim intBatesNumber As Integer = CInt(fNZ(ReadSettingFromRegistry("", "BATES_" & PDFBates.BatesTemplateName, CStr(PDFBates.batesStartAt - 1)), vbInteger))
        Dim objTextElement As PdfTextElement = Nothing
        Dim objFont As PdfFont = reader.AddFont(mSecurityWatermark.GetFontObject(PDFBates.FontName, False, False))
        objFont.Size = PDFBates.batesFontSize

        Dim intPageCount As Integer = reader.Pages.Count
        For intPage As Integer = 0 To intPageCount - 1
            intBatesNumber = intBatesNumber + 1
            ' The prefix and suffix wrap the zero-padded number.
            strBatesText = PDFBates.batesPrefix & GetBatesNumberFormat(PDFBates.batesDigits, intBatesNumber) & PDFBates.batesSuffix
            objTextElement = New PdfTextElement(0, 0, strBatesText, objFont)
            ' Top rows sit at Y 10 and bottom rows 30 above the page's client height. Left rows
            ' start at X 50, right rows end 50 before the edge, and centre uses the text width. An
            ' unlisted placement keeps the previous page's X and Y, which start at 0.
            Select Case PDFBates.batesPlacement
                Case mSecurityWatermark.enBatesPlacement.TopLeft
                    sngX = 50
                    sngY = 10
                Case mSecurityWatermark.enBatesPlacement.TopCenter
                    sngX = (reader.Pages(intPage).ClientRectangle.Width - objTextElement.Font.GetTextWidth(strBatesText)) / 2
                    sngY = 10
                Case mSecurityWatermark.enBatesPlacement.TopRight
                    sngX = reader.Pages(intPage).ClientRectangle.Width - 50 - objTextElement.Font.GetTextWidth(strBatesText)
                    sngY = 10
                Case mSecurityWatermark.enBatesPlacement.BottomLeft
                    sngX = 50
                    sngY = reader.Pages(intPage).ClientRectangle.Height - 30
                Case mSecurityWatermark.enBatesPlacement.BottomCenter
                    sngX = (reader.Pages(intPage).ClientRectangle.Width - objTextElement.Font.GetTextWidth(strBatesText)) / 2
                    sngY = reader.Pages(intPage).ClientRectangle.Height - 30
                Case mSecurityWatermark.enBatesPlacement.BottomRight
                    sngX = reader.Pages(intPage).ClientRectangle.Width - 50 - objTextElement.Font.GetTextWidth(strBatesText)
                    sngY = reader.Pages(intPage).ClientRectangle.Height - 30
            End Select
            objTextElement.ForeColor = PDFBates.batesFontColor
            objTextElement.X = sngX
            objTextElement.Y = sngY
            reader.Pages(intPage).Add(objTextElement)
        Next

        WriteSettingToRegistry("", "BATES_" & PDFBates.BatesTemplateName, CStr(intBatesNumber))
        Return True
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "EmailToPDFManipulation.AddBates")
    End Function

    ''' <summary>
    ''' Embeds the existing files of strAttachments into the PDF as embedded files and saves it in
    ''' place, returning the path without the .PASSWORD marker, or nothing for an empty array.
    ''' strNames and strAttachmentsCount are CRLF lists indexed by the number of files already
    ''' embedded, so missing files do not use up an entry.
    ''' </summary>
    Public Function EmbedAttachmentToExistingPdfFile(strPdfFile As String, strAttachments() As String, Optional strNames As String = "", Optional intFiles As Integer = 1, Optional strAttachmentsCount As String = "", Optional ByRef correctPassword As String = "", Optional blnSourceNameFromFileName As Boolean = False) As String
        On Error GoTo L0

        If strAttachments.Count = 0 Then
            Exit Function
        End If

        Dim strPdfFileName As String = strPdfFile
        If InStr(strPdfFileName, ".PASSWORD") > 0 Then
            strPdfFileName = Replace(strPdfFileName, ".PASSWORD", "")
        End If

        Dim objPortfolio As New PdfPortfolioManager
        ' Opening may prompt for a password; a failed open leaves the file untouched but still
        ' returns the path.
        If TryPasswordProtectedPDF(objPortfolio, strPdfFileName, correctPassword) Then
            Dim objPortfolioFile As PdfPortfolioFile = Nothing
            Dim strExtension As String = ""
            Dim strAttachment As String = ""
            Dim intIndex As Integer = 0
            Dim intAttachedCount As Integer = 0
            Dim strName As String = ""
            Dim arrNames As Object = Nothing
            Dim arrAttachmentsCount As Object = Nothing
            Dim intAttachmentsCount As Integer = 0
            Dim strDescription As String = ""
            Dim colFiles As New Collection

            If strNames <> "" Then
                arrNames = Split(strNames, vbCrLf)
            End If

            If strAttachmentsCount <> "" Then
                arrAttachmentsCount = Split(strAttachmentsCount, vbCrLf)
            End If

            For Each strAttachment In strAttachments
                If My.Computer.FileSystem.FileExists(strAttachment) Then
                    intAttachedCount = intAttachedCount + 1
                    strExtension = GetExtensionNameFromFileName(strAttachment)
                    ' A given name gets the attachment's extension added, so 'Invoice' with
                    ' 'scan.pdf' becomes 'Invoice.pdf'; an empty entry, or no list, uses the
                    ' file's own name.
                    If strNames = "" Then
                        strName = fncGetFileName(strAttachment)
                    Else
                        strName = arrNames(intIndex)
                        If strName = "" Then
                            strName = fncGetFileName(strAttachment)
                        Else
                            strName = strName & strExtension
                        End If
                    End If
                    strName = RemoveDiacritics(strName)
                    objPortfolioFile = New PdfPortfolioFile(strAttachment)
                    ' With counts the description reads 'No Attachments', '1 Attachment' or 'n
                    ' Attachments'. Otherwise it names the source PDF for names containing
                    ' '.pdf_', quotes the name, or numbers the entry from 1.
                    If strAttachmentsCount <> "" Then
                        intAttachmentsCount = CInt(fNZ(arrAttachmentsCount(intIndex), vbInteger))
                        If intAttachmentsCount = 0 Then
                            strDescription = "No Attachments"
                        Else
                            If intAttachmentsCount = 1 Then
                                strDescription = intAttachmentsCount & " Attachment"
                            Else
                                strDescription = intAttachmentsCount & " Attachments"
                            End If
                        End If
                        objPortfolioFile.Description = strDescription
                    Else
                        If blnSourceNameFromFileName Then
                            If InStr(strName, ".pdf_") > 0 Then
                                strDescription = "Attachment of " & GetContentBeforePhrase(strName, ".pdf_") & "pdf"
                            Else
                                strDescription = "Attachment of " & strName
                            End If
                        Else
                            strDescription = "Attachment " & (intIndex + 1)
                        End If
                        objPortfolioFile.Description = strDescription
                    End If
                    objPortfolioFile.Name = strName
                    objPortfolio.Files.Add(objPortfolioFile)
                    intIndex = intIndex + 1
                    colFiles.Add(objPortfolioFile)
                End If
            Next

            ' The file is saved only when at least one attachment existed.
            If intAttachedCount > 0 Then
                objPortfolio.ViewMode = CType(0, PdfPortfolioViewMode)
                objPortfolio.Save(strPdfFileName)
            End If

            For Each objItem As Object In colFiles
                objPortfolioFile = Nothing
            Next
            colFiles.Clear()
            colFiles = Nothing
            objPortfolio.Close()
        End If

        objPortfolio = Nothing
        Return strPdfFileName
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "EmailToPDFManipulation.EmbedAttachmentToExistingPdfFile")
    End Function

    ''' <summary>
    ''' Builds a copied attachment's file name: prefix 'Mail', counter 2 and 'a.doc' give 'Mail.pdf
    ''' # Attachment 2 = a.doc'. A prefix already ending in .pdf gets no second extension, and an
    ''' empty prefix leaves the name as it is.
    ''' </summary>
    Public Function GetAttachmentNameFormat(strPrefix As String, strAttachmentName As String, intCounter As Integer) As String
        On Error GoTo L0

        Dim strResult As String = strAttachmentName
        If strPrefix <> "" Then
            If LCase(GetExtensionNameFromFileName(strPrefix)) <> ".pdf" Then
                strPrefix = strPrefix & ".pdf"
            End If
            strResult = strPrefix & " # Attachment " & intCounter & " = " & strAttachmentName
        End If
        Return strResult
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "EmailToPDFManipulation.GetAttachmentNameFormat")
    End Function

    ''' <summary>
    ''' Copies each existing file to the folder under that formatted name, overwriting any file of
    ''' the same name. The counter counts only files that exist, and GetTruncatedFullFilePath
    ''' shortens the destination path.
    ''' </summary>
    Public Function CopyAttachmentsToDestinationFolder(strDestinationFolder As String, strAttachments() As String, Optional strAttachmentPrefix As String = "") As String
        On Error GoTo L0

        Dim strAttachment As String = ""
        Dim strDestinationFile As String = ""
        Dim strFileName As String = ""
        Dim intCounter As Integer = 0

        For Each strAttachment In strAttachments
            If My.Computer.FileSystem.FileExists(strAttachment) Then
                intCounter = intCounter + 1
                strFileName = fncGetFileName(strAttachment)
                strFileName = GetAttachmentNameFormat(strAttachmentPrefix, strFileName, intCounter)
                strDestinationFile = fncClearEndSlash(strDestinationFolder) & "\" & strFileName
                strDestinationFile = GetTruncatedFullFilePath(strDestinationFile)
                My.Computer.FileSystem.CopyFile(strAttachment, strDestinationFile, True)
            End If
        Next

        Exit Function
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "EmailToPDFManipulation.CopyAttachmentsToDestinationFolder")
    End Function

    ''' <summary>
    ''' Reads the EXIF orientation tag (274). For values 3, 6 and 8 it rotates the image by 180, 90
    ''' or 270 degrees, resets the tag to 1 so it is not rotated again, and rewrites the file as
    ''' JPEG. Value 1, the other values and a missing tag leave the file alone. Returns True only
    ''' when the file was rewritten, and any error returns False.
    ''' </summary>
    Public Function RotateJPEGFromExifTag(sImageFilePath As String) As Boolean
        On Error GoTo L1

        Dim objRotateFlipType As RotateFlipType = RotateFlipType.RotateNoneFlipNone
        ' Loading from an in-memory copy keeps the file itself unlocked, so it can be deleted and
        ' saved over below.
        Dim objImageStream As New MemoryStream(File.ReadAllBytes(sImageFilePath))
        Dim objBitmap As System.Drawing.Bitmap = CType(System.Drawing.Image.FromStream(objImageStream), System.Drawing.Bitmap)
        Dim arrProperties As System.Drawing.Imaging.PropertyItem() = objBitmap.PropertyItems
        Dim blnRotated As Boolean = False

        For Each objProperty As System.Drawing.Imaging.PropertyItem In arrProperties
            If objProperty.Id = 274 Then
                Dim intOrientation As Short = BitConverter.ToInt16(objProperty.Value, 0)
                Select Case intOrientation
                    Case 1
                        objRotateFlipType = RotateFlipType.RotateNoneFlipNone
                    Case 3
                        objRotateFlipType = RotateFlipType.Rotate180FlipNone
                    Case 6
                        objRotateFlipType = RotateFlipType.Rotate90FlipNone
                    Case 8
                        objRotateFlipType = RotateFlipType.Rotate270FlipNone
                End Select
            End If
        Next

        If objRotateFlipType <> RotateFlipType.RotateNoneFlipNone Then
            objBitmap.RotateFlip(objRotateFlipType)
            Dim objOrientation As System.Drawing.Imaging.PropertyItem = objBitmap.GetPropertyItem(274)
            objOrientation.Value = BitConverter.GetBytes(CShort(1))
            objBitmap.SetPropertyItem(objOrientation)
            File.Delete(sImageFilePath)
            objBitmap.Save(sImageFilePath, System.Drawing.Imaging.ImageFormat.Jpeg)
            blnRotated = True
        End If

        objBitmap.Dispose()
        objImageStream.Dispose()
        Return blnRotated
L1:
        If Not objBitmap Is Nothing Then objBitmap.Dispose()
        If Not objImageStream Is Nothing Then objImageStream.Dispose()
        Err.Clear()
    End Function

    ''' <summary>
    ''' Left-pads the number with zeros to batesDigit characters: 6 digits and 42 give '000042'. A
    ''' number longer than that is kept whole, so 2 digits and 123 give '123'.
    ''' </summary>
    Public Function GetBatesNumberFormat(batesDigit As Integer, intBatesIndex As Integer) As String
        On Error GoTo L0

        Dim strResult As String = ""
        Dim intZeros As Integer = batesDigit - Len(CStr(intBatesIndex))
        If intZeros > 0 Then
            For intCounter As Integer = 1 To intZeros
                strResult = strResult & "0"
            Next
        End If
        strResult = strResult & intBatesIndex
        Return strResult
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "EmailToPDFManipulation.GetBatesNumberFormat")
    End Function

    ''' <summary>
    ''' Loads a PDF into a portfolio manager, using the given password if there is one. When loading
    ''' fails with error 5 and CheckIfPasswordIncorrect agrees, the user is asked for a password up
    ''' to two times; an empty answer stops, and a second wrong one shows a message. Error 5 without
    ''' a password reason is reported as an invalid PDF, and any other error just gives False.
    ''' CorrectPassword receives the last password tried, even a wrong one.
    ''' </summary>
    Public Function TryPasswordProtectedPDF(ByRef pdfObject As PdfPortfolioManager, restrictedPdf As String, Optional ByRef CorrectPassword As String = "") As Boolean
        On Error GoTo L1

        Dim blnSuccess As Boolean = False
        Dim strPassword As String = CorrectPassword
        If Not My.Computer.FileSystem.FileExists(restrictedPdf) Then
            Exit Function
        End If

        On Error Resume Next
        If CorrectPassword = "" Then
            pdfObject.Load(restrictedPdf)
        Else
            pdfObject.Load(restrictedPdf, CorrectPassword)
        End If

        If Err.Number = 5 Then
            If CheckIfPasswordIncorrect(Err.Description) Then
                strPassword = InputBox("The file '" & GetPdfNameWithoutTMP(restrictedPdf) & "' requires a password.")
                If strPassword <> "" Then
                    On Error Resume Next
                    pdfObject.Load(restrictedPdf, strPassword)
                    If Err.Number = 5 Then
                        strPassword = InputBox("The password is not valid. Please enter again.")
                        If strPassword <> "" Then
                            On Error Resume Next
                            pdfObject.Load(restrictedPdf, strPassword)
                            If Err.Number = 0 Then
                                blnSuccess = True
                            Else
                                MsgBox("Invalid Password." & vbCrLf & vbCrLf & "The action you had initiated cannot be executed to the '" & GetPdfNameWithoutTMP(restrictedPdf) & "' file.", MsgBoxStyle.Exclamation)
                            End If
                        End If
                    Else
                        If Err.Number = 0 Then
                            blnSuccess = True
                        End If
                    End If
                End If
            Else
                blnSuccess = False
                Call subSendMessage(fncGetFileName(restrictedPdf) & " appears to be an invalid PDF")
            End If
        Else
            If Err.Number = 0 Then
                blnSuccess = True
            Else
                Err.Clear()
            End If
        End If
        CorrectPassword = strPassword
        Return blnSuccess

        Exit Function
L1:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "TryPasswordProtectedPDF_Portfolio")
    End Function

    ''' <summary>
    ''' This variant always tries first without a password and then with the stored CorrectPassword.
    ''' Success with the stored password returns at once and leaves it unchanged; any failure with
    ''' it leads to the same prompts as the other variants.
    ''' </summary>
    Public Function TryPasswordProtectedPDF(ByRef pdfObject As PdfSecurityManager, restrictedPdf As String, Optional ByRef CorrectPassword As String = "") As Boolean
        On Error GoTo L5

        Dim blnSuccess As Boolean = False
        Dim strPassword As String = CorrectPassword
        If Not My.Computer.FileSystem.FileExists(restrictedPdf) Then
            Exit Function
        End If

        On Error Resume Next
        pdfObject.Load(restrictedPdf)

        If Err.Number = 5 Then
            If CheckIfPasswordIncorrect(Err.Description) Then
                If CorrectPassword <> "" Then
                    Err.Clear()
                    On Error Resume Next
                    pdfObject.Load(restrictedPdf, CorrectPassword)
                    If Err.Number = 0 Then
                        blnSuccess = True
                        GoTo L3
                    Else
                        If Err.Number = 5 Then
                            If CheckIfPasswordIncorrect(Err.Description) Then
                                GoTo L2
                            End If
                        End If
                    End If
                End If
' Reached both when no password is stored and when the stored one fails.
L2:
                strPassword = InputBox("The file '" & GetPdfNameWithoutTMP(restrictedPdf) & "' requires a password.")
                If strPassword <> "" Then
                    On Error Resume Next
                    pdfObject.Load(restrictedPdf, strPassword)
                    If Err.Number = 5 Then
                        strPassword = InputBox("The password is not valid. Please enter again.")
                        If strPassword <> "" Then
                            On Error Resume Next
                            pdfObject.Load(restrictedPdf, strPassword)
                            If Err.Number = 0 Then
                                blnSuccess = True
                            Else
                                MsgBox("Invalid Password." & vbCrLf & vbCrLf & "The action you had initiated cannot be executed to the '" & GetPdfNameWithoutTMP(restrictedPdf) & "' file.", MsgBoxStyle.Exclamation)
                            End If
                        End If
                    Else
                        If Err.Number = 0 Then
                            blnSuccess = True
                        End If
                    End If
                End If
            Else
                blnSuccess = False
                Call subSendMessage(fncGetFileName(restrictedPdf) & " appears to be an invalid PDF")
            End If
        Else
            If Err.Number = 0 Then
                blnSuccess = True
            Else
                Err.Clear()
            End If
        End If

        CorrectPassword = strPassword
L3:
        Return blnSuccess

        Exit Function
L5:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "TryPasswordProtectedPDF_Security")
    End Function

    ''' <summary>
    ''' Same prompting as the portfolio variant, for the manager that page-number and footer
    ''' stamping opens.
    ''' </summary>
    Public Function TryPasswordProtectedPDF(ByRef pdfObject As PdfResizeManager, restrictedPdf As String, Optional ByRef CorrectPassword As String = "") As Boolean
        On Error GoTo L1

        Dim blnSuccess As Boolean = False
        Dim strPassword As String = CorrectPassword
        If Not My.Computer.FileSystem.FileExists(restrictedPdf) Then
            Exit Function
        End If

        On Error Resume Next
        If CorrectPassword = "" Then
            pdfObject.Load(restrictedPdf)
        Else
            pdfObject.Load(restrictedPdf, CorrectPassword)
        End If

        If Err.Number = 5 Then
            If CheckIfPasswordIncorrect(Err.Description) Then
                strPassword = InputBox("The file '" & GetPdfNameWithoutTMP(restrictedPdf) & "' requires a password.")
                If strPassword <> "" Then
                    On Error Resume Next
                    pdfObject.Load(restrictedPdf, strPassword)
                    If Err.Number = 5 Then
                        strPassword = InputBox("The password is not valid. Please enter again.")
                        If strPassword <> "" Then
                            On Error Resume Next
                            pdfObject.Load(restrictedPdf, strPassword)
                            If Err.Number = 0 Then
                                blnSuccess = True
                            Else
                                MsgBox("Invalid Password." & vbCrLf & vbCrLf & "The action you had initiated cannot be executed to the '" & GetPdfNameWithoutTMP(restrictedPdf) & "' file.", MsgBoxStyle.Exclamation)
                            End If
                        End If
                    Else
                        If Err.Number = 0 Then
                            blnSuccess = True
                        End If
                    End If
                End If
            Else
                blnSuccess = False
                Call subSendMessage(fncGetFileName(restrictedPdf) & " appears to be an invalid PDF")
            End If
        Else
            If Err.Number = 0 Then
                blnSuccess = True
            Else
                Err.Clear()
            End If
        End If
        CorrectPassword = strPassword
        Return blnSuccess

        Exit Function
L1:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "TryPasswordProtectedPDF_Resize")
    End Function

    ''' <summary>
    ''' Treats an error message containing 'password', in any case, as a password failure. On a
    ''' non-English OS any message counts, since the wording there cannot be matched.
    ''' </summary>
    Public Function CheckIfPasswordIncorrect(strErrorMessage As String) As Boolean
        On Error GoTo L0

        Dim blnResult As Boolean = False
        If InStr(LCase(strErrorMessage), "password") > 0 Then
            blnResult = True
        Else
            blnResult = Not mGenericLang.IsEnglishOS()
        End If
        Return blnResult
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "CheckIfPasswordIncorrect")
    End Function

    ''' <summary>
    ''' Returns the bare file name shown in prompts, with '.pdf.tmp' shown as '.pdf'.
    ''' </summary>
    Public Function GetPdfNameWithoutTMP(strPdfFileName As String) As String
        On Error GoTo L0

        Dim strResult As String = ""
        strResult = fncGetFileName(strPdfFileName)
        strResult = Replace(strResult, ".pdf.tmp", ".pdf")
        Return strResult
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "GetPdfNameWithoutTMP")
    End Function

    ''' <summary>
    ''' Opens a PDF for merging with the same prompts as TryPasswordProtectedPDF, but shows no final
    ''' message. Returns Nothing when the file is missing or no attempt succeeds, and hands the last
    ''' password tried back through correctPassword.
    ''' </summary>
    Public Function GetPdfReader(fileName As String, Optional ByRef correctPassword As String = "") As PdfDocument
        On Error GoTo L1

        Dim objDocument As PdfDocument = Nothing
        Dim strPassword As String = correctPassword
        If Not My.Computer.FileSystem.FileExists(fileName) Then
            Exit Function
        End If

        On Error Resume Next
        If correctPassword = "" Then
            objDocument = New PdfDocument(fileName)
        Else
            objDocument = New PdfDocument(fileName, correctPassword)
        End If

        If Err.Number = 5 Then
            If CheckIfPasswordIncorrect(Err.Description) Then
                strPassword = InputBox("The file '" & GetPdfNameWithoutTMP(fileName) & "' requires a password.")
                If strPassword <> "" Then
                    On Error Resume Next
                    objDocument = New PdfDocument(fileName, strPassword)
                    If Err.Number = 5 Then
                        strPassword = InputBox("The password is not valid. Please enter again.")
                        If strPassword <> "" Then
                            On Error Resume Next
                            objDocument = New PdfDocument(fileName, strPassword)
                        End If
                    End If
                End If
            Else
                Call subSendMessage(fncGetFileName(fileName) & " appears to be an invalid PDF")
            End If
        End If

        Err.Clear()
        correctPassword = strPassword
        Return objDocument

        Exit Function
L1:
        Call subGlobalErrorHandler(Err.Description & vbCrLf & vbCrLf & fileName, Err.Number, Erl, "TryPasswordProtectedPDF_Document")
    End Function

    ''' <summary>
    ''' Returns False only when the file opens without a password. Any failure, password or
    ''' otherwise, counts as protected, so callers check first that the file exists.
    ''' </summary>
    Public Function IsPdfPasswordProtected(fileName As String) As Boolean
        On Error GoTo L1

        Dim objDocument As PdfDocument = Nothing
        Dim blnProtected As Boolean = True
        On Error Resume Next
        objDocument = New PdfDocument(fileName)
        If Not objDocument Is Nothing Then
            objDocument.Close()
            objDocument = Nothing
            blnProtected = False
        End If
        Err.Clear()
        Return blnProtected

        Exit Function
L1:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "IsPdfPasswordProtected")
    End Function

    ''' <summary>
    ''' Compresses a saved PDF in place with the global compression settings after stripping the
    ''' .PASSWORD marker; a missing file or a failed open leaves it untouched.
    ''' </summary>
    Public Sub ApplyCompressionToPdf(strPdfFile As String, Optional ByRef correctPassword As String = "")
        On Error GoTo L0

        Dim strPdfFileName As String = ""
        strPdfFileName = Replace(strPdfFile, ".pdf.PASSWORD", ".pdf")
        strPdfFileName = Replace(strPdfFileName, ".pdf.tmp.PASSWORD", ".pdf.tmp")
        If Not My.Computer.FileSystem.FileExists(strPdfFileName) Then
            Exit Sub
        End If

        Dim objCompressor As New PdfCompressor
        If TryPasswordProtectedPDF(objCompressor, strPdfFileName, correctPassword) Then
            objCompressor.StreamsCompressionLevel = CType(objGlobalSettings.intPdfCompressionLevel, PdfCompressionLevel)
            objCompressor.StructureCompressionEnabled = objGlobalSettings.intEnableStructureCompression <> 0
            objCompressor.RemoveDuplicateFonts = objGlobalSettings.intRemoveDuplicateFonts <> 0
            objCompressor.RemoveUnusedFontGlyphs = objGlobalSettings.intRemoveUnusedFontGlyphs <> 0
            objCompressor.ImagesCompressionEnabled = objGlobalSettings.intEnableImagesCompression <> 0
            objCompressor.ImagesCompressionLevel = objGlobalSettings.intImageCompressionValue
            objCompressor.Save(strPdfFileName)
            objCompressor.Close()
        End If

        objCompressor = Nothing

        Exit Sub
L0:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "ApplyCompressionToPdf")
    End Sub

    ''' <summary>
    ''' Same prompting as the portfolio variant, for the compressor.
    ''' </summary>
    Public Function TryPasswordProtectedPDF(ByRef pdfObject As PdfCompressor, restrictedPdf As String, Optional ByRef CorrectPassword As String = "") As Boolean
        On Error GoTo L1

        Dim blnSuccess As Boolean = False
        Dim strPassword As String = CorrectPassword
        If Not My.Computer.FileSystem.FileExists(restrictedPdf) Then
            Exit Function
        End If

        On Error Resume Next
        If CorrectPassword = "" Then
            pdfObject.Load(restrictedPdf)
        Else
            pdfObject.Load(restrictedPdf, CorrectPassword)
        End If

        If Err.Number = 5 Then
            If CheckIfPasswordIncorrect(Err.Description) Then
                strPassword = InputBox("The file '" & GetPdfNameWithoutTMP(restrictedPdf) & "' requires a password.")
                If strPassword <> "" Then
                    On Error Resume Next
                    pdfObject.Load(restrictedPdf, strPassword)
                    If Err.Number = 5 Then
                        strPassword = InputBox("The password is not valid. Please enter again.")
                        If strPassword <> "" Then
                            On Error Resume Next
                            pdfObject.Load(restrictedPdf, strPassword)
                            If Err.Number = 0 Then
                                blnSuccess = True
                            Else
                                MsgBox("Invalid Password." & vbCrLf & vbCrLf & "The action you had initiated cannot be executed to the '" & GetPdfNameWithoutTMP(restrictedPdf) & "' file.", MsgBoxStyle.Exclamation)
                            End If
                        End If
                    Else
                        If Err.Number = 0 Then
                            blnSuccess = True
                        End If
                    End If
                End If
            Else
                blnSuccess = False
                Call subSendMessage(fncGetFileName(restrictedPdf) & " appears to be an invalid PDF")
            End If
        Else
            If Err.Number = 0 Then
                blnSuccess = True
            Else
                Err.Clear()
            End If
        End If
        CorrectPassword = strPassword
        Return blnSuccess

        Exit Function
L1:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "TryPasswordProtectedPDF_Compressor")
    End Function

End Module
