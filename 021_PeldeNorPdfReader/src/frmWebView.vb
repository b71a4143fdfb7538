' Shows a PDF in a WebView2 control and lets the user list, open, save, add and remove the files
' embedded in it through GemBox.Pdf. OpenPdfFile loads the document, and ShowExistingFilesfromPdf
' then points the WebView at the file and fills lvAttachments with one item per embedded file.
' Password-protected documents are viewed through an unencrypted copy written to a temp folder.
' All members share originalPdfDoc: each list item's key is the index of its entry in
' EmbeddedFiles, and the save, open and delete handlers use that index to find the file again.
' After any add or remove, the document is saved in place and the list is rebuilt so those indexes
' stay in step.
Imports GemBox.Pdf
Imports GemBox.Pdf.Objects
Imports System.ComponentModel
Imports System.IO


Public Class frmWebView

    ''' <summary>
    ''' Step added to or taken from currentZoom by the zoom buttons, so 1.0 goes to 1.25 or 0.75.
    ''' </summary>
    Private ZOOM_INTERVAL As Double = 0.25
    ''' <summary>
    ''' Mirrors WebView21.ZoomFactor; ZoomFactorChanged copies the control's value back here, so
    ''' zooming from inside the viewer also keeps it current.
    ''' </summary>
    Private currentZoom As Double = 1
    Private Const CONST_PDF_VIEWER As String = "PeldeNor PDF Reader"
    ''' <summary>
    ''' Number of embedded files last counted, shown on the cmdShowAttachments caption.
    ''' </summary>
    Private intTotalAttachments As Integer = 0
    ''' <summary>
    ''' Empty means no open password is known; a non-empty value makes ShowExistingFilesfromPdf view
    ''' an unlocked temp copy instead of the source file.
    ''' </summary>
    Private correctPassword As String = ""
    ''' <summary>
    ''' Set once an unlocked temp copy has been written for viewing.
    ''' </summary>
    Private blnTempPdf As Boolean = False
    ''' <summary>
    ''' Path of the source PDF; used for the window caption, the default Save-a-copy name and
    ''' folder, and the delete prompt.
    ''' </summary>
    Private strPdfFile As String = ""

    ''' <summary>
    ''' Opens a password protected or Non password protected PDF file using GemBox.Pdf library
    ''' </summary>
    ''' <param name="LocalPdfFile">Pdf File to be opened</param>
    Public Function OpenPdfFile(LocalPdfFile As String) As Boolean
        ' Any error goes to subGlobalErrorHandler and leaves the function with its default False
        ' result.
        On Error GoTo Err_Handler
        Dim blnReturn As Boolean = False

        ' The path is recorded before the password check, so strPdfFile holds the new path even
        ' when opening fails.
        strPdfFile = LocalPdfFile

        'Does it need a password or not? If the PDF does, then check if the correct password has been provided
        blnReturn = TryPasswordProtectedPDF(originalPdfDoc, LocalPdfFile, correctPassword, True)

        ' The result of TryPasswordProtectedPDF, which is given originalPdfDoc and
        ' correctPassword, decides whether the caller goes on to display the document.
        If blnReturn Then

            strPdfFile = LocalPdfFile

        End If

        Return blnReturn

Exit_Err_Handler:
        Exit Function

Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView.OpenPdfFile")
        Resume Exit_Err_Handler

    End Function

    ''' <summary>
    ''' If the Pdf document is password protected then I save an unlocked version of it in the temp folder
    ''' </summary>
    Private Sub ShowExistingFilesfromPdf()
        ' Does nothing until a document is loaded, which lets frmWebView_Load call this even when
        ' no PDF was opened beforehand.
        On Error GoTo Err_Handler

        If originalPdfDoc Is Nothing Then
            Exit Sub
        End If

        Dim intCounter As Integer = 0
        Dim strExtensionName As String = ""
        Dim strExtensionNameWithoutDot As String = ""
        Dim iconFile As Icon = Nothing
        Dim itemX As ListViewItem = Nothing

        ' Defaults to the source file; changed below only when a password was supplied.
        Dim strViewFile As String = strPdfFile

        'Check if the correct password has been provided
        If correctPassword <> "" Then
            Dim strUnlockedPdf As String = ""
            ' The unlocked copy gets a random 6-character name in the temp folder so repeated
            ' opens don't collide with a copy already in use.
            strUnlockedPdf = fncClearEndSlash(GetWindowsTempEpoFolder()) & "\" & GenerateRandomString(6) & ".pdf"
            SaveUnlockedPdfFile(originalPdfDoc, strUnlockedPdf, correctPassword)
            blnTempPdf = True
            strViewFile = strUnlockedPdf
        End If

        ' The WebView renders the PDF itself from a file URI; GemBox only supplies the document
        ' data and the attachments.
        WebView21.Source = New Uri("file:///" & strViewFile)
        ' Each newly shown document starts at 100%; the ZoomFactorChanged handler brings
        ' currentZoom in line whenever the factor actually changes.
        WebView21.ZoomFactor = 1
        updateZoomCaption()

        intCounter = 0
        strExtensionName = ""
        strExtensionNameWithoutDot = ""
        iconFile = Nothing
        itemX = Nothing

        ' The list and the icon images are rebuilt from scratch, so items added by
        ' AddNewFileToList with path keys are replaced by index-keyed items.
        lvAttachments.Items.Clear()
        ilFiles.Images.Clear()

        'Get all the attachments
        intTotalAttachments = originalPdfDoc.EmbeddedFiles.Count()
        If intTotalAttachments > 0 Then

            ' Enumeration order defines each item's key (0, 1, 2 ...); ElementAt later relies on
            ' EmbeddedFiles returning the same order.
            For Each keyValuePair In originalPdfDoc.EmbeddedFiles

                ' Get embedded file specification.
                Dim fileSpecification As PdfFileSpecification = keyValuePair.Value

                ' Get embedded file.
                Dim embeddedFile As PdfEmbeddedFile = fileSpecification.EmbeddedFile

                strExtensionName = GetExtensionNameFromFileName(fileSpecification.Name)
                strExtensionNameWithoutDot = GetExtensionNameWithoutDotFromFileName(fileSpecification.Name)

                ' Icons are fetched once per extension; errors in lookup or image adding are
                ' ignored so a file type without an icon still gets listed.
                If Not ilFiles.Images.ContainsKey(strExtensionName) Then
                    On Error Resume Next
                    iconFile = FileAssociatedIcon.GetIconForExtension(strExtensionName, ShellIconSize.SmallIcon)

                    ilFiles.Images.Add(strExtensionNameWithoutDot, iconFile)

                    Err.Clear()
                End If

                ' Restores normal error handling after the icon block, which switched to Resume
                ' Next.
                On Error GoTo Err_Handler

                ' Key = running index, text = embedded name, image key = extension without dot;
                ' subitems follow in the column order size, then description.
                itemX = lvAttachments.Items.Add(CStr(intCounter), fileSpecification.Name, strExtensionNameWithoutDot)
                itemX.SubItems.Add(GetFileSizeFromBytes(embeddedFile.Size))
                itemX.SubItems.Add(fileSpecification.Description)

                intCounter = intCounter + 1

            Next

        End If

        ' Refreshed even when there are no attachments, giving "Attachments (0)".
        cmdShowAttachments.Text = "Attachments (" & intTotalAttachments & ")"

