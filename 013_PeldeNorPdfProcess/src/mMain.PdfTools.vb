' Runs the PDF actions offered from the menu: signing, probing, merging, converting to Word,
' extracting images, watermarking, protecting, and adding Bates stamps or page numbers. Most entry
' points first call mLicense.subGetLicense(True) and stop when blnEval is False. They then open
' the file through mPDF.TryPasswordProtectedPDF, which fills a GemBox PdfDocument by reference,
' change it through an mPDF helper, call Save and close it. Results go through DisplayMessageInfo.
' Errors jump to PROC_ERR, which reports the error and its Erl() line to the global handler and,
' in most actions, closes a document left open.
Imports System.IO
Imports PeldeNor.PdfHelper
Imports GemBox.Pdf

Partial Public Module mMain

    ''' <summary>
    ''' Signs the PDF in place when signing is set up; otherwise explains which Digital Signature
    ''' setting is missing.
    ''' </summary>
    Private Sub OpenSignPdf(ByVal strPdfFile As String)
        On Error GoTo PROC_ERR

        Call mLicense.subGetLicense(True)
        If mLicense.blnEval = False Then
            Exit Sub
        End If

        Dim strError As String = ""

        Dim objPdfDoc As GemBox.Pdf.PdfDocument = Nothing
        ' Only when IsSignatureApplied is True is the document opened and signed; the password
        ' found while opening stays local because Save reuses the opened document.
        If IsSignatureApplied() Then
            Dim strResPdfPassword As String = ""
            If mPDF.TryPasswordProtectedPDF(objPdfDoc, strPdfFile, strResPdfPassword, False) Then
                If mPDF.AddSignatureToPdf(objPdfDoc, True) Then
                    ' Save with no arguments writes the signed document back to where GemBox
                    ' loaded it from, so the source file is overwritten.
                    objPdfDoc.Save()
                    strError = mFileHandling.fncGetFileName(strPdfFile) & " is successfully signed" 'create success message here
                End If
                ' The document is closed whether or not AddSignatureToPdf succeeded, so the file
                ' is not left locked.
                objPdfDoc.Close()
                objPdfDoc = Nothing
            End If
        Else
            ' The checks run in order and only the first missing setting is reported. If all three
            ' are set but IsSignatureApplied is still False, strError stays empty and nothing is
            ' shown.
            If objGlobalSettings.intAddSignature = 0 Then
                strError = "The option 'Add a Digital Signature to PDF Documents' is disabled in your PDF Output Settings > Digital Signature section"
            Else
                If Trim(objGlobalSettings.strSignaturePath) = "" Then
                    strError = "The Signature certificate is not configured in PDF Output Settings > Digital Signature section"
                Else
                    If Trim(objGlobalSettings.strSignaturePassword) = "" Then
                        strError = "Password is not specified for the chosen certificate file in PDF Output Settings > Digital Signature section"
                    End If
                End If
            End If
        End If

        ' The success text also travels through strError, so an empty string here means either a
        ' silent failure or no action.
        If strError <> "" Then
            mMain.DisplayMessageInfo(strError)
        End If

        Exit Sub
