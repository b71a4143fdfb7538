' Shows a PDF or image one page at a time in a scrollable, pannable preview and runs OCR on the
' whole source to produce a searchable PDF, a Word document or a text file. The caller sets
' SourceFile before the form loads. Load fills the language list from the ocr_data folder and
' starts a one-shot timer, whose tick opens the source and renders page 1. A multi-page TIFF is
' first converted to a temporary PDF, and its path in strTempTiffPdf then drives page rendering
' and is what the three save handlers pass to the OCR reader. Navigation keeps the current page
' number as text in picPage.Tag, and every displayed image goes through subAdjustImageInViewer for
' sizing and centring.
Imports System.IO
Imports GemBox.Pdf.Ocr
Imports PeldeNor.PdfHelper

Public Class frmOCR

    ''' <summary>
    ''' Path of the file to view and OCR; it must be assigned before Load, since the timer tick and
    ''' all save handlers read it.
    ''' </summary>
    Public SourceFile As String = ""
    ''' <summary>
    ''' Stays open after the tick so NavigateToPage can render any page on demand without reopening
    ''' the file; it stays Nothing when a single image is shown.
    ''' </summary>
    Private rasterizer_view_Page As SelectPdf.PdfRasterizer = Nothing
    ''' <summary>
    ''' Page count used to fill the page list, to build the counter text and as the upper bound in
    ''' NavigateToPage; it remains 0 when a single image is shown.
    ''' </summary>
    Private intTotalPdfPages As Integer = 0
    ''' <summary>
    ''' Path of the temporary PDF made from a multi-page TIFF, or empty. A non-empty value makes the
    ''' save handlers OCR this file instead of SourceFile and makes Closing delete it.
    ''' </summary>
    Private strTempTiffPdf As String = ""
    ''' <summary>
    ''' Mouse position in picPage coordinates, captured on MouseDown as the reference point for drag
    ''' panning.
    ''' </summary>
    Private m_PanStartPoint As New Point

    ''' <summary>
    ''' Runs once, from the timer started at the end of Load, so the file work happens outside the
    ''' Load event; the timer is switched off first so a slow load cannot cause a second tick.
    ''' </summary>
    Private Sub timer_load_Tick(sender As Object, e As EventArgs) Handles timer_load.Tick
        On Error GoTo ErrHandler

        timer_load.Enabled = False

        If mFileExtension.IsPdfFile(SourceFile) Then
            Dim objPdfDoc As GemBox.Pdf.PdfDocument = Nothing
            Dim strPassword As String = ""

            ' For a PDF, the GemBox document is opened only to count pages and is closed straight
            ' away, and rendering uses a separate SelectPdf rasterizer opened on the same file.
            ' The same strPassword variable is handed to both open calls.
            If mPDF.TryPasswordProtectedPDF(objPdfDoc, Me.SourceFile, strPassword, True) Then

                intTotalPdfPages = objPdfDoc.Pages.Count

                objPdfDoc.Close()
                objPdfDoc = Nothing

                ' The combo gets one item per page, 1 to n in order, so SelectedIndex + 1 is the
                ' page number in cboPages2_SelectedIndexChanged.
                cboPages2.Items.Clear()
                For x = 1 To intTotalPdfPages
                    With cboPages2
                        .Items.Add(x)
                    End With
                Next

                rasterizer_view_Page = New SelectPdf.PdfRasterizer

                ' If the rasterizer cannot open the file, the sub ends here, leaving picPage
                ' hidden and no page drawn.
                If mSelectPdf.TryPasswordProtectedPDF_SelectPdf(rasterizer_view_Page, Me.SourceFile, strPassword, "") = False Then
                    Exit Sub
                End If

                NavigateToPage(1)

            End If
        Else
            ' For non-PDF input, a multi-page TIFF is converted to a temporary PDF with a random
            ' seven-character name in the temp folder, so it can be browsed and OCR'd like a PDF.
            ' Me.intTotalPdfPages is passed to the conversion and then used as the page count.
            If mTIFF.IsTIFFMultiPage(Me.SourceFile, 0) Then

                Me.strTempTiffPdf = fncClearEndSlash(fncGetTempPath()) & "\" & GenerateRandomString(7) & ".pdf"

                If mPdfConversion.ConvertMultipageTifftoPdf(Me.SourceFile, Me.strTempTiffPdf, -2, -2, "", Me.intTotalPdfPages) Then
                    If My.Computer.FileSystem.FileExists(Me.strTempTiffPdf) Then

                        cboPages2.Items.Clear()
                        For x = 1 To Me.intTotalPdfPages
                            With cboPages2
                                .Items.Add(x)
                            End With
                        Next

                        rasterizer_view_Page = New SelectPdf.PdfRasterizer
                        ' The temporary PDF is opened with an empty password.
                        If mSelectPdf.TryPasswordProtectedPDF_SelectPdf(rasterizer_view_Page, Me.strTempTiffPdf, "", "") = False Then
                            Exit Sub
                        End If
                        NavigateToPage(1)

                    End If
                Else
                    ' When conversion fails, the path is cleared so the save handlers fall back to
                    ' SourceFile, and control jumps into the single-image branch.
                    Me.strTempTiffPdf = ""
                    GoTo ShowImage
                End If
            Else