Exit_Err_Handler:
        Exit Sub

Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView.ShowExistingFilesfromPdf")
        Resume Exit_Err_Handler

    End Sub

    ''' <summary>
    ''' Annoying odd resizeEnd which will always make the form resize IF its smaller AFTER resize
    ''' </summary>
    Private Sub frmWebView_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        On Error GoTo Err_Handler

        ' Only a normal window is enforced to at least 1024 x 600; e.g. a drag to 800 x 700 snaps
        ' back to 1024 x 700, while maximized or minimized states are left alone.
        If WindowState = FormWindowState.Normal Then
            Dim formWidth As Integer = Width
            Dim formHeight As Integer = Height

            If formWidth < 1024 Then formWidth = 1024
            If formHeight < 600 Then formHeight = 600

            Width = formWidth
            Height = formHeight

        End If

Exit_Err_Handler:
        Exit Sub

Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView_ResizeEnd")
        Resume Exit_Err_Handler

    End Sub

    ''' <summary>
    ''' Settings are read from the controls before DisposeAllObjects clears them.
    ''' </summary>
    Private Sub frmWebView_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        On Error GoTo Err_Handler

        'Save the UI settings before closing
        SaveUiSettings()

        DisposeAllObjects()


Exit_Err_Handler:
        Exit Sub

Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView_Closing")
        Resume Exit_Err_Handler

    End Sub

    ''' <summary>
    ''' Release all objects from Memory
    ''' </summary>
    Private Sub DisposeAllObjects()
        On Error GoTo Err_Handler

        ' Closing the document releases it before another is opened or the form goes away;
        ' clearing the reference makes later handlers see no document.
        If originalPdfDoc IsNot Nothing Then
            originalPdfDoc.Close()
            originalPdfDoc = Nothing
        End If

        ' Resets only the field; the WebView's own factor is set again by
        ' ShowExistingFilesfromPdf.
        currentZoom = 1

        lvAttachments.Items.Clear()
        lvAttachments.Tag = ""
        ilFiles.Images.Clear()

        GC.Collect()

Exit_Err_Handler:
        Exit Sub
Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView.DisposeAllObjects")
        Resume Exit_Err_Handler

    End Sub

    ''' <summary>
    ''' Store UI settings
    ''' </summary>
    Private Sub SaveUiSettings()
        On Error GoTo Err_Handler

        ' A collapsed sidebar does not overwrite the stored width, so the last visible width comes
        ' back next time.
        If splitMain.Panel1Collapsed = False Then
            objUiSettings.PdfViewer_SidebarWidth = splitMain.SplitterDistance
        End If

        objUiSettings.PdfViewer_AttachmentsNameWidth = colAttachmentName.Width
        objUiSettings.PdfViewer_AttachmentsDescWidth = colAttachmentDescription.Width
        objUiSettings.PdfViewer_AttachmentsSizeWidth = colAttachmentSize.Width

        ' Size is stored only while the window is normal, so maximized dimensions never replace
        ' the restore size.
        If WindowState = FormWindowState.Normal Then
            objUiSettings.PdfViewer_Form_Width = Me.Width
            objUiSettings.PdfViewer_Form_Height = Me.Height
        End If

        If WindowState = FormWindowState.Maximized Then
            ' Stored as 1 or 0; frmWebView_Load treats 0 as normal and any other value as
            ' maximized.
            objUiSettings.PdfViewer_WindowState = 1 'WINDOW STATE - MAXIMIZED
        Else
            objUiSettings.PdfViewer_WindowState = 0 'WINDOW STATE - NORMAL
        End If

        objUiSettings.SaveUIPdfViewer()

