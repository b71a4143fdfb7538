' Sets up PDF conversion runs and reports which post-processing options are configured, all
' through shared module-level state such as PDFParameters, objGlobalSettings, blnZipFile and
' fProgress. AutoPDF and QuickCombinePDF copy the default watermark, security and Bates templates
' into PDFParameters. They then work out output paths, using automation settings in AutoPDF and a
' save dialog in QuickCombinePDF, and finally show frmProgress modally. PDFParameters and the file
' list must therefore be filled before frmProgress is created. The Is...Applied predicates inspect
' the same shared parameters, and ProcessPasswordAction post-processes a single output file.
Imports System.IO
Imports PeldeNor.PdfHelper

Partial Public Module mMain

#Region "Main Code  "

  ''' <summary>
  ''' Chooses the about form from iAppType. If iAppType matches none of the three values, nothing is
  ''' shown and the sub returns quietly.
  ''' </summary>
  Public Sub ShowAboutForm()

    On Error GoTo Err_Handler

    If iAppType = AppType.Converter Then

      Dim f As New frmAboutConverter()
      f.ShowDialog()
      ' From here on, errors are ignored instead of reaching Err_Handler. A failure while closing
      ' a dialog that ShowDialog has already closed is therefore dropped, and Err.Clear resets the
      ' error state.
      On Error Resume Next
      f.Close()
      f = Nothing
      Err.Clear()


    ElseIf iAppType = AppType.Editor Then

      Dim f As New frmAboutEditor()
      f.ShowDialog()
      On Error Resume Next
      f.Close()
      f = Nothing
      Err.Clear()

    ElseIf iAppType = AppType.Studio Then

      Dim f As New frmAboutStudio()
      f.ShowDialog()
      On Error Resume Next
      f.Close()
      f = Nothing
      Err.Clear()

    End If

    Exit Sub