PROC_ERR:
        Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.OpenSignPdf")
        ' The document may still be open when the error came from signing or saving, so it is
        ' closed here to release the file.
        If Not objPdfDoc Is Nothing Then objPdfDoc.Close()
    End Sub

    ''' <summary>
    ''' Returns True when TryPasswordProtectedPDF could open the file, and passes back through
    ''' OpenPassword the password it used. When an error is raised, Return is never reached and the
    ''' function gives the Boolean default, False.
    ''' </summary>
    Public Function ProbePdfFile(ByVal pdfParentFile As String, ByRef OpenPassword As String) As Boolean
        On Error GoTo PROC_ERR
        Dim blnIsProtected As Boolean = False

        Dim objPdfDoc As GemBox.Pdf.PdfDocument = Nothing
        blnIsProtected = mPDF.TryPasswordProtectedPDF(objPdfDoc, pdfParentFile, OpenPassword, False)
        If blnIsProtected Then
            ' The document exists only after a successful open, so Close is called only then.
            objPdfDoc.Close()
        End If
        objPdfDoc = Nothing
        Return blnIsProtected
PROC_ERR:
        Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.ProbePdfFile")
    End Function

    ''' <summary>
    ''' Merges the files picked in the merge dialog into the parent PDF and then puts attachments
    ''' back into the result. Encrypted inputs are kept, dropped or embedded according to
    ''' intEncryptedPdfPolicy.
    ''' </summary>
    Private Sub OpenMergePdfs(ByVal pdfParentFile As String)

        On Error GoTo PROC_ERR
        Call mLicense.subGetLicense(True)
        If mLicense.blnEval = False Then
            Exit Sub
        End If

        ' Keeps the path as it was passed in, so the code can later tell whether the dialog
        ' changed the output file.
        Dim normalPdfForAttachmentExtraction As String = pdfParentFile
        Dim strResPdfPassword As String = ""
        Dim objPdfDoc As GemBox.Pdf.PdfDocument = Nothing
        ' Opening the file first checks that it can be read and fills strResPdfPassword, which is
        ' reused for every later merge and embed call.
        If mPDF.TryPasswordProtectedPDF(objPdfDoc, pdfParentFile, strResPdfPassword, False) = False Then
            Exit Sub
        End If


        ' The parent is closed before the dialog and the merge so that CombinePdfs can rewrite the
        ' file.
        If Not objPdfDoc Is Nothing Then
            Dim totalPages As Integer = objPdfDoc.Pages.Count
            objPdfDoc.Close()
            objPdfDoc = Nothing
        End If
        objPdfDoc = Nothing


        ' The dialog returns dicFiles, where the key is the display name and the value is the
        ' path, and it may replace PdfFile with a new output path.
        Dim oFrmMergePDF As New PeldeNor.PdfProcess.frmMergePDFs
        oFrmMergePDF.PdfFile = pdfParentFile
        If oFrmMergePDF.ShowDialog() = DialogResult.OK Then
            pdfParentFile = oFrmMergePDF.PdfFile
            Dim strAddPdfFiles() As String
            Dim strOriginalPdfFiles() As String
            Dim strAddPdfFileNames() As String

            Dim strFile As String = ""
            Dim strAddPdfFile As String = ""
            Dim strAddPdfFileName As String = ""
            Dim strPasswordProtectedFile As String = ""
            For Each strFileName As String In oFrmMergePDF.dicFiles.Keys
                strFile = oFrmMergePDF.dicFiles(strFileName)
                ' An entry counts if its path exists or if the path with ".PASSWORD" removed
                ' exists; for example "x.PASSWORD.pdf" qualifies when "x.pdf" exists.
                If My.Computer.FileSystem.FileExists(strFile) Or My.Computer.FileSystem.FileExists(Replace(strFile, ".PASSWORD", "")) Then 'needs to be protected too
                    ' Builds parallel newline-joined strings of paths and display names, so index
                    ' i in both arrays refers to the same file.
                    If strAddPdfFile = "" Then
                        strAddPdfFile = strFile
                        strAddPdfFileName = mFileHandling.fncGetFileName(strFileName)
                    Else
                        strAddPdfFile = strAddPdfFile & vbNewLine & strFile
                        strAddPdfFileName = strAddPdfFileName & vbNewLine & mFileHandling.fncGetFileName(strFileName)
                    End If


                End If
            Next

            ' Two copies are made: strAddPdfFiles is edited below, while strOriginalPdfFiles keeps
            ' the paths as listed.
            strAddPdfFiles = Split(strAddPdfFile, vbNewLine)
            strOriginalPdfFiles = Split(strAddPdfFile, vbNewLine)

            ' With no qualifying file, Split of an empty string gives one empty element, so both
            ' zero and one file fail this test.
            If strAddPdfFiles.Count > 1 Then 'need at least two documents to merge
                strAddPdfFileNames = Split(strAddPdfFileName, vbNewLine)


                ' For Each gives no index, so lngFile tracks the position in strAddPdfFiles that
                ' should be rewritten.
                Dim lngFile As Integer = 0

                Dim strPdfForPasswordCleaning As String = "" 'to check and remove (if needed) password part that was not cleaned earlier
                For Each strFile In strAddPdfFiles
                    ' Only ".PASSWORD" entries whose stripped file exists are changed here; any
                    ' other entry stays as listed.
                    If InStr(strFile, ".PASSWORD") > 0 Then
                        strPdfForPasswordCleaning = Replace(strFile, ".PASSWORD", "")
                        If My.Computer.FileSystem.FileExists(strPdfForPasswordCleaning) Then
                            If mPDF.IsPdfPasswordProtected(strPdfForPasswordCleaning) Then
                                ' The parent file is always kept. For other encrypted files,
                                ' policy 2 blanks the entry and policy 1 moves it to the embed
                                ' list, for example policy 1 passes this line (1<>2) but fails the
                                ' next one. Any other value keeps the file under its stripped
                                ' path.
                                If objGlobalSettings.intEncryptedPdfPolicy <> 2 Or strPdfForPasswordCleaning = Replace(pdfParentFile, ".PASSWORD", "") Then
                                    If objGlobalSettings.intEncryptedPdfPolicy <> 1 Or strPdfForPasswordCleaning = Replace(pdfParentFile, ".PASSWORD", "") Then
                                        strAddPdfFiles(lngFile) = strPdfForPasswordCleaning
                                    Else 'unprotected files left for AddPdfFiles, but encrypted we use to attachments embedding

                                        If strPasswordProtectedFile = "" Then
                                            strPasswordProtectedFile = strPdfForPasswordCleaning
                                        Else
                                            strPasswordProtectedFile = strPasswordProtectedFile & vbNewLine & strPdfForPasswordCleaning
                                        End If

                                        ' Blanked entries stay in the array as "" rather than
                                        ' being removed, so positions still line up with
                                        ' strOriginalPdfFiles and strAddPdfFileNames.
                                        strAddPdfFiles(lngFile) = ""
                                    End If
                                Else
                                    strAddPdfFiles(lngFile) = ""
                                End If
                            Else
                                ' An unprotected stripped file simply replaces the ".PASSWORD"
                                ' path.
                                strAddPdfFiles(lngFile) = strPdfForPasswordCleaning
                            End If
                        End If
                    End If
                    lngFile = lngFile + 1
                Next


                Dim tempAttachmentFolder As String = ""
                ' Attachments are pulled out only when the parent exists and the dialog kept its
                ' path. Otherwise tempAttachmentFolder stays "" and the later DirectoryExists
                ' checks are False.
                If My.Computer.FileSystem.FileExists(pdfParentFile) And pdfParentFile = normalPdfForAttachmentExtraction Then 'if the parent pdf file could contain attachments
                    tempAttachmentFolder = fncClearEndSlash(mFileHandling.GetWindowsTempEpoSubFolder) & "\"
                    Dim numberOfNonPdfAttachments As Integer = 0
                    numberOfNonPdfAttachments = GetAttachments(pdfParentFile, strResPdfPassword, tempAttachmentFolder)
                    ' GetAttachments returns the number of non-PDF attachments; when it is zero
                    ' the temp folder holds nothing worth putting back, so it is removed at once.
                    If numberOfNonPdfAttachments = 0 Then
                        mFileHandling.DeleteFolderRobust(tempAttachmentFolder)
                    End If
                End If


                ' Passed to CombinePdfs and tested after the merge: when it is non-empty, its
                ' contents are embedded into the result and the folder is then deleted.
                Dim attachmentFolder As String = ""

                Dim blnSameFile As Boolean = False

                Dim blnCombinedSuccess As Boolean = False
                ' Tells CombinePdfs whether the output path already exists, for example when the
                ' dialog kept the parent file as the target.
                blnSameFile = My.Computer.FileSystem.FileExists(pdfParentFile)
                blnCombinedSuccess = mPDFMerger.CombinePdfs(blnSameFile, strAddPdfFiles, strOriginalPdfFiles, strAddPdfFileNames, pdfParentFile, False, attachmentFolder, strResPdfPassword, False)

                If blnCombinedSuccess Then
                    ' Encrypted files that policy 1 set aside are embedded as attachments of the
                    ' merged file, using the parent's password.
                    If strPasswordProtectedFile <> "" Then ' merge and embed 
                        Dim strFilesToEmbed() As String
                        strFilesToEmbed = Split(strPasswordProtectedFile, vbNewLine)
                        mPDFMerger.EmbedAttachmentToExistingPdfFile(pdfParentFile, strFilesToEmbed, String.Empty, String.Empty, strResPdfPassword, False, "")
                    End If

                    If attachmentFolder <> "" Then
                        mPDFMerger.EmbedAttachmentsFromFolderToPdf(attachmentFolder, pdfParentFile, strResPdfPassword, True)
                        ' While this folder is deleted, errors no longer jump to
                        ' PROC_ERR, so cleanup failures do not stop the rest.
                        On Error Resume Next
                        mFileHandling.DeleteFolderRobust(attachmentFolder)
                        Err.Clear()
                        On Error GoTo PROC_ERR
                    End If

                    ' The extracted attachments go back in last because the merge rewrote the
                    ' file. An empty result from EmbedAttachmentsFromFolderToPdf leaves the sub
                    ' before the folder is deleted and before the summary message.
                    If My.Computer.FileSystem.DirectoryExists(tempAttachmentFolder) Then 'delete at the end after all changes
                        If mPDFMerger.EmbedAttachmentsFromFolderToPdf(tempAttachmentFolder, pdfParentFile, "", False) = "" Then Exit Sub
                        ' Error handling stays at Resume Next from here to the end of the method.
                        On Error Resume Next
                        mFileHandling.DeleteFolderRobust(tempAttachmentFolder)
                        Err.Clear()
                    End If

                    ' Counts only entries that were not blanked: three listed files with one
                    ' dropped or embedded report "2 documents".
                    Dim intTotalCustomDocuments As Integer = 0
                    For Each strFile In strAddPdfFiles
                        If strFile <> "" Then intTotalCustomDocuments = intTotalCustomDocuments + 1
                    Next
                    mMain.DisplayMessageInfo(intTotalCustomDocuments & " documents combined and saved to " & mFileHandling.fncGetFileName(pdfParentFile))
                Else
                    ' When the merge fails, the extracted attachments are no longer needed, so
                    ' their temp folder is removed.
                    If My.Computer.FileSystem.DirectoryExists(tempAttachmentFolder) Then
                        mFileHandling.DeleteFolderRobust(tempAttachmentFolder)
                    End If
                End If
            End If
        End If
        ' The form is closed whichever way the dialog ended; the early Exit Sub paths above never
        ' reach this line.
        oFrmMergePDF.Close()
        oFrmMergePDF = Nothing