Exit_Err_Handler:
        Exit Sub
Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView.SaveUiSettings")
        Resume Exit_Err_Handler

    End Sub


    ''' <summary>
    ''' Save an unlocked version of the PDF File
    ''' </summary>
    ''' <param name="originalPdfDoc">PDF Document to save</param>
    ''' <param name="outputPdf">full PDF File name with path to save it</param>
    ''' <param name="OpenPassword">Open Password used to open the PDF File</param>
    Public Sub SaveUnlockedPdfFile(ByRef originalPdfDoc As PdfDocument, outputPdf As String, OpenPassword As String)
        On Error GoTo Err_Handler

        ' Fresh options with CloseInput and CloseOutput off keep the streams open, so the same
        ' document can still be read and saved after this copy is written.
        Dim pdfSaveOptions As PdfSaveOptions = New PdfSaveOptions()

        pdfSaveOptions.CloseOutput = False
        pdfSaveOptions.CloseInput = False

        ' The document's own encryption setting is held aside, cleared for the save and put back
        ' afterwards, so only the written copy is unencrypted and later in-place saves keep it.
        Dim savedEncryption = If(originalPdfDoc.SaveOptions IsNot Nothing, originalPdfDoc.SaveOptions.Encryption, Nothing)

        If originalPdfDoc.SaveOptions IsNot Nothing Then
            If originalPdfDoc.SaveOptions.Encryption IsNot Nothing Then
                originalPdfDoc.SaveOptions.Encryption = Nothing
            End If
        End If


        ' Saving with options that have no encryption writes a copy that opens without a password.
        originalPdfDoc.Save(outputPdf, pdfSaveOptions)

        If originalPdfDoc.SaveOptions IsNot Nothing Then
            originalPdfDoc.SaveOptions.Encryption = savedEncryption
        End If


Exit_Err_Handler:
        Exit Sub
Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView.SaveUnlockedPdfFile")
        Resume Exit_Err_Handler

    End Sub

    Private Sub WebView21_CoreWebView2InitializationCompleted(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2InitializationCompletedEventArgs) Handles WebView21.CoreWebView2InitializationCompleted
        On Error GoTo Err_Handler

        ' Only on successful initialization: Save, Save As and Full screen are hidden from the
        ' built-in PDF toolbar, leaving cmdSaveACopy as the way to write a copy.
        If e.IsSuccess Then

            WebView21.CoreWebView2.Settings.HiddenPdfToolbarItems =
            Microsoft.Web.WebView2.Core.CoreWebView2PdfToolbarItems.Save Or
            Microsoft.Web.WebView2.Core.CoreWebView2PdfToolbarItems.SaveAs Or
            Microsoft.Web.WebView2.Core.CoreWebView2PdfToolbarItems.FullScreen

        End If


Exit_Err_Handler:
        Exit Sub
Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView.WebView21_CoreWebView2InitializationCompleted")
        Resume Exit_Err_Handler

    End Sub

    Private Sub cmdZoomIn2_Click(sender As Object, e As EventArgs) Handles cmdZoomIn2.Click
        ZoomIn()
    End Sub

    Private Sub cmdZoomOut2_Click(sender As Object, e As EventArgs) Handles cmdZoomOut2.Click
        ZoomOut()
    End Sub

    Private Sub cmdOriginalSize2_Click(sender As Object, e As EventArgs) Handles cmdOriginalSize2.Click
        On Error GoTo Err_Handler

        ' Back to 100% through ZoomPdf, which also updates the captions.
        currentZoom = 1
        ZoomPdf()


Exit_Err_Handler:
        Exit Sub
Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView.cmdOriginalSize2_Click")
        Resume Exit_Err_Handler

    End Sub

    Private Sub ZoomOut()
        On Error GoTo Err_Handler

        ' The lowest step is 0.25: from 0.5 it drops to 0.25, and at 0.25 it stops because 0.25 is
        ' not greater than 0.25.
        If currentZoom > ZOOM_INTERVAL Then
            currentZoom -= ZOOM_INTERVAL
            ZoomPdf()
        End If

Exit_Err_Handler:
        Exit Sub
Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView.ZoomOut")
        Resume Exit_Err_Handler

    End Sub

    Private Sub ZoomIn()
        On Error GoTo Err_Handler

        ' The test comes before the step, so the highest reachable value is 2.25: from 2.0 it
        ' rises to 2.25, then stops.
        If currentZoom <= 2 Then

            currentZoom += ZOOM_INTERVAL
            ZoomPdf()

        End If


Exit_Err_Handler:
        Exit Sub
Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView.ZoomIn")
        Resume Exit_Err_Handler

    End Sub

    Private Sub ZoomPdf()
        On Error GoTo Err_Handler

        ' Setting the factor also raises ZoomFactorChanged, which sets the same value back and
        ' refreshes the captions.
        WebView21.ZoomFactor = currentZoom
        updateZoomCaption()