' A single image has no pages to step through, so the navigation strip is hidden and the file is
' loaded directly into the picture box.
ShowImage:
                tbNvaigation.Visible = False
                Me.picPage.Image = System.Drawing.Image.FromFile(SourceFile)
                subAdjustImageInViewer()
            End If
        End If
        ' Reached on every path that does not exit early, including a PDF whose password check
        ' failed; in that case the box shows whatever image it already held.
        Me.picPage.Visible = True

        Exit Sub
ErrHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmOCR.timer_load_Tick")
    End Sub


    ''' <summary>
    ''' Builds the language list from the Tesseract data files found in ocr_data beside the
    ''' application assembly, then starts the deferred loading timer.
    ''' </summary>
    Private Sub frmOCR_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error GoTo ErrHandler

        Dim strOCRDataFolder As String = fncClearEndSlash(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetAssembly(My.Application.GetType).Location)) & "\ocr_data"

        If My.Computer.FileSystem.DirectoryExists(strOCRDataFolder) Then
            Dim sFiles() As String = (IO.Directory.GetFiles(strOCRDataFolder, "*.traineddata", SearchOption.TopDirectoryOnly))
            For Each sFile In sFiles
                ' Each file name without its extension is taken as a language code and shown by
                ' name, so eng.traineddata becomes "English". Codes not listed in
                ' GetLangNameFromCode are also shown as "English".
                cboLangs.Items.Add(GetLangNameFromCode(mFileHandling.GetFileNameWithoutExtension(mFileHandling.fncGetFileName(sFile))))
            Next
        End If

        ' If no English data file was found, no item matches and the selection stays empty. The
        ' save handlers then pass Nothing to GetLangCodeFromName, which falls through to "eng".
        cboLangs.SelectedItem = "English"

        timer_load.Enabled = True

        Exit Sub
ErrHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmOCR.frmOCR_Load")
    End Sub

    ''' <summary>
    ''' Renders a single page at 96 dpi into picPage. Out-of-range numbers, such as 0 from Previous
    ''' on page 1 or n + 1 from Next on the last page, return before anything changes.
    ''' </summary>
    Private Sub NavigateToPage(ByVal intPageNumber As Integer)
        On Error GoTo ErrHandler

        If intPageNumber <= 0 Then Exit Sub
        If intPageNumber > intTotalPdfPages Then Exit Sub

        Dim fromPageNo As Integer = intPageNumber
        Dim toPageNo As Integer = intPageNumber

        ' The Tag is written before rendering because updatePageCounter and the Previous and Next
        ' buttons read the current page from it; on page 3 of 5, Next calls NavigateToPage(4).
        Me.picPage.Tag = CStr(fromPageNo)
        Call updatePageCounter()

        Dim images As System.Drawing.Image() = Nothing

        ' The start and end page are equal, so one page is rendered, and its image is taken as
        ' element 0.
        rasterizer_view_Page.StartPageNumber = fromPageNo
        rasterizer_view_Page.EndPageNumber = toPageNo
        rasterizer_view_Page.Resolution = 96
        rasterizer_view_Page.ImagesFormat = PDF_PAGE_FORMAT
        rasterizer_view_Page.ColorSpace = SelectPdf.PdfRasterizerColorSpace.Rgb
        images = rasterizer_view_Page.ConvertToImages()
        ' The previous bitmap is disposed only after the new one is assigned, so the picture box
        ' never holds a disposed image.
        Dim oldImage As System.Drawing.Image = Me.picPage.Image
        Me.picPage.Image = images(0)
        If oldImage IsNot Nothing Then oldImage.Dispose()
        images = Nothing
        Me.picPage.Focus()


        ' Resizes and recentres the new page according to the original size check box.
        subAdjustImageInViewer()

        Exit Sub
ErrHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmViewer.NavigateToPage")
    End Sub

    ''' <summary>
    ''' Maps a display name from cboLangs to the Tesseract code that OcrReadOptions needs. The
    ''' parameter is Object because it receives SelectedItem directly; Nothing or any unlisted name
    ''' yields "eng".
    ''' </summary>
    Public Function GetLangCodeFromName(strLangName As Object) As String
        On Error GoTo ErrHandler

        Dim strCode As String = ""

        Select Case strLangName
            Case "Afrikaans"
                strCode = "afr"
            Case "Albanian"
                strCode = "sqi"
            Case "Amharic"
                strCode = "amh"
            Case "Arabic"
                strCode = "ara"
            Case "Armenian"
                strCode = "hye"
            Case "Assamese"
                strCode = "asm"
            Case "Azerbaijani"
                strCode = "aze"
            Case "Azerbaijani - Cyrilic"
                strCode = "aze_cyrl"
            Case "Basque"
                strCode = "eus"
            Case "Belarusian"
                strCode = "bel"
            Case "Bengali"
                strCode = "ben"
            Case "Bosnian"
                strCode = "bos"
            Case "Breton"
                strCode = "bre"
            Case "Bulgarian"
                strCode = "bul"
            Case "Burmese"
                strCode = "mya"
            ' Two display names share one code here. The reverse mapping returns "Catalan;
            ' Valencian", so that is the form shown in the combo; Pashto works the same way.
            Case "Catalan", "Catalan; Valencian"
                strCode = "cat"
            Case "Cebuano"
                strCode = "ceb"
            Case "Central Khmer"
                strCode = "khm"
            Case "Cherokee"
                strCode = "chr"
            Case "Chinese - Simplified"
                strCode = "chi_sim"
            Case "Chinese - Traditional"
                strCode = "chi_tra"
            Case "Corsican"
                strCode = "cos"
            Case "Croatian"
                strCode = "hrv"
            Case "Czech"
                strCode = "ces"
            Case "Danish"
                strCode = "dan"
            Case "Dutch"
                strCode = "nld"
            Case "Dzongkha"
                strCode = "dzo"
            Case "English"
                strCode = "eng"
            Case "Esperanto"
                strCode = "epo"
            Case "Estonian"
                strCode = "est"
            Case "Faroese"
                strCode = "fao"
            Case "Filipino (old - Tagalog)"
                strCode = "fil"
            Case "Finnish"
                strCode = "fin"
            Case "French"
                strCode = "fra"
            Case "Galician"
                strCode = "glg"
            Case "Georgian"
                strCode = "kat"
            Case "Georgian - Old"
                strCode = "kat_old"
            Case "German"
                strCode = "deu"
            Case "German - Fraktur"
                strCode = "frk"
            Case "Greek, Modern (1453-)"
                strCode = "ell"
            Case "Greek, Ancient (to 1453)"
                strCode = "grc"
            Case "Gujarati"
                strCode = "guj"
            Case "Haitian"
                strCode = "hat"
            Case "Hebrew"
                strCode = "heb"
            Case "Hindi"
                strCode = "hin"
            Case "Hungarian"
                strCode = "hun"
            Case "Icelandic"
                strCode = "isl"
            Case "Indonesian"
                strCode = "ind"
            Case "Inuktitut"
                strCode = "iku"
            Case "Irish"
                strCode = "gle"
            Case "Italian"
                strCode = "ita"
            Case "Italian - Old"
                strCode = "ita_old"
            Case "Japanese"
                strCode = "jpn"
            Case "Javanese"
                strCode = "jav"
            Case "Kannada"
                strCode = "kan"
            Case "Kazakh"
                strCode = "kaz"
            Case "Kirghiz"
                strCode = "kir"
            Case "Korean"
                strCode = "kor"
            Case "Korean (vertical)"
                strCode = "kor_vert"
            Case "Kurmanji (Kurdish - Latin Script)"
                strCode = "kmr"
            Case "Lao"
                strCode = "lao"
            Case "Latin"
                strCode = "lat"
            Case "Latvian"
                strCode = "lav"
            Case "Lithuanian"
                strCode = "lit"
            Case "Luxembourgish"
                strCode = "ltz"
            Case "Macedonian"
                strCode = "mkd"
            Case "Malay"
                strCode = "msa"
            Case "Malayalam"
                strCode = "mal"
            Case "Maltese"
                strCode = "mlt"
            Case "Maori"
                strCode = "mri"
            Case "Marathi"
                strCode = "mar"
            Case "English, Middle (1100-1500)"
                strCode = "enm"
            Case "French, Middle (ca.1400-1600)"
                strCode = "frm"
            Case "Mongolian"
                strCode = "mon"
            Case "Nepali"
                strCode = "nep"
            Case "Norwegian"
                strCode = "nor"
            Case "Occitan (post 1500)"
                strCode = "oci"
            Case "Oriya"
                strCode = "ori"
            Case "Pashto", "Pushto; Pashto"
                strCode = "pus"
            Case "Persian"
                strCode = "fas"
            Case "Polish"
                strCode = "pol"
            Case "Portuguese"
                strCode = "por"
            Case "Punjabi"
                strCode = "pan"
            Case "Quechua"
                strCode = "que"
            Case "Romanian"
                strCode = "ron"
            Case "Russian"
                strCode = "rus"
            Case "Sanskrit"
                strCode = "san"
            Case "Scottish Gaelic"
                strCode = "gla"
            Case "Serbian"
                strCode = "srp"
            Case "Serbian - Latin"
                strCode = "srp_latn"
            Case "Sindhi"
                strCode = "snd"
            Case "Sinhala"
                strCode = "sin"
            Case "Slovak"
                strCode = "slk"
            Case "Slovenian"
                strCode = "slv"
            Case "Spanish"
                strCode = "spa"
            Case "Spanish - Old"
                strCode = "spa_old"
            Case "Sundanese"
                strCode = "sun"
            Case "Swahili"
                strCode = "swa"
            Case "Swedish"
                strCode = "swe"
            Case "Syriac"
                strCode = "syr"
            Case "Tajik"
                strCode = "tgk"
            Case "Tamil"
                strCode = "tam"
            Case "Tatar"
                strCode = "tat"
            Case "Telugu"
                strCode = "tel"
            Case "Thai"
                strCode = "tha"
            Case "Tibetan"
                strCode = "bod"
            Case "Tigrinya"
                strCode = "tir"
            Case "Tonga"
                strCode = "ton"
            Case "Turkish"
                strCode = "tur"
            Case "Uighur"
                strCode = "uig"
            Case "Ukrainian"
                strCode = "ukr"
            Case "Urdu"
                strCode = "urd"
            Case "Uzbek"
                strCode = "uzb"
            Case "Uzbek - Cyrilic"
                strCode = "uzb_cyrl"
            Case "Vietnamese"
                strCode = "vie"
            Case "Welsh"
                strCode = "cym"
            Case "Western Frisian"
                strCode = "fry"
            Case "Yiddish"
                strCode = "yid"
            Case "Yoruba"
                strCode = "yor"
            Case Else
                strCode = "eng"
        End Select

        Return strCode
ErrHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmOCR.GetLangCodeFromName")
    End Function

    ''' <summary>
    ''' Reverse of GetLangCodeFromName, used to turn data file names into combo entries. Each name
    ''' returned here must match a Case in GetLangCodeFromName exactly, or the chosen language
    ''' reaches OCR as "eng". Unknown codes return "English".
    ''' </summary>
    Public Function GetLangNameFromCode(strCode As String) As String
        On Error GoTo ErrHandler

        Dim strName As String = ""

        Select Case strCode
            Case "eng"
                strName = "English"
            Case "afr"
                strName = "Afrikaans"
            Case "sqi"
                strName = "Albanian"
            Case "amh"
                strName = "Amharic"
            Case "ara"
                strName = "Arabic"
            Case "hye"
                strName = "Armenian"
            Case "asm"
                strName = "Assamese"
            Case "aze"
                strName = "Azerbaijani"
            Case "aze_cyrl"
                strName = "Azerbaijani - Cyrilic"
            Case "eus"
                strName = "Basque"
            Case "bel"
                strName = "Belarusian"
            Case "ben"
                strName = "Bengali"
            Case "bos"
                strName = "Bosnian"
            Case "bre"
                strName = "Breton"
            Case "bul"
                strName = "Bulgarian"
            Case "mya"
                strName = "Burmese"
            Case "cat"
                strName = "Catalan; Valencian"
            Case "ceb"
                strName = "Cebuano"
            Case "khm"
                strName = "Central Khmer"
            Case "chr"
                strName = "Cherokee"
            Case "chi_sim"
                strName = "Chinese - Simplified"
            Case "chi_tra"
                strName = "Chinese - Traditional"
            Case "cos"
                strName = "Corsican"
            Case "hrv"
                strName = "Croatian"
            Case "ces"
                strName = "Czech"
            Case "dan"
                strName = "Danish"
            Case "nld"
                strName = "Dutch"
            Case "dzo"
                strName = "Dzongkha"
            Case "epo"
                strName = "Esperanto"
            Case "est"
                strName = "Estonian"
            Case "fao"
                strName = "Faroese"
            Case "fil"
                strName = "Filipino (old - Tagalog)"
            Case "fin"
                strName = "Finnish"
            Case "fra"
                strName = "French"
            Case "glg"
                strName = "Galician"
            Case "kat"
                strName = "Georgian"
            Case "kat_old"
                strName = "Georgian - Old"
            Case "deu"
                strName = "German"
            Case "frk"
                strName = "German - Fraktur"
            Case "ell"
                strName = "Greek, Modern (1453-)"
            Case "grc"
                strName = "Greek, Ancient (to 1453)"
            Case "guj"
                strName = "Gujarati"
            Case "hat"
                strName = "Haitian"
            Case "heb"
                strName = "Hebrew"
            Case "hin"
                strName = "Hindi"
            Case "hun"
                strName = "Hungarian"
            Case "isl"
                strName = "Icelandic"
            Case "ind"
                strName = "Indonesian"
            Case "iku"
                strName = "Inuktitut"
            Case "gle"
                strName = "Irish"
            Case "ita"
                strName = "Italian"
            Case "ita_old"
                strName = "Italian - Old"
            Case "jpn"
                strName = "Japanese"
            Case "jav"
                strName = "Javanese"
            Case "kan"
                strName = "Kannada"
            Case "kaz"
                strName = "Kazakh"
            Case "kir"
                strName = "Kirghiz"
            Case "kor"
                strName = "Korean"
            Case "kor_vert"
                strName = "Korean (vertical)"
            Case "kmr"
                strName = "Kurmanji (Kurdish - Latin Script)"
            Case "lao"
                strName = "Lao"
            Case "lat"
                strName = "Latin"
            Case "lav"
                strName = "Latvian"
            Case "lit"
                strName = "Lithuanian"
            Case "ltz"
                strName = "Luxembourgish"
            Case "mkd"
                strName = "Macedonian"
            Case "msa"
                strName = "Malay"
            Case "mal"
                strName = "Malayalam"
            Case "mlt"
                strName = "Maltese"
            Case "mri"
                strName = "Maori"
            Case "mar"
                strName = "Marathi"
            Case "enm"
                strName = "English, Middle (1100-1500)"
            Case "frm"
                strName = "French, Middle (ca.1400-1600)"
            Case "mon"
                strName = "Mongolian"
            Case "nep"
                strName = "Nepali"
            Case "nor"
                strName = "Norwegian"
            Case "oci"
                strName = "Occitan (post 1500)"
            Case "ori"
                strName = "Oriya"
            Case "pus"
                strName = "Pushto; Pashto"
            Case "fas"
                strName = "Persian"
            Case "pol"
                strName = "Polish"
            Case "por"
                strName = "Portuguese"
            Case "pan"
                strName = "Punjabi"
            Case "que"
                strName = "Quechua"
            Case "ron"
                strName = "Romanian"
            Case "rus"
                strName = "Russian"
            Case "san"
                strName = "Sanskrit"
            Case "gla"
                strName = "Scottish Gaelic"
            Case "srp"
                strName = "Serbian"
            Case "srp_latn"
                strName = "Serbian - Latin"
            Case "snd"
                strName = "Sindhi"
            Case "sin"
                strName = "Sinhala"
            Case "slk"
                strName = "Slovak"
            Case "slv"
                strName = "Slovenian"
            Case "spa"
                strName = "Spanish"
            Case "spa_old"
                strName = "Spanish - Old"
            Case "sun"
                strName = "Sundanese"
            Case "swa"
                strName = "Swahili"
            Case "swe"
                strName = "Swedish"
            Case "syr"
                strName = "Syriac"
            Case "tgk"
                strName = "Tajik"
            Case "tam"
                strName = "Tamil"
            Case "tat"
                strName = "Tatar"
            Case "tel"
                strName = "Telugu"
            Case "tha"
                strName = "Thai"
            Case "bod"
                strName = "Tibetan"
            Case "tir"
                strName = "Tigrinya"
            Case "ton"
                strName = "Tonga"
            Case "tur"
                strName = "Turkish"
            Case "uig"
                strName = "Uighur"
            Case "ukr"
                strName = "Ukrainian"
            Case "urd"
                strName = "Urdu"
            Case "uzb"
                strName = "Uzbek"
            Case "uzb_cyrl"
                strName = "Uzbek - Cyrilic"
            Case "vie"
                strName = "Vietnamese"
            Case "cym"
                strName = "Welsh"
            Case "fry"
                strName = "Western Frisian"
            Case "yid"
                strName = "Yiddish"
            Case "yor"
                strName = "Yoruba"
            Case Else
                strName = "English"
        End Select

        Return strName
ErrHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmOCR.GetLangNameFromCode")
    End Function

    ''' <summary>
    ''' Saves the OCR result as Word. The source is OCR'd into a temporary searchable PDF, that PDF
    ''' is converted to .docx, and the temporary file is then removed.
    ''' </summary>
    Private Sub cmdSaveAsWord_Click(sender As Object, e As EventArgs) Handles cmdSaveAsWord.Click
        On Error GoTo ErrHandler

        Dim strTempPdf As String = ""
        Dim strDocxFile As String = ""
        Dim blnGoAhead As Boolean = True

        ' The suggested name is the source name plus ".ocr.docx", placed in the source's folder.
        SFD.FileName = mFileHandling.GetFileNameWithoutExtension(Me.SourceFile) & ".ocr.docx"
        SFD.Filter = "Word Document (*.docx)|*.docx"
        SFD.InitialDirectory = mFileHandling.fncGetFolderPath(Me.SourceFile)

        If SFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If SFD.FileName <> "" Then
                strDocxFile = mFileHandling.EnsureFileExtension(SFD.FileName, ".docx")
            Else
                blnGoAhead = False
            End If
        Else
            blnGoAhead = False
        End If

        ' Cancelling the dialog, or confirming an empty name, ends here before any control is
        ' disabled.
        If blnGoAhead = False Then Exit Sub

        ' Controls are locked from this point, so every exit path below, including the error
        ' handler, has to unlock them again.
        Call OCR_in_Process(True)


        Dim opt As New OcrReadOptions
        ' Tesseract reads its language data from the ocr_data folder under the application path,
        ' and only one language, the combo selection, is added.
        opt.TesseractDataPath = fncClearEndSlash(GetAppFolderPath()) & "\ocr_data"

        Dim strSelectedLangCode As String = ""

        strSelectedLangCode = GetLangCodeFromName(Me.cboLangs.SelectedItem)

        opt.Languages.Add(strSelectedLangCode)

        Dim strOcrFile As String = ""

        ' A converted multi-page TIFF is read from its temporary PDF; any other source goes to the
        ' reader as it is.
        If Me.strTempTiffPdf <> "" Then
            strOcrFile = Me.strTempTiffPdf
        Else
            strOcrFile = Me.SourceFile
        End If


        Using doc = GemBox.Pdf.Ocr.OcrReader.Read(strOcrFile, opt)
            ' The temporary name is chosen inside the Using block so the document is saved before
            ' it is disposed.
            strTempPdf = fncClearEndSlash(fncGetTempPath()) & "\" & GenerateRandomString(7) & ".pdf"
            doc.Save(strTempPdf)
        End Using

        If My.Computer.FileSystem.FileExists(strTempPdf) Then
            If mPdfConversion.SavePdfToDocx(strTempPdf, strDocxFile) Then
                DisplayMessageInfoPopupOnly("OCR Of '" & mFileHandling.fncGetFileName(Me.SourceFile) & "' to Word document successful and saved as '" & mFileHandling.fncGetFileName(strDocxFile) & "'")
            End If

            ' From here on, errors are ignored. A failed deletion of the temporary PDF therefore
            ' does not reach the error handler, and the controls are still unlocked below.
            On Error Resume Next
            Call mFileHandling.DeleteFileIOWithoutConfirmation(strTempPdf)
            Err.Clear()
        End If

        Call OCR_in_Process(False)

        Exit Sub