PROC_EXIT:
        Exit Sub
PROC_ERR:
        Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.OpenMergePdfs")
    End Sub

    ''' <summary>
    ''' Converts the PDF to a Word file placed next to it, named by appending ".docx" to the full
    ''' name, so "a.pdf" becomes "a.pdf.docx".
    ''' </summary>
    Private Sub OpenSavePdfToDocx(ByVal strPdfFile As String)
        On Error GoTo PROC_ERR

        Call mLicense.subGetLicense(True)
        If mLicense.blnEval = False Then
            Exit Sub
        End If

        Dim strDocxFile As String = ""
        strDocxFile = strPdfFile & ".docx"
        ' Only success is reported here; a False result shows nothing.
        If mPdfConversion.SavePdfToDocx(strPdfFile, strDocxFile) Then
            DisplayMessageInfo("Pdf converted to Word document successfully in '" & mFileHandling.fncGetFileName(strDocxFile) & "'")
        End If

        Exit Sub
PROC_ERR:
        Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.OpenSavePdfToDocx")
    End Sub

    ''' <summary>
    ''' Shows the image extraction dialog only after the form has loaded the PDF. On success, the
    ''' message names the folder chosen in the form's FBD.
    ''' </summary>
    Private Sub OpenExtractImagesFromPdf(ByVal strPdfFile As String)

        On Error GoTo PROC_ERR

        Call mLicense.subGetLicense(True)
        If mLicense.blnEval = False Then
            Exit Sub
        End If

        Dim oFrmExtractImages As New frmExtractImages

        If oFrmExtractImages.OpenPdfFile(strPdfFile) Then
            If oFrmExtractImages.ShowDialog() = DialogResult.OK Then
                DisplayMessageInfo("Images extracted successfully in '" & oFrmExtractImages.FBD.SelectedPath & "'")
            End If
        End If
        oFrmExtractImages.Close()
        oFrmExtractImages = Nothing

        Exit Sub