Exit_Err_Handler:
        Exit Sub
Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView.ZoomPdf")
        Resume Exit_Err_Handler

    End Sub

    Private Sub updateZoomCaption()
        On Error GoTo Err_Handler

        ' e.g. 1.25 becomes "125"; a factor of 1.1 set from inside the viewer becomes "110".
        Dim strZoom As String = CStr(CInt(currentZoom * 100))

        Text = "PeldeNor PDF Reader - " & fncGetFileName(strPdfFile) & " (" & strZoom & "%)"
        lblZoom.Text = strZoom & " %"
Exit_Err_Handler:
        Exit Sub
Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView.updateZoomCaption")
        Resume Exit_Err_Handler

    End Sub

    Private Sub cmdShowAttachments_Click(sender As Object, e As EventArgs) Handles cmdShowAttachments.Click
        ' Toggles the sidebar and keeps the toolbar button's checked state in line with its
        ' visibility.
        splitMain.Panel1Collapsed = Not splitMain.Panel1Collapsed

        If splitMain.Panel1Collapsed Then
            cmdShowAttachments.CheckState = CheckState.Unchecked
        Else
            cmdShowAttachments.CheckState = CheckState.Checked
        End If
    End Sub

    Private Sub cmdHideAttachmentsPanel_Click(sender As Object, e As EventArgs) Handles cmdHideAttachmentsPanel.Click
        ' Same toggle as cmdShowAttachments_Click, so the panel's own hide button also unchecks
        ' the toolbar button.
        splitMain.Panel1Collapsed = Not splitMain.Panel1Collapsed

        If splitMain.Panel1Collapsed Then
            cmdShowAttachments.CheckState = CheckState.Unchecked
        Else
            cmdShowAttachments.CheckState = CheckState.Checked
        End If
    End Sub


    ''' <summary>
    ''' Picks up zoom changes made inside the viewer, e.g. with Ctrl+wheel, so later button steps
    ''' start from the real factor.
    ''' </summary>
    Private Sub WebView21_ZoomFactorChanged(sender As Object, e As EventArgs) Handles WebView21.ZoomFactorChanged
        currentZoom = WebView21.ZoomFactor
        updateZoomCaption()
    End Sub

    Private Sub cmdSaveAttachmentsAs_Click(sender As Object, e As EventArgs) Handles cmdSaveAttachmentsAs.Click
        SaveSelectedFiles()
    End Sub

    Private Sub SaveSelectedFiles()
        On Error GoTo Err_Handler

        If lvAttachments.SelectedItems Is Nothing Then
            Exit Sub
        End If

        ' With one item selected the user picks a file name; with several, a folder that receives
        ' every selected file.
        If lvAttachments.SelectedItems.Count > 0 Then

            Dim strLastFolderUsed As String = objUiSettings.PdfViewer_LastSaveFolderUsed
            Dim itemX As ListViewItem = Nothing

            If lvAttachments.SelectedItems.Count = 1 Then

                'Get the selected files
                itemX = lvAttachments.SelectedItems(0)
                Dim strSaveFilePath As String = ""
                Dim blnOpenFile As Boolean = True

                ' The embedded name is offered as the default file name.
                SFD.FileName = itemX.Text
                SFD.Filter = "All files (*.*)|*.*"

                If My.Computer.FileSystem.DirectoryExists(strLastFolderUsed) Then
                    SFD.InitialDirectory = strLastFolderUsed
                End If

                If SFD.ShowDialog = Windows.Forms.DialogResult.OK Then
                    If SFD.FileName <> "" Then
                        strSaveFilePath = SFD.FileName
                    Else
                        blnOpenFile = False
                    End If
                Else
                    blnOpenFile = False
                End If

                If blnOpenFile = False Then Exit Sub

                'We know the file is in the Object Collections
                Dim fileSpecificationObj As PdfFileSpecification = Nothing

                ' The item key is its EmbeddedFiles index from the last rebuild of the list.
                fileSpecificationObj = originalPdfDoc.EmbeddedFiles.ElementAt(CInt(itemX.Name)).Value

                If fileSpecificationObj IsNot Nothing Then
                    'Save the file
                    Dim embeddedFileObj As PdfEmbeddedFile = fileSpecificationObj.EmbeddedFile

                    ' The embedded bytes are streamed straight to disk; FileMode.Create replaces
                    ' an existing file of the same name.
                    Using fileBytesStream = embeddedFileObj.OpenRead()
                        Using fileStream = New FileStream(strSaveFilePath, FileMode.Create)

                            fileBytesStream.CopyTo(fileStream)

                        End Using
                    End Using


                End If

                ' Remembers the folder for the next save dialog.
                objUiSettings.PdfViewer_LastSaveFolderUsed = fncGetFolderPath(strSaveFilePath)

            Else

                FBD.ShowNewFolderButton = True

                If My.Computer.FileSystem.DirectoryExists(strLastFolderUsed) Then
                    FBD.SelectedPath = strLastFolderUsed
                End If

                FBD.Description = "Choose the destination folder to save the selected files"

                If FBD.ShowDialog = Windows.Forms.DialogResult.OK Then
                    strLastFolderUsed = FBD.SelectedPath

                    Dim strSaveFilePath As String = ""

                    If originalPdfDoc.EmbeddedFiles.Count > 0 Then

                        'We need to loop over all attachments
                        For Each itemX In lvAttachments.SelectedItems

                            'We know the file is in the Object Collections
                            Dim fileSpecificationObj As PdfFileSpecification = Nothing

                            fileSpecificationObj = originalPdfDoc.EmbeddedFiles.ElementAt(CInt(itemX.Name)).Value

                            If fileSpecificationObj IsNot Nothing Then

                                'Save the file
                                Dim embeddedFileObj As PdfEmbeddedFile = fileSpecificationObj.EmbeddedFile

                                ' Embedded names are made valid for Windows and made unique in the
                                ' target folder, so two attachments with the same name don't
                                ' overwrite each other.
                                strSaveFilePath = fncClearEndSlash(Trim(strLastFolderUsed)) & "\" & GetValidWindowsFileName(fileSpecificationObj.Name)
                                strSaveFilePath = GetFileNamePathWithoutOverwriting(strSaveFilePath)

                                Using fileBytesStream = embeddedFileObj.OpenRead()
                                    Using fileStream = New FileStream(strSaveFilePath, FileMode.Create)
                                        fileBytesStream.CopyTo(fileStream)

                                    End Using
                                End Using
                            End If

                        Next

                        ' The chosen folder is remembered only when the document has attachments,
                        ' since that is the only branch that writes files.
                        objUiSettings.PdfViewer_LastSaveFolderUsed = strLastFolderUsed

                    End If
                End If
            End If
        End If

