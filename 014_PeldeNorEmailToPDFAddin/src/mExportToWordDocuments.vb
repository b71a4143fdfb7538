''' <summary>
''' Saves Outlook items as documents through the email process (PeldeNor.EmailToPDFProcess): the
''' item is written as an HTML page in a temporary folder with its attachments in a folder beside
''' it, and the process makes the document of them and tells the add-in (frmPopupMessage) what it
''' made.
''' </summary>
Public Module mExportToWordDocuments
    ''' <summary>
    ''' The display name of the PDFs that the process attaches back to a mail (Sticky PDF), by which
    ''' ResetMailPdfEmbedAction finds them again.
    ''' </summary>
    Public Const CONST_STICKY_PDF_DISPLAY_NAME As String = "Sticky PDF: "

    ''' <summary>
    ''' Asks where to save the item, under the name the mail naming settings give it, and saves it
    ''' there in intFormat.
    ''' </summary>
    Public Sub SaveOutlookItemToWordDocuments(ByVal ouiItem As Object, ByVal intFormat As Integer, ByVal blnForward As Boolean, Optional ByVal ePDFType As enPDFExportMode = enPDFExportMode.Undefined, Optional ByVal blnAdvancedMode As Boolean = False)
10:     On Error GoTo L0
        Dim strFilePath As String
20:     With objGlobalSettings
30:         strFilePath = GetBatchDefaultNameForDocument(ouiItem, .strDefaultNameMail1, .strDefaultNameMail2, .strDefaultNameMail3, .strDefaultNameMail4, .strDefaultNameMail5,
                                                         .strDefaultNameSeparatorMail, .strDefaultNameSeparatorMail2, .strDefaultNameSeparatorMail3, .strDefaultNameSeparatorMail4)
        End With
40:     strFilePath = AskForFilePathToSave(intFormat, strFilePath)
50:     If strFilePath = "" Then Exit Sub
60:     SaveDocumentFromSpecfiedPath(ouiItem, GetFilePathWithoutExtension(strFilePath, intFormat), intFormat, True, blnForward, False, False, False, "", ePDFType, blnAdvancedMode, Nothing)
70:     Exit Sub
L0:
80:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mExportToWordDocuments.SaveOutlookItemToWordDocuments")
    End Sub

    ''' <summary>
    ''' Writes the item's page and attachments for the document strFilePath (without extension) and
    ''' returns the page; strAttachmentTempFolder gets the attachments' folder ("" when there are
    ''' none). With blnExecute the process makes the document now: forwarded (blnForward), for a
    ''' monitored folder (blnAutoMode, objMonitoredFolder: its overwrite policy and attachment
    ''' prefix), or else where asked. blnMultipleMode collects attachments of many items in one
    ''' folder.
    ''' </summary>
    Public Function SaveDocumentFromSpecfiedPath(ByVal ouiItem As Object, ByVal strFilePath As String, ByVal intFormat As Integer, ByVal blnExecute As Boolean, ByVal blnForward As Boolean,
                                                 ByVal blnDeleteExistingAttachmentFolder As Boolean, ByVal blnAutoMode As Boolean, ByVal blnMultipleMode As Boolean, ByRef strAttachmentTempFolder As String,
                                                 ByVal intPDFType As Integer, ByVal blnAdvancedMode As Boolean, ByVal objMonitoredFolder As cMonitoredFolder) As String