PROC_ERR:
        Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.OpenExtractImagesFromPdf")
    End Sub

    ''' <summary>
    ''' Opens the PDF first and keeps it open while the watermark dialog runs, then applies the
    ''' chosen watermark and saves in place.
    ''' </summary>
    Private Sub OpenWatermarkPdf(ByVal strPdfFile As String)
        On Error GoTo PROC_ERR

        Call mLicense.subGetLicense(True)
        If mLicense.blnEval = False Then
            Exit Sub
        End If

        Dim strError As String = ""

        Dim strPdfPassword As String = ""
        Dim objPdfDoc As GemBox.Pdf.PdfDocument = Nothing
        If mPDF.TryPasswordProtectedPDF(objPdfDoc, strPdfFile, strPdfPassword, False) = False Then
            If strError <> "" Then
                mMain.DisplayMessageInfo(strError)
            End If
        Else

            ' Starts from a new cWatermark, or from the default template when that name is a key
            ' in the Watermarks list, so the dialog shows the default settings.
            Dim oFrmWatermark As New PeldeNor.PdfHelper.frmWatermark
            oFrmWatermark.TemplateNameToEdit = ""
            oFrmWatermark.blnSettingsMode = False               'Specify false for the settings mode when you want to show the Browse Button.
            Dim oCWatermark As New PeldeNor.PdfHelper.cWatermark
            If Trim(mGlobal.objGlobalSettings.DefaultTemplateWatermark) <> "" Then
                If mGlobal.objGlobalSettings.Watermarks.dicList.ContainsKey(mGlobal.objGlobalSettings.DefaultTemplateWatermark) Then
                    oCWatermark = mGlobal.objGlobalSettings.Watermarks.dicList(mGlobal.objGlobalSettings.DefaultTemplateWatermark)
                End If
            End If

            oFrmWatermark.PDFWatermark = oCWatermark
            If oFrmWatermark.ShowDialog() = DialogResult.OK Then
                oCWatermark = oFrmWatermark.PDFWatermark
                oFrmWatermark.Close()
                ' Only a watermark accepted by IsValidWatermark is applied and saved; otherwise
                ' the document is just closed below.
                If mMain.IsValidWatermark(oCWatermark) Then
                    mPDF.AddWatermarkToPdf(objPdfDoc, oCWatermark)
                    objPdfDoc.Save()
                    DisplayMessageInfo("The selected watermark is applied successfully to " & fncGetFileName(strPdfFile))
                End If
            End If
            oFrmWatermark = Nothing

            ' Covers both OK and Cancel, so the file is released either way.
            If Not objPdfDoc Is Nothing Then
                objPdfDoc.Close()
                objPdfDoc = Nothing
            End If
        End If
        Exit Sub