Exit_Err_Handler:
        Exit Sub
Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView.SaveSelectedFiles")
        Resume Exit_Err_Handler

    End Sub

    Private Sub cmdSaveAllAttachmentsAs_Click(sender As Object, e As EventArgs) Handles cmdSaveAllAttachmentsAs.Click
        SaveAllFilesFromPdf()
    End Sub

    Private Sub SaveAllFilesFromPdf()
        On Error GoTo Err_Handler

        If lvAttachments.Items Is Nothing Then
            Exit Sub
        End If

        ' An empty list shows no dialog at all.
        If lvAttachments.Items.Count > 0 Then

            Dim strLastFolderUsed As String = objUiSettings.PdfViewer_LastSaveFolderUsed
            Dim itemX As ListViewItem = Nothing

            FBD.ShowNewFolderButton = True

            If My.Computer.FileSystem.DirectoryExists(strLastFolderUsed) Then
                FBD.SelectedPath = strLastFolderUsed
            End If

            FBD.Description = "Choose the destination folder to save all the files to"

            If FBD.ShowDialog = Windows.Forms.DialogResult.OK Then
                strLastFolderUsed = FBD.SelectedPath

                Dim strSaveFilePath As String = ""

                If originalPdfDoc.EmbeddedFiles.Count > 0 Then
                    'We need to loop over all attachments
                    For Each itemX In lvAttachments.Items

                        'We know the file is in the Object Collections
                        Dim fileSpecificationObj As PdfFileSpecification = Nothing

                        ' Saves every list item, whatever the selection, by looking up its index
                        ' key in EmbeddedFiles.
                        fileSpecificationObj = originalPdfDoc.EmbeddedFiles.ElementAt(CInt(itemX.Name)).Value

                        If fileSpecificationObj IsNot Nothing Then

                            'Save the file
                            Dim embeddedFileObj As PdfEmbeddedFile = fileSpecificationObj.EmbeddedFile

                            ' Same naming as the multi-select save: valid Windows name, then a
                            ' path that doesn't overwrite an existing file.
                            strSaveFilePath = fncClearEndSlash(Trim(strLastFolderUsed)) & "\" & GetValidWindowsFileName(fileSpecificationObj.Name)
                            strSaveFilePath = GetFileNamePathWithoutOverwriting(strSaveFilePath)

                            Using fileBytesStream = embeddedFileObj.OpenRead()
                                Using fileStream = New FileStream(strSaveFilePath, FileMode.Create)
                                    fileBytesStream.CopyTo(fileStream)

                                End Using
                            End Using
                        End If

                    Next

                    objUiSettings.PdfViewer_LastSaveFolderUsed = strLastFolderUsed

                End If
            End If
        End If