Err_Handler:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.ShowAboutForm")
  End Sub


  ''' <summary>
  ''' Prepares an automation run from the settings stored for the first queued file's source folder,
  ''' then shows the progress form. If the list is empty or no automation entry matches, no output
  ''' path is set, but blnContinue is still set and the progress form still opens.
  ''' </summary>
  Public Sub AutoPDF()

    On Error GoTo Err_Handler

    Dim FirstFile As String = ""
    Dim DefaultOutputFile As String = ""

    Dim FileExtension As String = ""
    Dim FileNameWithoutExtension As String = ""

    Dim FirstFileCreationDate As Date

    Dim objFileInfo As cFileInfo = Nothing

    Dim OutputFolder As String = ""
    Dim strFirstSourceFileDoc As String = ""

    Dim ExportMode As enPDFExportMode

    Dim objAutomation As cAutomation
    Dim key As String = ""


    ' Each template lookup only overwrites the PDFParameters value when the name is non-blank and
    ' exists in its dicList. An unknown name leaves the previous watermark, security or Bates
    ' setting in place.
    If Trim(objGlobalSettings.DefaultTemplateWatermark) <> "" Then

      If objGlobalSettings.Watermarks.dicList.ContainsKey(objGlobalSettings.DefaultTemplateWatermark) Then
        ' Default selected watermark 
        PDFParameters.PDFWatermark = objGlobalSettings.Watermarks.dicList.Item(objGlobalSettings.DefaultTemplateWatermark)
      End If

    End If

    If Trim(objGlobalSettings.DefaultTemplateSecurity) <> "" Then
      ' Default selected permissions/password

      If objGlobalSettings.Securitys.dicList.ContainsKey(objGlobalSettings.DefaultTemplateSecurity) Then
        PDFParameters.PDFSecurity = objGlobalSettings.Securitys.dicList.Item(objGlobalSettings.DefaultTemplateSecurity)
      End If

    End If

    If Trim(objGlobalSettings.DefaultTemplateBates) <> "" Then

      ' Default selected Bates stamping

      If objGlobalSettings.Bates.dicList.ContainsKey(objGlobalSettings.DefaultTemplateBates) Then
        PDFParameters.PDFBates = objGlobalSettings.Bates.dicList.Item(objGlobalSettings.DefaultTemplateBates)
      End If

    End If

    ' Only the first entry of dicFiles is consulted: its SourceFolder selects the automation
    ' entry, and its name and creation date drive the naming.
    If PDFParameters.dicFiles.Count > 0 Then

      FirstFile = PDFParameters.dicFiles.First.Key
      objFileInfo = PDFParameters.dicFiles(FirstFile)

      If objFileInfo IsNot Nothing Then

        strFirstSourceFileDoc = objFileInfo.SourceFolder

        If objGlobalSettings.objAutomationList.dicList.ContainsKey(strFirstSourceFileDoc) Then '  if we have automation settings.
          objAutomation = objGlobalSettings.objAutomationList.dicList(strFirstSourceFileDoc)

          If objAutomation IsNot Nothing Then
            FileNameWithoutExtension = GetFileNameWithoutExtension(FirstFile)
            FileExtension = GetExtensionNameWithoutDotFromFileName(FirstFile)
            ' The creation time is read from disk, so FirstFile must be an existing path. Naming
            ' schemes 2 and 4 use it.
            FirstFileCreationDate = My.Computer.FileSystem.GetFileInfo(FirstFile).CreationTime

            ' DefaultOutputFile is always empty on entry here, so zip and multipage-TIFF runs
            ' start from the source file path itself.
            If blnZipFile Then ' if we choose the zip file option from the PDF file list
              ' the output format is in the zip file name directory

              If DefaultOutputFile = "" Then
                DefaultOutputFile = FirstFile
              End If

              ' intZIPChoice 1 gives MergeAll and 2 gives Portfolio. Any other value, including 0,
              ' falls through to IndividualPDF.
              If objGlobalSettings.intZIPChoice = 1 Then
                ExportMode = enPDFExportMode.MergeAll
              ElseIf objGlobalSettings.intZIPChoice = 2 Then
                ExportMode = enPDFExportMode.Portfolio

              Else
                ExportMode = enPDFExportMode.IndividualPDF

              End If

              InitializeSingleZipConversionProcessAuto(DefaultOutputFile, OutputFolder, ExportMode, objAutomation)
              PDFParameters.ZipFileName = FirstFile

            ElseIf blnMultiPagesTiffFileGlobal Then ' If single tif multipage Tiff option

              If DefaultOutputFile = "" Then
                DefaultOutputFile = FirstFile
              End If

              InitializeSingleTIFFConversionProcessAuto(DefaultOutputFile, OutputFolder, objAutomation)

            Else ' If we select the Single Document Option From PDF files list 

              PDFParameters.PDFExportMode = enPDFExportMode.IndividualPDF

              ' Worked example with OutputFolder "C:\Out" and first file "report.docx": scheme 0
              ' gives "C:\Out\report", scheme 1 gives "C:\Out\report.docx", and scheme 4 gives
              ' "C:\Out\" plus the creation date formatted with DateFormatToUse plus "_report". A
              ' scheme outside 0–5 leaves DefaultOutputFile empty before GetFinalPdfOutputFile.
              Select Case objGlobalSettings.intNamingScheme
                Case 0 ' We keep the original name
                  DefaultOutputFile = fncClearEndSlash(objAutomation.OutputFolder) & "\" & FileNameWithoutExtension

                Case 1 ' we keep the original name + file extension type
                  DefaultOutputFile = fncClearEndSlash(objAutomation.OutputFolder) & "\" & FileNameWithoutExtension & "." & FileExtension

                Case 2 ' We add the file creation date to the original name of the file
                  DefaultOutputFile = fncClearEndSlash(objAutomation.OutputFolder) & "\" & FileNameWithoutExtension & "_" & FirstFileCreationDate.ToString(objGlobalSettings.DateFormatToUse)

                Case 3 ' We add the current date to the original name of the file (Date when the automation is launched by the user)
                  DefaultOutputFile = fncClearEndSlash(objAutomation.OutputFolder) & "\" & FileNameWithoutExtension & "_" & Now.ToString(objGlobalSettings.DateFormatToUse)

                Case 4 ' We change the original name with the file creation  date
                  DefaultOutputFile = fncClearEndSlash(objAutomation.OutputFolder) & "\" & FirstFileCreationDate.ToString(objGlobalSettings.DateFormatToUse) & "_" & FileNameWithoutExtension

                Case 5 ' We change the original name with the current date
                  DefaultOutputFile = fncClearEndSlash(objAutomation.OutputFolder) & "\" & Now.ToString(objGlobalSettings.DateFormatToUse) & "_" & FileNameWithoutExtension

              End Select


              ' We check if the file already exists, if it is the case, We check the file replacement settings 

              DefaultOutputFile = GetFinalPdfOutputFile(DefaultOutputFile)

              ' Only the first file's cFileInfo receives this output path.
              objFileInfo.OutputFile = DefaultOutputFile

              OutputFolder = fncGetFolderPath(DefaultOutputFile)

            End If

          End If

        End If


      End If
    End If

    PDFParameters.blnContinue = True

    ' VB's And evaluates all three operands. The folder path is handed over only for zip runs with
    ' intZipFileToPDFOpenFolder non-zero and a non-empty OutputFolder.
    If OutputFolder <> "" And blnZipFile And objGlobalSettings.intZipFileToPDFOpenFolder <> 0 Then

      PDFParameters.OutputFolderPath = OutputFolder

    End If


    fProgress = New frmProgress
    ' ShowDialog blocks until the progress form closes, so the check below runs only after
    ' processing ends.
    fProgress.ShowDialog()


    ' A non-empty ProcessedPDFFiles after the dialog closes triggers RenameToPDFAfterCancellation.
    If ProcessedPDFFiles <> "" Then
      RenameToPDFAfterCancellation()
    End If

    Exit Sub
Err_Handler:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.AutoPDF")

  End Sub

  ''' <summary>
  ''' Merges the queued files into one user-chosen PDF. The templates are applied only after the
  ''' user confirms the save dialog, and cancelling skips the progress form entirely.
  ''' </summary>
  Private Sub QuickCombinePDF()

    On Error GoTo Err_Handler

    Dim MergeFileOutput As String = ""
    Dim DefaultOutputFolder As String = ""
    Dim SourceFileWithoutExtension As String = ""
    Dim DocumentPath As String = ""
    Dim objFileInfo As cFileInfo
    Dim blnContinue As Boolean = True
    Dim FirstFileKey As String = ""

    ' With no queued files, the method returns before any dialog is shown.
    If PDFParameters.dicFiles.Count = 0 Then
      Exit Sub
    End If


    Dim dialogue As New System.Windows.Forms.SaveFileDialog()
    dialogue.Filter = "PDF files (*.pdf)|*.pdf"

    FirstFileKey = PDFParameters.dicFiles.First.Key

    ' The suggested name is the zip's base name in zip mode, the root folder name in folder-only
    ' mode, and "MergedDocuments.pdf" otherwise.
    If blnZipFile Then
      dialogue.FileName = GetFileNameWithoutExtension(FirstFileKey)


    Else
      If blnFolderModeOnly Then
        dialogue.FileName = strRootFolderName
      Else
        dialogue.FileName = "MergedDocuments.pdf"
      End If

    End If

    Dim DefaultSaveDialogFolder As String = ""

    ' The dialog falls back to My Documents when no previous combine directory was saved.
    DefaultSaveDialogFolder = objGlobalSettings.GetLastCombineAllDialogDirectory
    If DefaultSaveDialogFolder = "" Then
      dialogue.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
    Else
      dialogue.InitialDirectory = DefaultSaveDialogFolder
    End If

    If dialogue.ShowDialog = DialogResult.OK Then

      If Trim(objGlobalSettings.DefaultTemplateWatermark) <> "" Then

        If objGlobalSettings.Watermarks.dicList.ContainsKey(objGlobalSettings.DefaultTemplateWatermark) Then
          ' Default selected watermark 
          PDFParameters.PDFWatermark = objGlobalSettings.Watermarks.dicList.Item(objGlobalSettings.DefaultTemplateWatermark)
        End If

      End If


      If Trim(objGlobalSettings.DefaultTemplateSecurity) <> "" Then
        ' Default selected permissions/password

        If objGlobalSettings.Securitys.dicList.ContainsKey(objGlobalSettings.DefaultTemplateSecurity) Then
          PDFParameters.PDFSecurity = objGlobalSettings.Securitys.dicList.Item(objGlobalSettings.DefaultTemplateSecurity)
        End If

      End If

      ' 39-01
      If Trim(objGlobalSettings.DefaultTemplateBates) <> "" Then
        ' Default selected Bates stamping

        If objGlobalSettings.Bates.dicList.ContainsKey(objGlobalSettings.DefaultTemplateBates) Then
          PDFParameters.PDFBates = objGlobalSettings.Bates.dicList.Item(objGlobalSettings.DefaultTemplateBates)
        End If

      End If

      MergeFileOutput = dialogue.FileName
      DefaultOutputFolder = fncGetFolderPath(MergeFileOutput)
      SourceFileWithoutExtension = GetFileNameWithoutExtension(MergeFileOutput)

      ' ParentPDFPath is built from the name the user typed, passed through EnsureOnePDFFileName
      ' with 0. It is set before GetFinalPdfOutputFile adjusts MergeFileOutput, so the two paths
      ' can differ.
      PDFParameters.ParentPDFPath = fncClearEndSlash(DefaultOutputFolder) & "\" & EnsureOnePDFFileName(SourceFileWithoutExtension, 0)

      MergeFileOutput = GetFinalPdfOutputFile(MergeFileOutput)

      ' The chosen folder is stored so the next combine dialog opens there.
      objGlobalSettings.SaveLastCombineAllDialogDirectory(DefaultOutputFolder)

      ' For a single zip, the queue is replaced by the zip's extracted contents, and each
      ' extracted file gets its own temporary PDF output.
      If blnSingleFileMode And blnZipFile Then

        Dim ZipFileToProcess As String = ""
        Dim TempUnzipPDFSubFolder As String
        Dim TempPdfFileName As String
        Dim CurrentFileOutput As String
        Dim objFileInfo2 As cFileInfo

        Dim objDirectoryInfo As DirectoryInfo
        Dim TempRootPDFSubFolder As String
        Dim objFile As FileInfo
        Dim SourceFile As String

        ZipFileToProcess = PDFParameters.dicFiles.First.Key

        ' The zip's own entry is removed first, so only the extracted files are processed
        ' afterwards.
        PDFParameters.dicFiles.Clear()

        GetFileNameWithoutExtension(ZipFileToProcess)

        fncGetFolderPath(ZipFileToProcess)

        TempRootPDFSubFolder = fncClearEndSlash(GetWindowsTempEpoSubFolder)

        ' The archive is unpacked into a subfolder of the Windows temp area.
        mMsgEml.ExtractZipFile3(ZipFileToProcess, TempRootPDFSubFolder, PDFParameters.PDFExportMode, False, enPDFExportMode.None, "")

        If My.Computer.FileSystem.DirectoryExists(TempRootPDFSubFolder) Then
          objDirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(TempRootPDFSubFolder)

          If objDirectoryInfo IsNot Nothing Then
            ' GetFiles lists only top-level files, so anything extracted into subfolders is not
            ' queued. Every entry gets the zip's folder as SourceFolder, and duplicate paths are
            ' skipped.
            For Each objFile In objDirectoryInfo.GetFiles()
              SourceFile = objFile.FullName

              objFileInfo2 = New cFileInfo
              objFileInfo2.SourceFile = SourceFile
              objFileInfo2.SourceFolder = fncClearEndSlash(fncGetFolderPath(ZipFileToProcess))
              objFileInfo2.OutputFile = MergeFileOutput

              If Not PDFParameters.dicFiles.ContainsKey(objFileInfo2.SourceFile) Then
                PDFParameters.dicFiles.Add(objFileInfo2.SourceFile, objFileInfo2)
              End If

            Next
          End If
          objDirectoryInfo = Nothing
        End If

        If PDFParameters.dicFiles.Count > 0 Then
          TempPdfFileName = GetTempPDFSubFolder(TempRootPDFSubFolder)

          For Each SourceFile In PDFParameters.dicFiles.Keys

            ' Each extracted file gets a temporary output named with its extension, e.g. "a.docx"
            ' becomes "<temp>\a.docx.pdf.tmp", so a.docx and a.txt keep apart; the merged result
            ' goes to MergeFileOutput set above.
            CurrentFileOutput = fncClearEndSlash(TempPdfFileName) & "\" & fncGetFileName(SourceFile) & ".pdf.tmp"

            ' This overwrites the MergeFileOutput assigned during the scan with the per-file
            ' temporary path.
            objFileInfo = PDFParameters.dicFiles(SourceFile)

            If objFileInfo IsNot Nothing Then
              objFileInfo.OutputFile = CurrentFileOutput
            End If
          Next
        End If

      End If

    Else
      ' A cancelled dialog stops the progress form from opening.
      blnContinue = False

    End If

    dialogue = Nothing

    If blnContinue Then

      fProgress = New frmProgress()
      fProgress.ShowDialog()

    End If

    Exit Sub
Err_Handler:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.QuickCombinePDF")

  End Sub

  ''' <summary>
  ''' Closes and releases the progress form. Under Resume Next, a Nothing or already-closed
  ''' fProgress only raises an error that is then cleared, so Err_Handler is never reached.
  ''' </summary>
  Public Sub subEndProcess()

    On Error Resume Next
    fProgress.Close()

    fProgress = Nothing

    Err.Clear()

    Exit Sub
Err_Handler:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.FreeUpResources")

  End Sub

  ''' <summary>
  ''' Returns True when the open password or the permissions password is both enabled and non-empty.
  ''' Otherwise it keeps the default False, and it also returns False after the handler runs on an
  ''' error.
  ''' </summary>
  Public Function IsPasswordApplied() As Boolean

    On Error GoTo Err_Handler

    If PDFParameters.PDFSecurity.blnOpenPassword Then
      If PDFParameters.PDFSecurity.strOpenPassword <> "" Then
        IsPasswordApplied = True
        GoTo Ext_Function
      End If
    End If

    ' This check is reached only if the open-password check did not already jump to Ext_Function.
    If PDFParameters.PDFSecurity.blnPermissionsPassword Then
      If PDFParameters.PDFSecurity.strPermissionsPassword <> "" Then
        IsPasswordApplied = True
      Else
      End If

    End If

