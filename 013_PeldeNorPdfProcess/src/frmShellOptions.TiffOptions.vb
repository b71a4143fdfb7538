' Splits a multi-page TIFF into page images and fills the shared file dictionary with a plan that
' has one PDF per page. It also keeps the option panels laid out as destination radio buttons
' change and copies security settings from a dialog. InitializeSingleTIFFConversionProcess first
' clears mSettings.PDFParameters.dicFiles. It then splits the TIFF into a temp working folder and
' adds one entry per page file. The checked TIFF option decides the export mode, each entry's
' OutputFile, ParentPDFPath and the folder handed back through the ByRef argument. The caller must
' read mSettings.PDFParameters after a True result, because that shared state is the plan the
' conversion follows.
Imports PeldeNor.PdfHelper.mTIFF
Imports PeldeNor.PdfHelper
Imports System.Windows.Forms

Partial Public Class frmShellOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the continue flag as the function's String result, so the caller receives its text
    ''' form. The flag is false when a folder or save dialog is cancelled or any runtime error
    ''' occurs, and in both cases the temp working folder is deleted first.
    ''' </summary>
    Private Function InitializeSingleTIFFConversionProcess(strTiffFile As String, ByRef strOutputFolder As String) As String
        ' Any runtime error jumps to ErrorHandler, which logs the error, removes the working
        ' folder and returns False.
        On Error GoTo ErrorHandler

        Dim strSourceFile As String = ""
        Dim strOutputFile As String = ""
        Dim strSubFolderPath As String = ""
        Dim strOneFileName As String = ""
        Dim objSingleFileInfo As mSettings.cFileInfo

        ' Only the two dialog-cancel paths set this to False; every other path leaves it True.
        Dim blnContinueProcess As Boolean = True   ' Flag to confirm if we need to proceed with the process

        Dim intExistingFiles As Integer = 0
        Dim strSpecificFolder As String = ""
        Dim dirInfo As IO.DirectoryInfo = Nothing
        Dim fleInfo As IO.FileInfo = Nothing


        Dim strWorkingFolder As String = ""
        Dim strOutputFolderPDFPath As String = ""

        ' dicFiles lives in a shared module, so entries from an earlier run must be cleared or
        ' they would be converted again alongside this TIFF.
        mSettings.PDFParameters.dicFiles.Clear()

        'Get the destination folder
        strOneFileName = mFileHandling.GetFileNameWithoutExtension(strTiffFile)
        ' The TIFF's own folder is the destination for the same-folder options.
        strSpecificFolder = mFileHandling.fncGetFolderPath(strTiffFile)

        'Create the temp folder
        strWorkingFolder = fncClearEndSlash(mFileHandling.GetWindowsTempEpoSubFolder)

        'Split the multi tiff into images in the temp folder'
        mTIFF.SplitMultiTIFF(strTiffFile, strWorkingFolder)

        ' Get a list of files if any
        If My.Computer.FileSystem.DirectoryExists(strWorkingFolder) Then
            ' Get a list of all existing files
            dirInfo = My.Computer.FileSystem.GetDirectoryInfo(strWorkingFolder)
            ' Entries are only added when the working folder exists and can be listed; otherwise
            ' the dictionary stays empty and no option branch runs.
            If Not dirInfo Is Nothing Then
                ' Store image path'
                For Each fleInfo In dirInfo.GetFiles.OrderBy(Function(f) f.Name)
                    strSourceFile = fleInfo.FullName
                    objSingleFileInfo = New mSettings.cFileInfo
                    objSingleFileInfo.SourceFile = strSourceFile
                    ' SourceFolder records the original TIFF's folder, not the temp folder that
                    ' actually holds the page image.
                    objSingleFileInfo.SourceFolder = fncClearEndSlash(mFileHandling.fncGetFolderPath(strTiffFile))
                    ' The guard keeps Dictionary.Add from throwing if the same full path is seen
                    ' twice.
                    If mSettings.PDFParameters.dicFiles.ContainsKey(objSingleFileInfo.SourceFile) = False Then
                        ' If not then add the key and information to the dictionary
                        mSettings.PDFParameters.dicFiles.Add(objSingleFileInfo.SourceFile, objSingleFileInfo)
                    End If
                Next
            End If
            dirInfo = Nothing
        End If

        'Get the number of existing files
        intExistingFiles = mSettings.PDFParameters.dicFiles.Count

        ' With zero page files no branch runs, the flag stays True, strOutputFolder keeps whatever
        ' the caller passed, and the working folder is not deleted.
        If intExistingFiles > 0 Then
            'Has at least 1 file'
            If optMultipleSeparatePDFSameFolderTIFF.Checked = True Then
                'Separate PDFs - Same Folder
                mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.IndividualPDF
                ' Each page gets a ".pdf.tmp" target next to the TIFF. For example, page file
                ' "p001.tif" from a TIFF in "D:\Scans" maps to "D:\Scans\p001.pdf.tmp".
                For Each strSourceFile In mSettings.PDFParameters.dicFiles.Keys

                    strOutputFile = fncClearEndSlash(strSpecificFolder) & "\" & mFileHandling.GetFileNameWithoutExtension(strSourceFile) & ".pdf.tmp"
                    objSingleFileInfo = mSettings.PDFParameters.dicFiles.Item(strSourceFile)
                    objSingleFileInfo.OutputFile = strOutputFile
                Next
                ' The ByRef argument is how the caller learns where the results were placed.
                strOutputFolder = strSpecificFolder
            ElseIf optMultipleSeparateXSubFolderTIFF.Checked = True Then
                'Separate PDFs - X Subfolder
                mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.IndividualPDF
                ' The subfolder is derived from the TIFF path, so every page lands in the same
                ' folder.
                strSubFolderPath = mFileHandling.GetXSubFolder(strTiffFile)
                For Each strSourceFile In mSettings.PDFParameters.dicFiles.Keys
                    Dim strOutputFileNameNoExtension As String = mFileHandling.GetFileNameWithoutExtension(strSourceFile)
                    strOutputFile = fncClearEndSlash(strSubFolderPath) & "\" & strOutputFileNameNoExtension & ".pdf.tmp"
                    objSingleFileInfo = mSettings.PDFParameters.dicFiles.Item(strSourceFile)
                    objSingleFileInfo.OutputFile = strOutputFile
                Next
                strOutputFolder = strSubFolderPath
            ElseIf optMultipleSeparateCustomFolderTIFF.Checked Then
                'Separate PDFs - Custom Folder
                mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.IndividualPDF
                Dim resDialog As DialogResult
                FBD.Description = "Choose a folder to which the PDF files will be saved to"
                ' The remembered custom folder is pre-selected only when it is non-empty and still
                ' exists on disk; otherwise the dialog keeps its current selection.
                If mSettings.objUISettings.TiffFile_CustomFolder <> "" Then
                    If My.Computer.FileSystem.DirectoryExists(mSettings.objUISettings.TiffFile_CustomFolder) Then
                        FBD.SelectedPath = mSettings.objUISettings.TiffFile_CustomFolder
                    End If
                End If
                FBD.ShowNewFolderButton = True
                resDialog = FBD.ShowDialog()
                ' A cancelled folder dialog leaves the OutputFile values unset and stops the
                ' process. The cleanup after the branches then deletes the working folder.
                If resDialog = DialogResult.OK Then
                    strSubFolderPath = FBD.SelectedPath
                    For Each strSourceFile In mSettings.PDFParameters.dicFiles.Keys
                        Dim strOutputFileNameNoExtension As String = mFileHandling.GetFileNameWithoutExtension(strSourceFile)
                        strOutputFile = fncClearEndSlash(strSubFolderPath) & "\" & strOutputFileNameNoExtension & ".pdf.tmp"
                        objSingleFileInfo = mSettings.PDFParameters.dicFiles.Item(strSourceFile)
                        objSingleFileInfo.OutputFile = strOutputFile
                    Next
                    strOutputFolder = strSubFolderPath
                Else
                    strOutputFolder = ""
                    blnContinueProcess = False
                End If
            ElseIf optMultipleSeparateEmailAttachmentTIFF.Checked = True Then
                'Separate PDFs - Email Attachment
                mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.IndividualPDF
                ' For email, page PDFs go to a temp PDF subfolder under the working folder and
                ' ParentPDFPath points at that folder. The returned output folder is empty because
                ' nothing is written to a user folder.
                mSettings.PDFParameters.AttachToEmail = True
                strSubFolderPath = mFileHandling.GetTempPDFSubFolder(strWorkingFolder)
                mSettings.PDFParameters.ParentPDFPath = strSubFolderPath
                For Each strSourceFile In mSettings.PDFParameters.dicFiles.Keys
                    strOutputFile = fncClearEndSlash(strSubFolderPath) & "\" & mFileHandling.GetFileNameWithoutExtension(strSourceFile) & ".pdf.tmp"
                    objSingleFileInfo = mSettings.PDFParameters.dicFiles.Item(strSourceFile)
                    objSingleFileInfo.OutputFile = strOutputFile
                Next
                strOutputFolder = ""
            ElseIf optMultipleOnePDFSameFolderTIFF.Checked = True Then
                'One PDF - Same Folder
                mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.MergeAll
                ' Get the output file name'
                ' Set up a pair of variables to receive the first element.'
                Dim values As KeyValuePair(Of String, mSettings.cFileInfo) = mSettings.PDFParameters.dicFiles.First()
                strSourceFile = values.Key
                strSubFolderPath = fncClearEndSlash(strSpecificFolder)
                ' The merged file name comes from the text box through EnsureOnePDFFileName and is
                ' then passed to GetFinalPdfOutputFile. The result is stored as ParentPDFPath, the
                ' single file that ends up in the destination.
                strOutputFile = fncClearEndSlash(strSubFolderPath) & "\" & mFileHandling.EnsureOnePDFFileName(tbOnePDFNameTIFF.Text, 0)
                strOutputFile = GetFinalPdfOutputFile(strOutputFile)
                mSettings.PDFParameters.ParentPDFPath = strOutputFile
                ' Per-page ".pdf.tmp" files go to a temp subfolder rather than the destination, so
                ' only the merged PDF appears beside the TIFF.
                strOutputFolderPDFPath = mFileHandling.GetTempPDFSubFolder(strWorkingFolder)

                ' Now update all the information
                For Each strSourceFile In mSettings.PDFParameters.dicFiles.Keys
                    strOutputFile = fncClearEndSlash(strOutputFolderPDFPath) & "\" & mFileHandling.GetFileNameWithoutExtension(strSourceFile) & ".pdf.tmp"
                    objSingleFileInfo = mSettings.PDFParameters.dicFiles.Item(strSourceFile)
                    ' Entries are only updated when the stored info object is not Nothing.
                    If objSingleFileInfo IsNot Nothing Then
                        objSingleFileInfo.OutputFile = strOutputFile
                    End If
                Next
                strOutputFolder = strSubFolderPath
            ElseIf optMultipleOnePDFXSubfolderTIFF.Checked = True Then
                'One PDF - X Subfolder
                mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.MergeAll
                ' Get the output file name'
                ' Set up a pair of variables to receive the first element.'
                Dim values As KeyValuePair(Of String, mSettings.cFileInfo) = mSettings.PDFParameters.dicFiles.First()
                strSourceFile = values.Key
                ' This works like the same-folder merge, except the merged PDF goes to the
                ' subfolder derived from the TIFF path.
                strSubFolderPath = mFileHandling.GetXSubFolder(strTiffFile)
                strOutputFile = fncClearEndSlash(strSubFolderPath) & "\" & mFileHandling.EnsureOnePDFFileName(tbOnePDFNameTIFF.Text, 0)
                strOutputFile = GetFinalPdfOutputFile(strOutputFile)
                mSettings.PDFParameters.ParentPDFPath = strOutputFile
                strOutputFolderPDFPath = mFileHandling.GetTempPDFSubFolder(strWorkingFolder)

                ' Now update all the information
                For Each strSourceFile In mSettings.PDFParameters.dicFiles.Keys
                    strOutputFile = fncClearEndSlash(strOutputFolderPDFPath) & "\" & mFileHandling.GetFileNameWithoutExtension(strSourceFile) & ".pdf.tmp"
                    objSingleFileInfo = mSettings.PDFParameters.dicFiles.Item(strSourceFile)
                    If objSingleFileInfo IsNot Nothing Then
                        objSingleFileInfo.OutputFile = strOutputFile
                    End If
                Next
                strOutputFolder = strSubFolderPath
            ElseIf optMultipleOnePDFCustomFolderTIFF.Checked Then
                'One PDF - Custom Folder
                mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.MergeAll
                ' The save dialog is limited to PDF files and defaults to the TIFF's base name.
                SFD.Filter = "PDF files (*.pdf)|*.pdf"
                SFD.FileName = strOneFileName
                Dim strFinalOnePDF As String = ""
                If SFD.ShowDialog() = DialogResult.OK Then
                    strOutputFile = SFD.FileName
                    ' The chosen name is rebuilt as the chosen folder plus EnsureOnePDFFileName
                    ' applied to the chosen file name, so the name the user typed passes through
                    ' the same rules as the text-box options.
                    strOutputFile = fncClearEndSlash(mFileHandling.fncGetFolderPath(strOutputFile)) & "\" & mFileHandling.EnsureOnePDFFileName(mFileHandling.fncGetFileName(strOutputFile), 0)
                    strOutputFile = GetFinalPdfOutputFile(strOutputFile)
                    mSettings.PDFParameters.ParentPDFPath = strOutputFile

                    ' Now update all the information
                    ' First we identify the temp subfolder where all the images will be stored
                    strOutputFolderPDFPath = mFileHandling.GetTempPDFSubFolder(strWorkingFolder)

                    For Each strSourceFile In mSettings.PDFParameters.dicFiles.Keys
                        ' The page targets here use strFinalOnePDF, which leaves strOutputFile
                        ' holding the merged path that the returned folder is taken from.
                        strFinalOnePDF = fncClearEndSlash(strOutputFolderPDFPath) & "\" & mFileHandling.GetFileNameWithoutExtension(strSourceFile) & ".pdf.tmp"
                        objSingleFileInfo = mSettings.PDFParameters.dicFiles.Item(strSourceFile)
                        If Not objSingleFileInfo Is Nothing Then objSingleFileInfo.OutputFile = strFinalOnePDF
                    Next

                    ' The returned folder is taken from the path after GetFinalPdfOutputFile, so
                    ' it matches the location actually used.
                    strOutputFolder = mFileHandling.fncGetFolderPath(strOutputFile)
                Else
                    strOutputFolder = ""
                    ' A cancelled save dialog stops the process, and the cleanup below removes the
                    ' split page images.
                    blnContinueProcess = False
                End If
            ElseIf optMultipleOnePDFEmailAttachmentTIFF.Checked = True Then
                'One PDF - Email Attachment
                ' In this case we need to generate one folder to store all the images
                ' before the merge takes place
                ' 05/04/2013
                mSettings.PDFParameters.PDFExportMode = mGlobal.enPDFExportMode.MergeAll
                mSettings.PDFParameters.AttachToEmail = True
                ' For an emailed merge, the page ".pdf.tmp" files and the merged PDF share one
                ' temp subfolder under the working folder. The returned folder is empty because
                ' nothing is written to a user folder.
                strSubFolderPath = mFileHandling.GetTempPDFSubFolder(strWorkingFolder)
                ' Get a file name'
                strOutputFile = fncClearEndSlash(strSubFolderPath) & "\" & mFileHandling.EnsureOnePDFFileName(tbOnePDFNameTIFF.Text, 0)
                strOutputFile = GetFinalPdfOutputFile(strOutputFile)
                mSettings.PDFParameters.ParentPDFPath = strOutputFile
                For Each strSourceFile In mSettings.PDFParameters.dicFiles.Keys
                    strOutputFile = fncClearEndSlash(strSubFolderPath) & "\" & mFileHandling.GetFileNameWithoutExtension(strSourceFile) & ".pdf.tmp"
                    objSingleFileInfo = mSettings.PDFParameters.dicFiles.Item(strSourceFile)
                    If Not objSingleFileInfo Is Nothing Then objSingleFileInfo.OutputFile = strOutputFile
                Next
                strOutputFolder = ""
            End If
        End If

        ' On success the working folder is kept, because the dictionary's source files point into
        ' it and are still needed for conversion.
        If Not blnContinueProcess Then
            If My.Computer.FileSystem.DirectoryExists(strWorkingFolder) Then
                mFileHandling.DeleteFolderRobust(strWorkingFolder)
            End If
        End If

        ' This return keeps the normal path from falling through into the error handler below the
        ' label.
        Return blnContinueProcess
ErrorHandler:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.InitializeSingleTIFFConversionProcess")
        If My.Computer.FileSystem.DirectoryExists(strWorkingFolder) Then
            mFileHandling.DeleteFolderRobust(strWorkingFolder)
        End If
        ' Any error reports failure to the caller after the working folder has been removed.
        Return False
    End Function

    ''' <summary>
    ''' One name box is shared by several options. Each handler moves the box to the row of its
    ''' radio button and shows it only while that button is checked.
    ''' </summary>
    Private Sub optMultipleOnePDFSameFolder_CheckedChanged(sender As Object, e As EventArgs) Handles optMultipleOnePDFSameFolder.CheckedChanged
        tbOnePDFName.Top = optMultipleOnePDFSameFolder.Top
        tbOnePDFName.Visible = optMultipleOnePDFSameFolder.Checked
    End Sub

    Private Sub optMultipleOnePDFConvertedSubfolder_CheckedChanged(sender As Object, e As EventArgs) Handles optMultipleOnePDFConvertedSubfolder.CheckedChanged
        tbOnePDFName.Top = optMultipleOnePDFConvertedSubfolder.Top
        tbOnePDFName.Visible = optMultipleOnePDFConvertedSubfolder.Checked
    End Sub

    Private Sub optMultipleOnePDFEmailAttachment_CheckedChanged(sender As Object, e As EventArgs) Handles optMultipleOnePDFEmailAttachment.CheckedChanged
        tbOnePDFName.Top = optMultipleOnePDFEmailAttachment.Top
        tbOnePDFName.Visible = optMultipleOnePDFEmailAttachment.Checked
        ' The show-output checkbox is hidden while the email option is checked and shown again
        ' when it is unchecked.
        chkShowOutput.Visible = Not optMultipleOnePDFEmailAttachment.Checked
    End Sub

    ''' <summary>
    ''' Works like the multiple-file handlers, but uses the single-file name box.
    ''' </summary>
    Private Sub optSingleSameFolder_CheckedChanged(sender As Object, e As EventArgs) Handles optSingleSameFolder.CheckedChanged
        tbSinglePDFName.Top = optSingleSameFolder.Top
        tbSinglePDFName.Visible = optSingleSameFolder.Checked
    End Sub

    Private Sub optSingleXSubFolder_CheckedChanged(sender As Object, e As EventArgs) Handles optSingleXSubFolder.CheckedChanged
        tbSinglePDFName.Top = optSingleXSubFolder.Top
        tbSinglePDFName.Visible = optSingleXSubFolder.Checked
    End Sub

    Private Sub optSingleConvertedSubFolder_CheckedChanged(sender As Object, e As EventArgs) Handles optSingleConvertedSubFolder.CheckedChanged
        tbSinglePDFName.Top = optSingleConvertedSubFolder.Top
        tbSinglePDFName.Visible = optSingleConvertedSubFolder.Checked
    End Sub

    Private Sub optSingleAsEmailAttachment_CheckedChanged(sender As Object, e As EventArgs) Handles optSingleAsEmailAttachment.CheckedChanged
        tbSinglePDFName.Top = optSingleAsEmailAttachment.Top
        tbSinglePDFName.Visible = optSingleAsEmailAttachment.Checked
        chkShowOutput.Visible = Not optSingleAsEmailAttachment.Checked
    End Sub

    ''' <summary>
    ''' The ZIP and TIFF separate-email options only toggle show-output, since they have no
    ''' merged-name box to place.
    ''' </summary>
    Private Sub optMultipleSeparateEmailAttachmentZIP_CheckedChanged(sender As Object, e As EventArgs) Handles optMultipleSeparateEmailAttachmentZIP.CheckedChanged
        chkShowOutput.Visible = Not optMultipleSeparateEmailAttachmentZIP.Checked
    End Sub

    Private Sub optMultipleSeparateEmailAttachmentTIFF_CheckedChanged(sender As Object, e As EventArgs) Handles optMultipleSeparateEmailAttachmentTIFF.CheckedChanged
        chkShowOutput.Visible = Not optMultipleSeparateEmailAttachmentTIFF.Checked
    End Sub

    ''' <summary>
    ''' The ZIP options share their own name box, separate from the TIFF box that the conversion
    ''' function reads.
    ''' </summary>
    Private Sub optMultipleOnePDFSameFolderZIP_CheckedChanged(sender As Object, e As EventArgs) Handles optMultipleOnePDFSameFolderZIP.CheckedChanged
        tbOnePDFNameZIP.Top = optMultipleOnePDFSameFolderZIP.Top
        tbOnePDFNameZIP.Visible = optMultipleOnePDFSameFolderZIP.Checked
    End Sub

    Private Sub optMultipleOnePDFXSubfolderZIP_CheckedChanged(sender As Object, e As EventArgs) Handles optMultipleOnePDFXSubfolderZIP.CheckedChanged
        tbOnePDFNameZIP.Top = optMultipleOnePDFXSubfolderZIP.Top
        tbOnePDFNameZIP.Visible = optMultipleOnePDFXSubfolderZIP.Checked
    End Sub

    Private Sub optMultipleOnePDFEmailAttachmentZIP_CheckedChanged(sender As Object, e As EventArgs) Handles optMultipleOnePDFEmailAttachmentZIP.CheckedChanged
        tbOnePDFNameZIP.Top = optMultipleOnePDFEmailAttachmentZIP.Top
        tbOnePDFNameZIP.Visible = optMultipleOnePDFEmailAttachmentZIP.Checked
        chkShowOutput.Visible = Not optMultipleOnePDFEmailAttachmentZIP.Checked
    End Sub

    ''' <summary>
    ''' tbOnePDFNameTIFF is the box read by the TIFF merge branches for the same-folder, subfolder
    ''' and email destinations.
    ''' </summary>
    Private Sub optMultipleOnePDFSameFolderTIFF_CheckedChanged(sender As Object, e As EventArgs) Handles optMultipleOnePDFSameFolderTIFF.CheckedChanged
        tbOnePDFNameTIFF.Top = optMultipleOnePDFSameFolderTIFF.Top
        tbOnePDFNameTIFF.Visible = optMultipleOnePDFSameFolderTIFF.Checked
    End Sub

    Private Sub optMultipleOnePDFXSubfolderTIFF_CheckedChanged(sender As Object, e As EventArgs) Handles optMultipleOnePDFXSubfolderTIFF.CheckedChanged
        tbOnePDFNameTIFF.Top = optMultipleOnePDFXSubfolderTIFF.Top
        tbOnePDFNameTIFF.Visible = optMultipleOnePDFXSubfolderTIFF.Checked
    End Sub

    Private Sub optMultipleOnePDFEmailAttachmentTIFF_CheckedChanged(sender As Object, e As EventArgs) Handles optMultipleOnePDFEmailAttachmentTIFF.CheckedChanged
        tbOnePDFNameTIFF.Top = optMultipleOnePDFEmailAttachmentTIFF.Top
        tbOnePDFNameTIFF.Visible = optMultipleOnePDFEmailAttachmentTIFF.Checked
        chkShowOutput.Visible = Not optMultipleOnePDFEmailAttachmentTIFF.Checked
    End Sub

    ''' <summary>
    ''' Shows the security dialog and, on OK, copies every setting into the shared
    ''' PDFParameters.PDFSecurity. It then updates the status strip and the remove link.
    ''' </summary>
    Private Sub cmdSecurity_Click(sender As Object, e As EventArgs) Handles cmdSecurity.Click
        On Error GoTo ErrorHandler

        Dim objfrmSecurity As New frmSecurity
        If objfrmSecurity.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' This flag is set on every OK, even when the dialog ends up applying no password.
            blnInitializePDFSecurity = True
            With objfrmSecurity
                ' Each password checkbox and text value is copied as it stands, so unticked
                ' options still overwrite earlier values.
                PDFParameters.PDFSecurity.blnOpenPassword = .chkRequireOpenPassword.Checked
                PDFParameters.PDFSecurity.strOpenPassword = .tbOpenPassword.Text
                PDFParameters.PDFSecurity.blnPermissionsPassword = .chkRestrictPDF.Checked
                PDFParameters.PDFSecurity.strPermissionsPassword = .tbPermissionsPassword.Text
                PDFParameters.PDFSecurity.blnAllowPrinting = .chkAllowPrinting.Checked
                PDFParameters.PDFSecurity.blnAllowQualityPrint = .chkAllowQualityPrint.Checked
                PDFParameters.PDFSecurity.blnAllowChanges = .chkAllowChanges.Checked
                PDFParameters.PDFSecurity.blnAllowCopy = .chkAllowCopy.Checked
                PDFParameters.PDFSecurity.blnAllowAnnotation = .chkAllowAnnotation.Checked
                PDFParameters.PDFSecurity.blnAllowAssembly = .chkAllowAssembly.Checked
                PDFParameters.PDFSecurity.blnAllowAccessibility = .chkAllowAccessibility.Checked
                PDFParameters.PDFSecurity.blnAllowFormFilling = .chkAllowFormFilling.Checked
            End With
            ' The status text and remove link follow IsPasswordApplied, not the OK result. An OK
            ' with no password shows "No Password Set" and hides the link.
            If IsPasswordApplied() Then
                ' The status label and link text both carry the template name the dialog reports.
                tsPasswordApplied.Text = "Password Applied (" & objfrmSecurity.TemplateNameToEdit & ")"
                tsPasswordApplied.ImageKey = "PasswordApplied"

                llRemoveSecurity.Text = "Remove " & objfrmSecurity.TemplateNameToEdit
                llRemoveSecurity.Visible = True
            Else
                tsPasswordApplied.Text = "No Password Set"
                tsPasswordApplied.ImageKey = "NoPassword"
                llRemoveSecurity.Visible = False
            End If
        End If
        ' Errors during dialog cleanup are ignored so they never reach the handler. Exit Sub then
        ' stops the normal path from running the handler below.
        On Error Resume Next
        objfrmSecurity.Close()
        objfrmSecurity.Dispose()
        objfrmSecurity = Nothing
        Err.Clear()
        Exit Sub
ErrorHandler:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.cmdSecurity_Click")
    End Sub

End Class