Exit_Err_Handler:
        Exit Sub
Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView.SaveAllFilesFromPdf")
        Resume Exit_Err_Handler

    End Sub

    Private Sub cmdRemoveAttachments_Click(sender As Object, e As EventArgs) Handles cmdRemoveAttachments.Click
        DeleteSelectedFileFromPdf()
    End Sub

    Private Sub DeleteSelectedFileFromPdf()
        On Error GoTo Err_Handler

        If lvAttachments.SelectedItems Is Nothing Then
            Exit Sub
        End If

        If lvAttachments.SelectedItems.Count > 0 Then

            Dim itemX As ListViewItem = Nothing

            ' Removal acts on exactly one selected item; with more than one selected, only the
            ' count below is refreshed.
            If lvAttachments.SelectedItems.Count = 1 Then

                'Get the selected files

                itemX = lvAttachments.SelectedItems(0)
                Dim result As MsgBoxResult = MsgBox("Are you sure you want to remove the attachment '" & itemX.Text & "' permanently from " & fncGetFileName(strPdfFile) & "?" & vbCrLf & vbCrLf & "NOTE: This action can't be undone", MsgBoxStyle.YesNo Or MsgBoxStyle.Question)

                If result = MsgBoxResult.Yes Then
                    ' RemoveAt takes the item's index key, then the document is saved in place and
                    ' the list rebuilt so the remaining items get fresh indexes.
                    originalPdfDoc.EmbeddedFiles.RemoveAt(CInt(itemX.Name))
                    originalPdfDoc.Save()
                    ShowExistingFilesfromPdf()
                End If

            End If
        End If

        ' Recounted on every path, including a No answer or several selected items.
        intTotalAttachments = originalPdfDoc.EmbeddedFiles.Count()
        cmdShowAttachments.Text = "Attachments (" & intTotalAttachments & ")"

Exit_Err_Handler:
        Exit Sub
Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView.DeleteSelectedFileFromPdf")
        Resume Exit_Err_Handler

    End Sub

    Private Sub cmdAddAttachments_Click(sender As Object, e As EventArgs) Handles cmdAddAttachments.Click
        On Error GoTo Err_Handler

        ' The open dialog allows multiple files; the first file's folder is remembered for next
        ' time.
        OFD.Filter = "All file (*.*)|*.*"
        OFD.Multiselect = True
        OFD.FilterIndex = 0
        Dim strLastFolderUsed As String = ""

        'Get the LastFolderUsed during the last Open Dialog
        strLastFolderUsed = objUiSettings.PdfViewer_LastOpenFolderUsed

        If My.Computer.FileSystem.DirectoryExists(strLastFolderUsed) Then
            OFD.InitialDirectory = strLastFolderUsed
        End If

        Dim strInvalidFiles As String = ""
        Dim intCountValidFiles As Integer = 0

        If OFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            If OFD.FileNames.Count > 0 Then

                strLastFolderUsed = fncGetFolderPath(OFD.FileNames(0))

                For Each strFile As String In OFD.FileNames

                    ' Banned file types are not embedded; their names are collected and reported
                    ' together after the loop.
                    If IsBannedFileFormat(strFile) = False Then

                        If AddNewFileToList(strFile) Then
                            intCountValidFiles = intCountValidFiles + 1
                        End If

                    Else

                        If strInvalidFiles = "" Then
                            strInvalidFiles = fncGetFileName(strFile)
                        Else
                            strInvalidFiles = strInvalidFiles & vbCrLf & fncGetFileName(strFile)
                        End If

                    End If

                Next

                objUiSettings.PdfViewer_LastOpenFolderUsed = strLastFolderUsed

                If intCountValidFiles > 0 Then

                    ' The attachments page mode makes viewers open the document with its
                    ' attachment panel; the save and rebuild happen only when at least one file
                    ' was actually embedded.
                    originalPdfDoc.PageMode = PdfPageMode.UseAttachments
                    originalPdfDoc.Save()
                    ShowExistingFilesfromPdf()

                End If

                intTotalAttachments = originalPdfDoc.EmbeddedFiles.Count()
                cmdShowAttachments.Text = "Attachments (" & intTotalAttachments & ")"

                If strInvalidFiles <> "" Then
                    MsgBox("The following files are not supported for insertion into PDF document as attachments:" & vbCrLf & vbCrLf & strInvalidFiles, MsgBoxStyle.Critical)
                End If

            End If
        End If

Exit_Err_Handler:
        Exit Sub

Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView.cmdAddAttachments_Click")
        Resume Exit_Err_Handler

    End Sub


    ''' <summary>
    ''' Add a new file to the list Listview
    ''' </summary>
    ''' <param name="strFile">Full qualiffied path and file name</param>
    Private Function AddNewFileToList(strFile As String) As Boolean
        On Error GoTo Err_Handler

        Dim strExtensionName As String = ""
        Dim strExtensionNameWithoutDot As String = ""
        Dim iconFile As Icon = Nothing
        Dim itemX As ListViewItem = Nothing


        ' Stays False for a duplicate key, a missing file, or an add that GemBox rejected.
        AddNewFileToList = False

        'Check if the file isn't already in the list
        If lvAttachments.Items.ContainsKey(strFile) = False Then

            If My.Computer.FileSystem.FileExists(strFile) = True Then

                Dim strDescriptionFileName As String = ""
                Dim fileSpecificationObj As PdfFileSpecification = Nothing

                ' An error while embedding is swallowed and leaves fileSpecificationObj as
                ' Nothing, which the next check turns into a False result.
                On Error Resume Next
                fileSpecificationObj = originalPdfDoc.EmbeddedFiles.Add(strFile).Value
                Err.Clear()

                On Error GoTo Err_Handler

                If fileSpecificationObj IsNot Nothing Then

                    strDescriptionFileName = ""
                    ' New attachments get an empty description, shown as the blank description
                    ' subitem below.
                    fileSpecificationObj.Description = strDescriptionFileName


                    strExtensionName = GetExtensionNameFromFileName(strFile)
                    strExtensionNameWithoutDot = GetExtensionNameWithoutDotFromFileName(strFile)

                    ' Same icon caching as ShowExistingFilesfromPdf, with lookup errors ignored.
                    If Not ilFiles.Images.ContainsKey(strExtensionName) Then
                        On Error Resume Next
                        iconFile = FileAssociatedIcon.GetIconForExtension(strExtensionName, ShellIconSize.SmallIcon)

                        ilFiles.Images.Add(strExtensionNameWithoutDot, iconFile)

                        Err.Clear()
                    End If


                    On Error GoTo Err_Handler

                    ' Size is read from the file on disk, as the embedded copy has just been
                    ' created.
                    Dim FILEINFOProperties As New IO.FileInfo(strFile)
                    itemX = lvAttachments.Items.Add(strFile, fncGetFileName(strFile), strExtensionNameWithoutDot)
                    itemX.Checked = True
                    itemX.SubItems.Add(GetFileSizeFromBytes(FILEINFOProperties.Length))
                    itemX.Tag = strFile
                    itemX.SubItems.Add("")

                    AddNewFileToList = True
                End If
            End If
        End If