Ext_Function:

    Exit Function
Err_Handler:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.IsPasswordApplied")

  End Function

  ''' <summary>
  ''' Reports whether the global watermark would produce output. An image watermark needs a path,
  ''' and a text watermark needs its lines, joined with newlines and trimmed, to be non-empty.
  ''' </summary>
  Public Function IsWatermarkApplied() As Boolean

    On Error GoTo Err_Handler

    If PDFParameters.PDFWatermark.WatermarkType = enWatermarkType.Image Then
      If PDFParameters.PDFWatermark.WatermarkImagePath <> "" Then
        IsWatermarkApplied = True
        GoTo Ext_Function
      End If

    End If

    If PDFParameters.PDFWatermark.WatermarkType = enWatermarkType.Text Then
      If PDFParameters.PDFWatermark.watermarkText IsNot Nothing Then

        Dim strtextValue As String = ""

        strtextValue = Trim(String.Join(vbNewLine, PDFParameters.PDFWatermark.watermarkText))

        If strtextValue <> "" Then
          IsWatermarkApplied = True
          GoTo Ext_Function
        End If

      End If

    End If

Ext_Function:

    Exit Function
Err_Handler:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.IsWatermarkApplied")

  End Function

  ''' <summary>
  ''' Applies the same test as IsWatermarkApplied, but to the watermark passed in rather than to
  ''' PDFParameters.
  ''' </summary>
  Public Function IsValidWatermark(PDFWatermark As cWatermark) As Boolean

    On Error GoTo Err_Handler

    If PDFWatermark.WatermarkType = enWatermarkType.Image Then

      If PDFWatermark.WatermarkImagePath <> "" Then
        IsValidWatermark = True
        GoTo Ext_Function

      End If


    End If

    If PDFWatermark.WatermarkType = enWatermarkType.Text Then

      If PDFWatermark.watermarkText IsNot Nothing Then

        Dim strtextValue As String = ""

        strtextValue = Trim(String.Join(vbNewLine, PDFWatermark.watermarkText))


        If strtextValue <> "" Then
          IsValidWatermark = True
          GoTo Ext_Function
        End If


      End If
    End If