10:     On Error GoTo L0
20:     Dim strName As String = GenerateRandomString(7)
30:     Dim strTempFolder As String = GetWindowsTempEpoSubFolder()
40:     Dim strPagePath As String = ReplaceinlineImageCIDToFilePath(ouiItem, strTempFolder & "\" & strName)
50:     If strPagePath = "" Then Return ""

        ' The attachments are read for the mode the process will make.
        Dim intAttachmentsType As enPDFExportMode = CType(intPDFType, enPDFExportMode)
60:     If intAttachmentsType = enPDFExportMode.Undefined Then intAttachmentsType = IIf(blnAutoMode, enPDFExportMode.SeparatePDF, objGlobalSettings.intAttachmentsPDF)
70:     strAttachmentTempFolder = ""
80:     If Not (blnAutoMode And objGlobalSettings.intExcludeAttachmentsOutputForAuto <> 0) Then
            Dim blnCancel As Boolean = False
90:         strAttachmentTempFolder = subSaveAttachmentsToFolder(ouiItem, strTempFolder, strName & "_Attachments", objGlobalSettings.intExcludeInlineImages <> 0, objGlobalSettings.intExcludeHiddenAttachments <> 0,
                                                                 blnMultipleMode, blnDeleteExistingAttachmentFolder, strPagePath, blnAdvancedMode, False, intAttachmentsType, blnCancel)
100:        If blnCancel Then
110:            subDeleteTempFilesFolder(strTempFolder)
120:            Return ""
            End If
        End If

130:    If blnExecute Then
            Dim strPrefix As String = ""
140:        If objMonitoredFolder IsNot Nothing Then
150:            strFilePath = GetFilePathWithoutExtension(GetFileNamePathAfterOverwritePolicy(strFilePath & GetExtensionFromFormatIndex(intFormat), objMonitoredFolder), intFormat)
160:            strPrefix = fncGetFileName(strFilePath)
            End If
            Dim strEntryID As String = ""
            Dim strStoreID As String = ""
170:        If blnForward Then
180:            GetSafeFieldValue(ouiItem, "EntryID", strEntryID)
190:            strStoreID = GetItemStoreID(ouiItem)
            End If
200:        subExecute("PeldeNor.EmailToPDFProcess", EncodeFriendlyCommandParameter(strPagePath) & "|" & EncodeFriendlyCommandParameter(strFilePath) & "|" & intFormat & "|" & CInt(blnForward) & "|" &
                       CInt(intAttachmentsType) & "|" & EncodeFriendlyCommandParameter(strAttachmentTempFolder) & "|" & CInt(blnAdvancedMode) & "|" & EncodeFriendlyCommandParameter(CStr(ouiItem.Subject)) & "|" &
                       CInt(blnAutoMode) & "|" & EncodeFriendlyCommandParameter(strPrefix) & "|" & strEntryID & "|" & strStoreID & "|", "")
        End If
210:    Return strPagePath
L0:
220:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mExportToWordDocuments.SaveDocumentFromSpecfiedPath")
        Return ""
    End Function

    ''' <summary>
    ''' Writes the item's page and attachments for a Sticky PDF (the PDF attached back to the item)
    ''' and returns the page; strTempFolderPath gets the attachments' folder. With blnExecute the
    ''' process makes it now for the item, found again by its EntryID and the store strStoreID (its
    ''' folder's store when "").
    ''' </summary>
    Public Function SaveToStickyPDF(ByVal ouiItem As Object, ByVal blnExecute As Boolean, ByRef strTempFolderPath As String, ByVal blnDeleteExistingAttachmentFolder As Boolean,
                                    ByVal ePDFStickyType As enPDFExportMode, ByVal strStoreID As String) As String
10:     On Error GoTo L0
20:     Dim strName As String = GenerateRandomString(7)
30:     Dim strTempFolder As String = GetWindowsTempEpoSubFolder()
40:     Dim strPagePath As String = ReplaceinlineImageCIDToFilePath(ouiItem, strTempFolder & "\" & strName)
50:     If strPagePath = "" Then Return ""
60:     strTempFolderPath = subSaveAttachmentsToFolderStickyPDF(ouiItem, strTempFolder, strName & "_Attachments", objGlobalSettings.intExcludeInlineImages <> 0, objGlobalSettings.intExcludeHiddenAttachments <> 0,
                                                                False, blnDeleteExistingAttachmentFolder, strPagePath, ePDFStickyType)
70:     If blnExecute Then
80:         If strStoreID = "" Then strStoreID = GetItemStoreID(ouiItem)
90:         subExecute("PeldeNor.EmailToPDFProcess", EncodeFriendlyCommandParameter(strPagePath) & "|StickyPDF|" & CStr(ouiItem.EntryID) & "|" & strStoreID & "|" & CInt(ePDFStickyType) & "|" &
                       EncodeFriendlyCommandParameter(strTempFolderPath) & "|" & EncodeFriendlyCommandParameter(CStr(ouiItem.Subject)) & "|", "")
        End If
100:    Return strPagePath
L0:
110:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mExportToWordDocuments.SaveToStickyPDF")
        Return ""
    End Function

    ''' <summary>
    ''' Takes the Sticky PDFs off the mail again, and saves it when blnSave.
    ''' </summary>
    Public Sub ResetMailPdfEmbedAction(ByVal ouiItem As Object, ByVal blnSave As Boolean)
10:     On Error GoTo L0
20:     Dim objAttachments As Object = ouiItem.Attachments
30:     For intIndex As Integer = objAttachments.Count To 1 Step -1
40:         If CStr(objAttachments(intIndex).DisplayName).StartsWith(CONST_STICKY_PDF_DISPLAY_NAME) Then objAttachments(intIndex).Delete()
        Next
50:     If blnSave Then ouiItem.Save()
60:     Exit Sub
L0:
70:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mExportToWordDocuments.ResetMailPdfEmbedAction")
    End Sub

    ''' <summary>
    ''' The StoreID of the item's folder, "" when it has none.
    ''' </summary>
    Private Function GetItemStoreID(ByVal ouiItem As Object) As String
        On Error Resume Next
        GetItemStoreID = ""
        GetItemStoreID = CStr(ouiItem.Parent.StoreID)
        Err.Clear()
    End Function
End Module