PROC_ERR:
        Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.OpenWatermarkPdf")
        If Not objPdfDoc Is Nothing Then objPdfDoc.Close()
    End Sub

    ''' <summary>
    ''' Asks for security settings first and opens the PDF only after OK, so cancelling never
    ''' touches the file.
    ''' </summary>
    Private Sub OpenProtectPdf(ByVal strPdfFile As String)

        On Error GoTo PROC_ERR
        Call mLicense.subGetLicense(True)
        If mLicense.blnEval = False Then
            Exit Sub
        End If

        'Get a copy of the data we can send back if changed  
        Dim objPdfDoc As GemBox.Pdf.PdfDocument = Nothing
        Dim oFrmSecurity As New PeldeNor.PdfHelper.frmSecurity
        oFrmSecurity.TemplateNameToEdit = ""
        oFrmSecurity.blnSettingsMode = False               'Specify false for the settings mode when you want to show the Browse Button.
        Dim oCSecurity As New PeldeNor.PdfHelper.cSecurity
        ' The default template name is trimmed before the lookup, so stray spaces in the setting
        ' still match a key in the list.
        If Trim(mGlobal.objGlobalSettings.DefaultTemplateSecurity) <> "" Then
            If mGlobal.objGlobalSettings.Securitys.dicList.ContainsKey(Trim(mGlobal.objGlobalSettings.DefaultTemplateSecurity)) Then
                oCSecurity = mGlobal.objGlobalSettings.Securitys.dicList(Trim(mGlobal.objGlobalSettings.DefaultTemplateSecurity))
            End If
        End If

        oFrmSecurity.PDFSecurity = oCSecurity
        If oFrmSecurity.ShowDialog() = DialogResult.OK Then
            oCSecurity = oFrmSecurity.PDFSecurity


            Dim strError As String = ""

            Dim strPdfPassword As String = ""
            objPdfDoc = Nothing
            ' If the file cannot be opened, the sub returns without closing the security form.
            If mPDF.TryPasswordProtectedPDF(objPdfDoc, strPdfFile, strPdfPassword, False) = False Then
                If strError <> "" Then
                    mInterProcess.subSendMessage(strError)
                End If
                Exit Sub
            End If

            oFrmSecurity.Close()

            ' The file is saved only when ApplyPasswordToPdf reports success; the document is
            ' closed either way.
            Dim blnIsProtected As Boolean = mPDF.ApplyPasswordToPdf(objPdfDoc, oCSecurity, True)
            If blnIsProtected Then
                objPdfDoc.Save()
                DisplayMessageInfo(mFileHandling.fncGetFileName(strPdfFile) & " is successfully Encrypted/Protected") 'create success message here
            End If
            objPdfDoc.Close()
            objPdfDoc = Nothing
        End If
        oFrmSecurity = Nothing
        Exit Sub