Exit_Err_Handler:
        Exit Function
Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView.AddNewFileToList")
        Resume Exit_Err_Handler

    End Function

    Private Sub lvAttachments_DoubleClick(sender As Object, e As EventArgs) Handles lvAttachments.DoubleClick
        subOpenAttachmentFile()
    End Sub

    ''' <summary>
    ''' Opens the one selected attachment with the program associated with its type; no selection or
    ''' more than one does nothing.
    ''' </summary>
    Private Sub subOpenAttachmentFile()
        On Error GoTo Err_Handler

        If lvAttachments.SelectedItems Is Nothing Then
            Exit Sub
        End If

        If lvAttachments.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        If lvAttachments.SelectedItems.Count > 1 Then
            Exit Sub
        End If

        'Get the selected file
        Dim strFileName As String = ""
        Dim lvFileItem As ListViewItem = Nothing

        lvFileItem = lvAttachments.SelectedItems(0)

        If lvFileItem Is Nothing = False Then
            strFileName = lvFileItem.Text
            Dim strTempPath As String = ""
            strTempPath = fncClearEndSlash(fncGetTempPath())
            Dim strTempAttachmentFile As String = ""

            'We know the file is in the Object Collections
            Dim fileSpecificationObj As PdfFileSpecification = Nothing
            ' Looks up the embedded file by the item's index key, as the save handlers do.
            fileSpecificationObj = originalPdfDoc.EmbeddedFiles.ElementAt(CInt(lvFileItem.Name)).Value

            If fileSpecificationObj IsNot Nothing Then

                ' The file is written to the temp folder under a name made valid for Windows from
                ' the list item's text.
                strTempAttachmentFile = fncClearEndSlash(strTempPath) & "\" & GetValidWindowsFileName(strFileName)

                ' The banned-type check runs before anything is written, so a blocked type never
                ' reaches disk.
                If IsBannedFileFormat(strTempAttachmentFile) Then
                    MsgBox("The following file type is not supported for opening from the PDF document:" & vbCrLf & vbCrLf & fncGetFileName(strTempAttachmentFile), MsgBoxStyle.Critical)
                    Exit Sub
                End If

                Dim embeddedFileObj As PdfEmbeddedFile = fileSpecificationObj.EmbeddedFile

                Using fileBytesStream = embeddedFileObj.OpenRead()
                    ' FileMode.Create replaces a temp file of the same name left by an earlier
                    ' open.
                    Using fileStream = New FileStream(strTempAttachmentFile, FileMode.Create)

                        fileBytesStream.CopyTo(fileStream)

                    End Using
                End Using

                'Ask the OS to open the file with the associated program
                If My.Computer.FileSystem.FileExists(strTempAttachmentFile) Then
                    ExecuteShell(strTempAttachmentFile, "")
                End If
            End If
        End If


Exit_Err_Handler:
        Exit Sub
Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView.subOpenAttachmentFile")
        Resume Exit_Err_Handler
    End Sub

    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click
        subOpenAttachmentFile()
    End Sub

    Private Sub SaveAsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveAsToolStripMenuItem.Click
        SaveSelectedFiles()
    End Sub

    Private Sub SaaveAllToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaaveAllToolStripMenuItem.Click
        SaveAllFilesFromPdf()
    End Sub

    Private Sub WebView21_DoubleClick(sender As Object, e As EventArgs) Handles WebView21.DoubleClick
        MsgBox("OPEN")
    End Sub

    Private Sub cmdSaveACopy_Click(sender As Object, e As EventArgs) Handles cmdSaveACopy.Click
        'Save As
        On Error GoTo Err_Handler

        'Save Copy of open file
        Dim strSaveFilePath As String = ""
        Dim blnOpenFile As Boolean = True

        ' Defaults to the source file's name and folder; EnsurePDFExtension keeps a .pdf extension
        ' on the chosen name.
        SFD.FileName = GetFileNameWithoutExtension(strPdfFile) & ".pdf"
        SFD.Filter = "PDF files (*.pdf)|*.pdf"
        SFD.InitialDirectory = fncGetFolderPath(strPdfFile)

        If SFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            If SFD.FileName <> "" Then
                strSaveFilePath = EnsurePDFExtension(SFD.FileName)
            Else
                blnOpenFile = False
            End If
        Else
            blnOpenFile = False
        End If

        If blnOpenFile = False Then Exit Sub

        ' The copy is written through SaveUnlockedPdfFile, so it carries no encryption even when
        ' the source was protected.
        SaveUnlockedPdfFile(originalPdfDoc, strSaveFilePath, correctPassword)