Ext_Function:

    Exit Function
Err_Handler:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.IsValidWatermark")

  End Function

  ' 39-01
  Public Function IsBatesApplied() As Boolean

    On Error GoTo Err_Handler

    ' A template name made only of spaces counts as no Bates stamping.
    If Trim(PDFParameters.PDFBates.BatesTemplateName) <> "" Then

      IsBatesApplied = True

    End If


    Exit Function
Err_Handler:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.IsBatesApplied")

  End Function

  ''' <summary>
  ''' Removes every ".PASSWORD" occurrence from the path, stamps page numbers and the footer
  ''' caption, and then renames the temporary output. For example, "C:\Out\a.pdf.tmp.PASSWORD"
  ''' becomes "C:\Out\a.pdf.tmp". SuccessPassword is passed ByRef into
  ''' AddPageNumberAndFooterCaption. A missing file, or an error, makes the function return Nothing.
  ''' </summary>
  Public Function ProcessPasswordAction(strOutputPDFFile As String, Optional blnDeleteTempFile As Boolean = True, Optional ByRef SuccessPassword As String = "") As String

    On Error GoTo Err_Handler

    Dim strFinalFile As String = ""

    strOutputPDFFile = Replace(strOutputPDFFile, ".PASSWORD", "")

    If Not My.Computer.FileSystem.FileExists(strOutputPDFFile) Then
      Exit Function
    End If

    AddPageNumberAndFooterCaption(strOutputPDFFile, PDFParameters, "", SuccessPassword)

    strFinalFile = RenameOutputTmpToPdf(strOutputPDFFile)

    ' If the renamed file is not on disk, the stripped input path is returned instead.
    If Not My.Computer.FileSystem.FileExists(strFinalFile) Then
      strFinalFile = strOutputPDFFile
    End If

    Return strFinalFile

Err_Handler:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.ProcessPasswordAction")

  End Function

  ''' <summary>
  ''' Signing counts as applied only when intAddSignature is non-zero and both the signature path
  ''' and the password are non-blank after trimming.
  ''' </summary>
  Public Function IsSignatureApplied() As Boolean

    On Error GoTo Err_Handler

    Dim blnSignatureApplied As Boolean = False

    If objGlobalSettings.intAddSignature <> 0 Then
      If Trim(objGlobalSettings.strSignaturePath) <> "" And Trim(objGlobalSettings.strSignaturePassword) <> "" Then
        blnSignatureApplied = True
      End If
    End If

    Return blnSignatureApplied

Err_Handler:
    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileToPDFMain.IsSignatureApplied")

  End Function

#End Region

End Module