PROC_ERR:
        Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.OpenSignAndProtectPdf")
        If Not objPdfDoc Is Nothing Then objPdfDoc.Close()
    End Sub

    ''' <summary>
    ''' Sends the message to the automation app through mInterProcess when it is running; otherwise
    ''' it shows a message box.
    ''' </summary>
    Public Sub DisplayMessageInfo(ByVal strMsg As String)
        On Error GoTo PROC_ERR
        If IsPdfAutomationAppRunning Then
            mInterProcess.subSendMessage(strMsg)
        Else
            MsgBox(strMsg, MsgBoxStyle.Information)
        End If
        Exit Sub
PROC_ERR:
        Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.DisplayMessageInfo")
    End Sub

    ''' <summary>
    ''' Like DisplayMessageInfo, but with no message box fallback: when the automation app is not
    ''' running, the message is dropped.
    ''' </summary>
    Public Sub DisplayMessageInfoPopupOnly(ByVal strMsg As String)
        On Error GoTo PROC_ERR
        If IsPdfAutomationAppRunning Then
            mInterProcess.subSendMessage(strMsg)
        End If
        Exit Sub
PROC_ERR:
        Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.DisplayMessageInfoPopupOnly")
    End Sub
    ''' <summary>
    ''' Same flow as OpenProtectPdf: choose a Bates template in the dialog, then open the PDF, stamp
    ''' it, save and close it.
    ''' </summary>
    Private Sub OpenInsertBatesToPdf(ByVal strPdfFile As String)

        On Error GoTo PROC_ERR

        Call mLicense.subGetLicense(True)
        If mLicense.blnEval = False Then
            Exit Sub
        End If

        Dim objPdfDoc As GemBox.Pdf.PdfDocument = Nothing
        Dim oFrmBates As New PeldeNor.PdfHelper.frmBates
        oFrmBates.TemplateNameToEdit = ""
        oFrmBates.blnSettingsMode = False               'Specify false for the settings mode when you want to show the Browse Button.
        Dim oCBate As New PeldeNor.PdfHelper.cBate
        ' The trimmed default Bates template name picks the preset the dialog starts with; an
        ' unknown name leaves a new cBate.
        If Trim(mGlobal.objGlobalSettings.DefaultTemplateBates) <> "" Then
            If mGlobal.objGlobalSettings.Bates.dicList.ContainsKey(Trim(mGlobal.objGlobalSettings.DefaultTemplateBates)) Then
                oCBate = mGlobal.objGlobalSettings.Bates.dicList(Trim(mGlobal.objGlobalSettings.DefaultTemplateBates))
            End If
        End If

        oFrmBates.PDFBates = oCBate
        If oFrmBates.ShowDialog() = DialogResult.OK Then
            oCBate = oFrmBates.PDFBates


            Dim strError As String = ""

            Dim strPdfPassword As String = ""
            objPdfDoc = Nothing
            If mPDF.TryPasswordProtectedPDF(objPdfDoc, strPdfFile, strPdfPassword, False) = False Then
                If strError <> "" Then
                    mInterProcess.subSendMessage(strError)
                End If
            Else


                oFrmBates.Close()

                ' Save runs only when AddBatesToPdf reports that the stamp was added.
                Dim blnIsAdded As Boolean = mPDF.AddBatesToPdf(objPdfDoc, oCBate)
                If blnIsAdded Then
                    objPdfDoc.Save()
                    DisplayMessageInfo("Selected Bates stamp is successfully inserted into " & mFileHandling.fncGetFileName(strPdfFile)) 'create success message here
                End If
                objPdfDoc.Close()
                objPdfDoc = Nothing
            End If
        End If
        oFrmBates = Nothing
