''' <summary>
''' Merges the converted PDFs into one, embeds files into a PDF, and stamps and protects an output
''' PDF. Lists of files are separated by vbCrLf. A path ending in ".PASSWORD" names a PDF that may
''' need its open password; the file is the path without that marker.
''' </summary>
Public Module mPDFMerger

    ''' <summary>
    ''' Merges the PDFs of the list strPdfFiles into strOutputFile, each under a bookmark named by the
    ''' line of strSourceNames at its position. In append mode the existing PDF, listed first, is the
    ''' output; with intAppendOption 1 the merge goes to a new file beside it, whose path comes back in
    ''' strOutputFile. strPassword receives the password the first PDF opened with.
    ''' </summary>
    Public Function PerformPDFMerger(strPdfFiles As String, strSourceNames As String, ByRef strOutputFile As String, blnAppendMode As Boolean, intAppendOption As Integer, Optional ByRef strPassword As String = "") As Boolean
        If blnAppendMode And intAppendOption <> 0 Then strOutputFile = GetFileNamePathWithoutOverwriting(Replace(strOutputFile, CONST_PASSWORD_EXTENSION, ""))
        Return CombinePdfs(blnAppendMode, Split(strPdfFiles, vbCrLf), Split(strPdfFiles, vbCrLf), Split(strSourceNames, vbCrLf), strOutputFile, intAppendOption <> 0, "", strPassword, False)
    End Function

    ''' <summary>
    ''' Appends the pages of every existing file of strNewPdfFiles to a new document saved as
    ''' strOutputFile, with a bookmark per file named by strSourceNames (the file name where it has
    ''' no entry) when the settings add bookmarks. Empty or missing entries are skipped; a protected
    ''' PDF asks for its password. True when the output was written.
    ''' </summary>
    Public Function CombinePdfs(blnAppendMode As Boolean, strNewPdfFiles() As String, strSourceFiles() As String, strSourceNames() As String, ByRef strOutputFile As String, blnCreateNewFile As Boolean,
                                ByRef strAttachmentsFolder As String, ByRef strPassword As String, blnSkipDelete As Boolean) As Boolean
10:     On Error GoTo ErrorHandler
20:     Dim objMerged As New SelectPdf.PdfDocument
30:     Dim objSource As SelectPdf.PdfDocument = Nothing
40:     Dim strFile As String
50:     Dim strName As String
60:     Dim strSourcePassword As String
70:     Dim intFiles As Integer = 0

80:     For intIndex As Integer = 0 To strNewPdfFiles.Length - 1
90:         strFile = Replace(strNewPdfFiles(intIndex), CONST_PASSWORD_EXTENSION, "")
100:        strSourcePassword = ""
110:        If strFile <> "" AndAlso TryPasswordProtectedPDF_SelectPdf(objSource, strFile, strSourcePassword) Then
120:            If intFiles = 0 Then strPassword = strSourcePassword
130:            If objGlobalSettings.intAddBookmark <> 0 And objSource.Pages.Count > 0 Then
140:                strName = ""
150:                If intIndex < strSourceNames.Length Then strName = Trim(strSourceNames(intIndex))
160:                If strName = "" Then strName = GetPdfNameWithoutTMP(fncGetFileName(strFile))
170:                objMerged.AddBookmark(strName, New SelectPdf.PdfDestination(objSource.Pages(0), New System.Drawing.PointF(0, 0)))
180:            End If
190:            objMerged.Append(objSource)
200:            objSource.Close()
210:            intFiles += 1
220:        End If
230:    Next

240:    strOutputFile = Replace(strOutputFile, CONST_PASSWORD_EXTENSION, "")
250:    If intFiles > 0 Then objMerged.Save(strOutputFile)
260:    objMerged.Close()
270:    Return intFiles > 0
ErrorHandler:
280:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPDFMerger.CombinePdfs")
    End Function

    ''' <summary>
    ''' Embeds the existing files of strAttachments into strPdfFile, each named by the line of
    ''' strNames at its position (its file name where there is none, or with
    ''' blnSourceNameFromFileName) after strAttachmentPrefix, and described by strDescription.
    ''' Returns the PDF's path without the ".PASSWORD" marker, "" when it couldn't be opened.
    ''' </summary>
    Public Function EmbedAttachmentToExistingPdfFile(strPdfFile As String, strAttachments() As String, Optional strNames As String = "", Optional strDescription As String = "",
                                                     Optional ByRef correctPassword As String = "", Optional blnSourceNameFromFileName As Boolean = False, Optional strAttachmentPrefix As String = "") As String
10:     On Error GoTo ErrorHandler
20:     Dim objPortfolio As New SelectPdf.PdfPortfolioManager
30:     Dim objFile As SelectPdf.PdfPortfolioFile
40:     Dim arrNames() As String = Split(strNames, vbCrLf)

50:     strPdfFile = Replace(strPdfFile, CONST_PASSWORD_EXTENSION, "")
60:     If Not TryPasswordProtectedPDF_SelectPdf(objPortfolio, strPdfFile, correctPassword) Then Return ""

70:     For intIndex As Integer = 0 To strAttachments.Length - 1
80:         If strAttachments(intIndex) <> "" AndAlso My.Computer.FileSystem.FileExists(strAttachments(intIndex)) Then
90:             objFile = New SelectPdf.PdfPortfolioFile(strAttachments(intIndex))
100:            If Not blnSourceNameFromFileName And intIndex < arrNames.Length AndAlso Trim(arrNames(intIndex)) <> "" Then objFile.Name = Trim(arrNames(intIndex)) & GetExtensionNameFromFileName(strAttachments(intIndex))
110:            objFile.Name = strAttachmentPrefix & objFile.Name
120:            If strDescription <> "" Then objFile.Description = strDescription
130:            objPortfolio.Files.Add(objFile)
140:        End If
150:    Next

160:    objPortfolio.Save(strPdfFile)
170:    objPortfolio.Close()
180:    Return strPdfFile
ErrorHandler:
190:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPDFMerger.EmbedAttachmentToExistingPdfFile")
        Return ""
    End Function

    ''' <summary>
    ''' Embeds every file of the folder strFolder into strPdfFile.
    ''' </summary>
    Public Function EmbedAttachmentsFromFolderToPdf(strFolder As String, strPdfFile As String, Optional ByRef correctPassword As String = "", Optional blnSourceNameFromFileName As Boolean = False) As String
        Return EmbedAttachmentToExistingPdfFile(strPdfFile, Directory.GetFiles(strFolder), "", "", correctPassword, blnSourceNameFromFileName, "")
    End Function

    ''' <summary>
    ''' Stamps an output PDF in place and protects it: page numbers and the footer caption as the
    ''' settings ask (strFooterCaption replaces the caption of the settings), then the watermark,
    ''' Bates numbers and security template of objPDFParameters. SuccessPassword receives the
    ''' password the file opened with.
    ''' </summary>
    Public Sub AddPageNumberAndFooterCaption(strPdfFile As String, objPDFParameters As PDFparams, strFooterCaption As String, Optional ByRef SuccessPassword As String = "")
10:     On Error GoTo ErrorHandler
20:     Dim objDocument As SelectPdf.PdfDocument = Nothing
30:     Dim intPageNumberLocation As Integer = -1
40:     Dim blnChanged As Boolean = False

50:     If Not TryPasswordProtectedPDF_SelectPdf(objDocument, strPdfFile, SuccessPassword) Then Exit Sub

60:     If objGlobalSettings.intAddPageNumber <> 0 Then intPageNumberLocation = objGlobalSettings.intPageNumberLocation
70:     If strFooterCaption = "" And objGlobalSettings.intAddTitleCaption <> 0 Then strFooterCaption = objGlobalSettings.strTitleCaption
80:     If intPageNumberLocation <> -1 Or Trim(strFooterCaption) <> "" Then blnChanged = AddPageNumberSelectPdf(objDocument, intPageNumberLocation, strFooterCaption)

90:     With objPDFParameters.PDFWatermark
100:        If IsValidWatermark(objPDFParameters.PDFWatermark) Then
110:            If .WatermarkType = enWatermarkType.Image Then
120:                blnChanged = AddWatermarkImageSelectPdf(objDocument, .WatermarkImagePath, .watermarkFontOpacity) Or blnChanged
130:            Else
140:                blnChanged = AddWatermarkTextSelectPdf(objDocument, .watermarkText, .watermarkFontOpacity, .watermarkRotation) Or blnChanged
150:            End If
160:        End If
170:    End With

180:    If Trim(objPDFParameters.PDFBates.BatesTemplateName) <> "" Then blnChanged = AddBatesSelectPdf(objDocument, objPDFParameters.PDFBates) Or blnChanged

        ' The security template given for this output is applied whatever the per-action settings.
190:    If Not ApplyPasswordSelectPdf(objDocument, strPdfFile, objPDFParameters.PDFSecurity, SuccessPassword, True) Then
200:        If blnChanged Then objDocument.Save(strPdfFile)
210:    End If
220:    objDocument.Close()
230:    Exit Sub
ErrorHandler:
240:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mPDFMerger.AddPageNumberAndFooterCaption")
    End Sub

End Module