ErrHandler:
        ' Unlocks the controls before reporting, so a failed OCR leaves the form usable.
        Call OCR_in_Process(False)
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmOCR.OcrToWord")
    End Sub

    ''' <summary>
    ''' Toggles the busy state. True disables the language list, the PDF and Word buttons and Exit,
    ''' and shows the warning label; False reverses each one. blnFlag has no declared type, so it is
    ''' an Object and Not is evaluated at run time.
    ''' </summary>
    Private Sub OCR_in_Process(blnFlag)
        Me.cboLangs.Enabled = Not blnFlag
        Me.cmdSaveAsPdf.Enabled = Not blnFlag
        Me.cmdSaveAsWord.Enabled = Not blnFlag
        Me.cmdExit.Enabled = Not blnFlag
        Me.lblWarning.Visible = blnFlag
    End Sub
    ''' <summary>
    ''' Saves the OCR result directly as a searchable PDF at the chosen path, with no temporary
    ''' file.
    ''' </summary>
    Private Sub cmdSaveAsPdf_Click(sender As Object, e As EventArgs) Handles cmdSaveAsPdf.Click
        On Error GoTo ErrHandler

        Dim strSaveAsFileName As String = ""
        Dim blnGoAhead As Boolean = True

        SFD.FileName = mFileHandling.GetFileNameWithoutExtension(Me.SourceFile) & ".ocr.pdf"
        SFD.Filter = "PDF Document (*.pdf)|*.pdf"
        SFD.InitialDirectory = mFileHandling.fncGetFolderPath(Me.SourceFile)

        If SFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If SFD.FileName <> "" Then
                strSaveAsFileName = mFileHandling.EnsurePDFExtension(SFD.FileName)
            Else
                blnGoAhead = False
            End If
        Else
            blnGoAhead = False
        End If

        If blnGoAhead = False Then Exit Sub

        Call OCR_in_Process(True)

        Dim opt As New GemBox.Pdf.Ocr.OcrReadOptions
        opt.TesseractDataPath = fncClearEndSlash(GetAppFolderPath()) & "\ocr_data"

        Dim strSelectedLangCode As String = ""

        strSelectedLangCode = GetLangCodeFromName(Me.cboLangs.SelectedItem)

        opt.Languages.Add(strSelectedLangCode)

        Dim strOcrFile As String = ""


        If Me.strTempTiffPdf <> "" Then
            strOcrFile = Me.strTempTiffPdf
        Else
            strOcrFile = Me.SourceFile
        End If

        Using doc = GemBox.Pdf.Ocr.OcrReader.Read(strOcrFile, opt)
            doc.Save(strSaveAsFileName)
        End Using

        ' Controls are unlocked before the result is checked, and the success message appears only
        ' if the output file exists afterwards.
        Call OCR_in_Process(False)

        If My.Computer.FileSystem.FileExists(strSaveAsFileName) Then
            DisplayMessageInfoPopupOnly("OCR of '" & mFileHandling.fncGetFileName(Me.SourceFile) & "' to PDF document successful and saved as '" & mFileHandling.fncGetFileName(strSaveAsFileName) & "'")
        End If

        Exit Sub
ErrHandler:
        Call OCR_in_Process(False)
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmOCR.OcrToPdf")
    End Sub

    ''' <summary>
    ''' Saves the recognised text as .txt by the same route as the Word export. The source is OCR'd
    ''' into a temporary PDF, converted with SavePdfToTxt, and the temporary file is then deleted.
    ''' </summary>
    Private Sub cmdSaveAsTxt_Click(sender As Object, e As EventArgs) Handles cmdSaveAsTxt.Click
        On Error GoTo ErrHandler

        Dim strTempPdf As String = ""
        Dim strSaveAsTextFile As String = ""
        Dim blnGoAhead As Boolean = True

        SFD.FileName = mFileHandling.GetFileNameWithoutExtension(Me.SourceFile) & ".ocr.txt"
        SFD.Filter = "TXT Document (*.txt)|*.txt"
        SFD.InitialDirectory = mFileHandling.fncGetFolderPath(Me.SourceFile)

        If SFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If SFD.FileName <> "" Then
                strSaveAsTextFile = mFileHandling.EnsureFileExtension(SFD.FileName, ".txt")
            Else
                blnGoAhead = False
            End If
        Else
            blnGoAhead = False
        End If

        If blnGoAhead = False Then Exit Sub

        Call OCR_in_Process(True)

        Dim opt As New OcrReadOptions
        opt.TesseractDataPath = fncClearEndSlash(GetAppFolderPath()) & "\ocr_data"

        Dim strSelectedLangCode As String = ""

        strSelectedLangCode = GetLangCodeFromName(Me.cboLangs.SelectedItem)

        opt.Languages.Add(strSelectedLangCode)

        Dim strOcrFile As String = ""

        If Me.strTempTiffPdf <> "" Then
            strOcrFile = Me.strTempTiffPdf
        Else
            strOcrFile = Me.SourceFile
        End If

        Using doc = GemBox.Pdf.Ocr.OcrReader.Read(strOcrFile, opt)
            ' As in the Word export, the temporary PDF gets a random seven-character name in the
            ' temp folder and is saved before the OCR document is disposed.
            strTempPdf = fncClearEndSlash(fncGetTempPath()) & "\" & GenerateRandomString(7) & ".pdf"
            doc.Save(strTempPdf)
        End Using

        If My.Computer.FileSystem.FileExists(strTempPdf) Then
            If mPdfConversion.SavePdfToTxt(strTempPdf, strSaveAsTextFile, "") Then
                DisplayMessageInfoPopupOnly("OCR Of '" & mFileHandling.fncGetFileName(Me.SourceFile) & "' to TXT document successful and saved as '" & mFileHandling.fncGetFileName(strSaveAsTextFile) & "'")
            End If

            ' Errors are ignored from here, as in the Word export, so a deletion failure does not
            ' reach the handler.
            On Error Resume Next
            Call mFileHandling.DeleteFileIOWithoutConfirmation(strTempPdf)
            Err.Clear()
        End If

        Call OCR_in_Process(False)

        Exit Sub
ErrHandler:
        Call OCR_in_Process(False)
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmOCR.OcrToPdf")
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub

    Private Sub lblHomePage_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblHomePage.LinkClicked
        mUrl.OcrUrl()
    End Sub

    ''' <summary>
    ''' Records where the drag started; MouseMove measures each offset from this point.
    ''' </summary>
    Private Sub picPage_MouseDown(sender As Object, e As MouseEventArgs) Handles picPage.MouseDown
        On Error GoTo ErrHandler

        m_PanStartPoint = New Point(e.X, e.Y)
        Exit Sub
ErrHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmViewPage.pb1_MouseDown")

    End Sub

    ''' <summary>
    ''' Pans the view while the left button is held. AutoScrollPosition reads back as negative
    ''' offsets but is set with positive ones, which is why the current value is subtracted. For
    ''' example, with a start of (100, 50), the mouse now at (80, 40) and the scroll read as (-30,
    ''' 0): DeltaX = 20, DeltaY = 10, and the new position is (50, 10).
    ''' </summary>
    Private Sub picPage_MouseMove(sender As Object, e As MouseEventArgs) Handles picPage.MouseMove
        On Error GoTo ErrHandler
        Dim DeltaX, DeltaY As Integer

        If e.Button = Windows.Forms.MouseButtons.Left Then
            DeltaX = m_PanStartPoint.X - e.X
            DeltaY = m_PanStartPoint.Y - e.Y
            Me.panelMain.AutoScrollPosition = New Point((DeltaX - Me.panelMain.AutoScrollPosition.X), (DeltaY - Me.panelMain.AutoScrollPosition.Y))
        End If

        Exit Sub
ErrHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmViewPage.pb1_MouseMove")

    End Sub

    ''' <summary>
    ''' On each axis, centres picPage in panelMain when the picture is smaller than the panel, or
    ''' pins it to the edge when it is not. For example, a panel 800 wide and an image 600 wide give
    ''' Left = 100; with a 601-wide image, 199 / 2 = 99.5 is rounded to even when stored as Integer,
    ''' giving 100.
    ''' </summary>
    Private Sub AdjustDisplayPDFs()
        On Error GoTo ErrHandler

        picPage.Cursor = Cursors.Hand

        ' The scroll position is reset first so Left and Top are measured from the unscrolled
        ' origin rather than from the current visible corner.
        panelMain.HorizontalScroll.Value = 0
        panelMain.VerticalScroll.Value = 0

        If Me.picPage.Width >= panelMain.Width Then
            Me.picPage.Left = 0
        Else
            Me.picPage.Left = (Me.panelMain.Width - Me.picPage.Width) / 2
        End If

        If Me.picPage.Height >= panelMain.Height Then
            Me.picPage.Top = 0
        Else
            Me.picPage.Top = (Me.panelMain.Height - Me.picPage.Height) / 2
        End If

        panelMain.Invalidate()

        Exit Sub
ErrHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmViewPage.AdjustDisplayPDFs")
    End Sub

    Private Sub chkOriginalSize_CheckedChanged(sender As Object, e As EventArgs) Handles chkOriginalSize.CheckedChanged
        Call subAdjustImageInViewer()
    End Sub

    ''' <summary>
    ''' When unchecked, the image is fitted inside the panel less 10 pixels in each dimension and
    ''' stretched to that size. When checked, the box takes the image's own size. Either way, the
    ''' result is then centred.
    ''' </summary>
    Private Sub subAdjustImageInViewer()
        On Error GoTo ErrHandler

        If chkOriginalSize.Checked = False Then
            Dim CanvasWidth As Integer
            Dim CanvasHeight As Integer
            ' GetThumbailSize is given the image and the available height and width, and the last
            ' two arguments receive the canvas width and height.
            mBestFitImage.GetThumbailSize(Me.picPage.Image, Me.panelMain.Height - 10, Me.panelMain.Width - 10, CanvasWidth, CanvasHeight)
            Me.picPage.Width = CanvasWidth
            Me.picPage.Height = CanvasHeight
            Me.picPage.SizeMode = PictureBoxSizeMode.StretchImage
        Else
            Me.picPage.SizeMode = PictureBoxSizeMode.AutoSize
        End If

        Call AdjustDisplayPDFs()

        Exit Sub
ErrHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmViewPage.chkOriginalSize_CheckedChanged")
    End Sub

    Private Sub cmdFirst2_Click(sender As Object, e As EventArgs) Handles cmdFirst2.Click
        On Error GoTo ErrHandler

        NavigateToPage(1)

        Exit Sub
ErrHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmViewer.cmdFirst_Click")
    End Sub

    ''' <summary>
    ''' Steps back from the page held in picPage.Tag; on page 1 this asks for page 0, which
    ''' NavigateToPage ignores.
    ''' </summary>
    Private Sub cmdPrevious2_Click(sender As Object, e As EventArgs) Handles cmdPrevious2.Click
        On Error GoTo ErrHandler

        NavigateToPage(CInt(Me.picPage.Tag) - 1)

        Exit Sub
ErrHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmViewer.cmdPrevious_Click")
    End Sub

    ''' <summary>
    ''' Steps forward from the page in picPage.Tag; on the last page the request is for n + 1, which
    ''' NavigateToPage ignores.
    ''' </summary>
    Private Sub cmdNext2_Click(sender As Object, e As EventArgs) Handles cmdNext2.Click
        On Error GoTo ErrHandler

        NavigateToPage(CInt(Me.picPage.Tag) + 1)

        Exit Sub
ErrHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmViewer.cmdNext_Click")
    End Sub

    ''' <summary>
    ''' Goes to the last page. With a single image, intTotalPdfPages is 0, so NavigateToPage rejects
    ''' the request.
    ''' </summary>
    Private Sub cmdLast2_Click(sender As Object, e As EventArgs) Handles cmdLast2.Click
        On Error GoTo ErrHandler

        NavigateToPage(intTotalPdfPages)

        Exit Sub
ErrHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmViewer.cmdLast_Click")
    End Sub

    ''' <summary>
    ''' Shows the current page as "current / total" in the combo text, for example "3 / 5", and
    ''' refreshes which navigation buttons are enabled.
    ''' </summary>
    Private Sub updatePageCounter()
        On Error GoTo ErrHandler
        Dim intCounter As Integer = 0

        intCounter = CInt(Me.picPage.Tag)

        Me.cboPages2.Text = CStr(intCounter) & " / " & CStr(intTotalPdfPages)

        UpdateNavigationButtons(intCounter)

        Exit Sub
ErrHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmViewer.updatePageCounter")
    End Sub

    ''' <summary>
    ''' All four buttons are enabled first, and then the ones that cannot move are disabled: First
    ''' and Previous on page 1, Next and Last on the last page. With a single page the first test
    ''' wins, but the strip is hidden in that case anyway.
    ''' </summary>
    Private Sub UpdateNavigationButtons(intPageNumber As Integer)
        On Error GoTo ErrHandler

        Me.cmdFirst2.Enabled = True
        Me.cmdPrevious2.Enabled = True
        Me.cmdLast2.Enabled = True
        Me.cmdNext2.Enabled = True

        If intPageNumber = 1 Then
            Me.cmdFirst2.Enabled = False
            Me.cmdPrevious2.Enabled = False
        ElseIf intPageNumber = intTotalPdfPages Then
            Me.cmdLast2.Enabled = False
            Me.cmdNext2.Enabled = False
        End If

        If intTotalPdfPages <= 1 Then
            tbNvaigation.Visible = False
        End If

        Exit Sub
ErrHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmViewer.UpdateNavigationButtons")
    End Sub

    ''' <summary>
    ''' Combo items are the numbers 1 to n in order, so index 0 is page 1.
    ''' </summary>
    Private Sub cboPages2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboPages2.SelectedIndexChanged
        On Error GoTo ErrHandler

        NavigateToPage(Me.cboPages2.SelectedIndex + 1)

        Exit Sub
ErrHandler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmViewer.cboPages2_SelectedIndexChanged")
    End Sub

    ''' <summary>
    ''' Filtering of typed keys is left to AllowOnlyNumericInTextBox, which receives the typed
    ''' character.
    ''' </summary>
    Private Sub cboPages2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cboPages2.KeyPress
        mFileHandling.AllowOnlyNumericInTextBox(e.KeyChar)
    End Sub

    ''' <summary>
    ''' Deletes the temporary PDF made from a converted TIFF. Errors are ignored so a locked or
    ''' missing file never blocks closing.
    ''' </summary>
    Private Sub frmOCR_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        On Error Resume Next

        If Me.strTempTiffPdf <> "" Then
            mFileHandling.DeleteFileIOWithoutConfirmation(Me.strTempTiffPdf)
        End If

        Err.Clear()
    End Sub

End Class