PROC_EXIT:
        Exit Sub
PROC_ERR:
        Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.OpenInsertBatesToPdf")
        If Not objPdfDoc Is Nothing Then objPdfDoc.Close()
    End Sub

    ''' <summary>
    ''' Adds page numbers at the location stored in objUISettings; the page number form only decides
    ''' whether they are added.
    ''' </summary>
    Private Sub OpenInsertPageNumberToPdf(ByVal strPdfFile As String)

        On Error GoTo PROC_ERR
        Call mLicense.subGetLicense(True)
        If mLicense.blnEval = False Then
            Exit Sub
        End If

        'Get a copy of the data we can send back if changed  
        Dim objPdfDoc As GemBox.Pdf.PdfDocument = Nothing
        Dim oFrmPageNumber As New frmPageNumber


        If oFrmPageNumber.ShowDialog() = DialogResult.OK Then
            ' -1 means no page numbers: when the checkbox is clear, the value stays -1 and the sub
            ' returns before the file is opened.
            Dim intPageNumberLoc As Integer = -1
            If oFrmPageNumber.chkAddPageNumber.Checked Then
                ' The location is read from objUISettings, not from a control on the form, so the
                ' form is expected to have stored it there before returning OK.
                intPageNumberLoc = objUISettings.InsertPageNumber_intPageNumberLocation
            End If
            If intPageNumberLoc = -1 Then
                Exit Sub
            End If

            Dim strError As String = ""

            Dim strPdfPassword As String = ""
            objPdfDoc = Nothing
            If mPDF.TryPasswordProtectedPDF(objPdfDoc, strPdfFile, strPdfPassword, False) = False Then
                If strError <> "" Then
                    mInterProcess.subSendMessage(strError)
                End If
            Else


                Dim blnIsAdded As Boolean = False

                blnIsAdded = mPDF.AddPageNumberToPdf(objPdfDoc, intPageNumberLoc)

                ' The form is closed only after the page numbers have been added, and only on the
                ' path where the file opened.
                oFrmPageNumber.Close()

                If blnIsAdded Then
                    objPdfDoc.Save()
                    DisplayMessageInfo("Page Number is successfully inserted into " & mFileHandling.fncGetFileName(strPdfFile)) 'create success message here
                End If
                objPdfDoc.Close()
                objPdfDoc = Nothing
            End If
        End If
        oFrmPageNumber = Nothing
        Exit Sub
PROC_ERR:
        Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.OpenInsertPageNumberToPdf")
        ' Releases the document if the error came after it was opened, for example during
        ' AddPageNumberToPdf or Save.
        If Not objPdfDoc Is Nothing Then objPdfDoc.Close()
    End Sub
End Module