Exit_Err_Handler:
        Exit Sub
Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView.cmdSave_Click")
        Resume Exit_Err_Handler


    End Sub

    Private Sub cmdOpenPdf_Click(sender As Object, e As EventArgs) Handles cmdOpenPdf.Click
        On Error GoTo Err_Handler

        OFD.Filter = "PDF file (*.pdf)|*.pdf"
        OFD.FilterIndex = 0
        ' Cleared before the dialog so a password from the previous document never applies to the
        ' next one.
        correctPassword = ""

        If OFD.ShowDialog = System.Windows.Forms.DialogResult.OK Then

            ' The current document is closed only after the user confirms a new file; cancelling
            ' leaves it open.
            DisposeAllObjects()

            If OpenPdfFile(OFD.FileName) Then
                ShowExistingFilesfromPdf()
            End If
        End If

Exit_Err_Handler:
        Exit Sub
Err_Handler:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmWebView.cmdOpen_Click")
        Resume Exit_Err_Handler

    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
        ShowAboutForm()
    End Sub

    Private Sub HelpManualToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HelpManualToolStripMenuItem.Click
        OpenHelpPDFFile()
    End Sub

    Private Sub ProductWebsiteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ProductWebsiteToolStripMenuItem.Click
        ProductUrl()
    End Sub

    Private Sub cmdOpenAttachment_Click(sender As Object, e As EventArgs) Handles cmdOpenAttachment.Click
        subOpenAttachmentFile()
    End Sub

    Private Async Function InitializeCoreWebView2Async(Optional userDataFolder As String = "") As Task
        Dim options As Microsoft.Web.WebView2.Core.CoreWebView2EnvironmentOptions = Nothing

        ' With no folder given, the WebView2 profile goes under the temp path in a folder named
        ' after the assembly.
        If String.IsNullOrEmpty(userDataFolder) Then
            ' User data folder needs to be unique on each user.
            userDataFolder = IO.Path.Combine(IO.Path.GetTempPath(), System.Reflection.Assembly.GetExecutingAssembly().GetName().Name)
        End If

        ' Wait for CoreWebView2 creation to be complete.
        Dim env As Microsoft.Web.WebView2.Core.CoreWebView2Environment = Await Microsoft.Web.WebView2.Core.CoreWebView2Environment.CreateAsync(Nothing, userDataFolder, options)

        ' Wait for CoreWebView2 initialization to be complete.
        Await WebView21.EnsureCoreWebView2Async(env)
    End Function


    Private Async Sub frmWebView_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim userDataFolder As String = ""

        ' Get the user's application data folder
        userDataFolder = GetUserAppDataFolder()
        ' The profile lives in the user's application data folder under the assembly name;
        ' CoreWebView2 is not usable until this await finishes, so the settings below come after
        ' it.
        Await InitializeCoreWebView2Async(IO.Path.Combine(userDataFolder, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name))

        ' Turns off script dialogs, the status bar, host objects, the built-in error page and dev
        ' tools for the viewer.
        WebView21.CoreWebView2.Settings.AreDefaultScriptDialogsEnabled = False
        WebView21.CoreWebView2.Settings.IsStatusBarEnabled = False
        WebView21.CoreWebView2.Settings.AreHostObjectsAllowed = False
        WebView21.CoreWebView2.Settings.IsBuiltInErrorPageEnabled = False
        WebView21.CoreWebView2.Settings.AreDevToolsEnabled = False

        'Load Previous UI Settings- Make it only full screen if not first time
        objUiSettings.ReadUIPdfViewer()

        ' The sidebar always starts hidden; the stored width applies once the user shows it.
        splitMain.Panel1Collapsed = True
        splitMain.SplitterDistance = objUiSettings.PdfViewer_SidebarWidth

        colAttachmentName.Width = objUiSettings.PdfViewer_AttachmentsNameWidth
        colAttachmentDescription.Width = objUiSettings.PdfViewer_AttachmentsDescWidth
        colAttachmentSize.Width = objUiSettings.PdfViewer_AttachmentsSizeWidth

        Dim formWidth As Integer = objUiSettings.PdfViewer_Form_Width
        Dim formHeight As Integer = objUiSettings.PdfViewer_Form_Height

        ' Same 1024 x 600 minimum as frmWebView_ResizeEnd, applied to the stored size.
        If formWidth < 1024 Then formWidth = 1024
        If formHeight < 600 Then formHeight = 600

        Width = formWidth
        Height = formHeight

        If objUiSettings.PdfViewer_WindowState = 0 Then
            WindowState = FormWindowState.Normal
        Else
            WindowState = FormWindowState.Maximized
        End If

        ' Runs last, after the WebView is ready, so a document loaded through OpenPdfFile before
        ' the form was shown is displayed now.
        ShowExistingFilesfromPdf()

    End Sub

End Class
