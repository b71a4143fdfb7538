''' <summary>
''' Runs the queue (objFilesCollection): each file is read by OCR in SelectedOcrLanguage and saved
''' into DestinationFolder under its own name as a PDF, Word or text file (OCRType). Cancel stops
''' after the file at work. The form closes with OK when the whole queue was done.
''' </summary>
Public Class fProgress

    Private Sub fProgress_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        pbProgress.Maximum = objFilesCollection.Count
        bwOCR.RunWorkerAsync()
    End Sub

    Private Sub bwOCR_DoWork(sender As Object, e As DoWorkEventArgs) Handles bwOCR.DoWork
        Dim intDone As Integer = 0
        For Each strFile As String In objFilesCollection.Values
            If bwOCR.CancellationPending Then
                e.Cancel = True
                Exit For
            End If
            bwOCR.ReportProgress(intDone, strFile)
            OcrFile(strFile)
            intDone += 1
        Next
    End Sub

    Private Sub OcrFile(ByVal strFile As String)
        On Error GoTo L0
        Dim opts As New OcrReadOptions
        opts.TesseractDataPath = fncClearEndSlash(GetAppFolderPath()) & "\ocr_data"
        opts.Languages.Add(GetLangCodeFromName(SelectedOcrLanguage))

        Dim strOutputFile As String = fncClearEndSlash(DestinationFolder) & "\" & GetFileNameWithoutExtension(strFile)
        strDestinationPdfaFile = strOutputFile & ".pdf"
        If OCRType <> eOCR.ePdf Then strDestinationPdfaFile = GetTempFile(GenerateRandomString(7) & ".pdf")

        Using document = OcrReader.Read(strFile, opts)
            document.Save(strDestinationPdfaFile)
        End Using

        If OCRType = eOCR.eWord Then
            SavePdfToDocx(strDestinationPdfaFile, strOutputFile & ".docx")
            DeleteFileIOWithoutConfirmation(strDestinationPdfaFile)
        ElseIf OCRType = eOCR.eText Then
            SavePdfToTxt(strDestinationPdfaFile, strOutputFile & ".txt", "")
            DeleteFileIOWithoutConfirmation(strDestinationPdfaFile)
        End If
        Exit Sub
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fProgress.OcrFile")
    End Sub

    Private Sub bwOCR_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles bwOCR.ProgressChanged
        pbProgress.Value = e.ProgressPercentage
        lblFile.Text = "OCR of " & fncGetFileName(e.UserState) & " (" & e.ProgressPercentage + 1 & " / " & pbProgress.Maximum & ")"
    End Sub

    Private Sub bwOCR_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bwOCR.RunWorkerCompleted
        Me.DialogResult = If(e.Cancelled, DialogResult.Cancel, DialogResult.OK)
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        cmdCancel.Enabled = False
        bwOCR.CancelAsync()
    End Sub
End Class
