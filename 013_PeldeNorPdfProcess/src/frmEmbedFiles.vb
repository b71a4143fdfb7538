' Lets the user manage the files embedded in one PDF: list the existing attachments, extract some
' or all of them to disk, remove one permanently, and queue new disk files with optional
' descriptions to embed and save. OpenPdfFile must be called first, because it opens the PDF
' through the password check into the form-level document that every later handler reads. The
' existing list is filled only when that check succeeds. Existing list items are keyed by their
' zero-based position in document.EmbeddedFiles, queued items are keyed by full disk path, and
' both lists share the ilFiles icon list keyed by extension. Column widths and the last open and
' save folders live in the shared mSettings.objUISettings object and are written back on save or
' exit, and cmdSave and cmdExit close the document and set DialogResult to OK or Cancel.
Imports System.IO
Imports GemBox.Pdf
Imports PeldeNor.PdfHelper
Imports GemBox.Pdf.Objects
Imports PeldeNor.PdfHelper.mFileHandling

'GEMBOX PDF
Public Class frmEmbedFiles

    Sub New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Path of the PDF being worked on; set by OpenPdfFile and used in the labels, the remove
    ''' confirmation and the success message.
    ''' </summary>
    Public PdfFile As String = ""

    ''' <summary>
    ''' Handed to the password check together with the path; no other method in this form reads it.
    ''' </summary>
    Public correctPassword As String = ""

    ''' <summary>
    ''' The open PDF shared by all handlers; it starts as Nothing, the later methods rely on it
    ''' being open after OpenPdfFile returns True, and cmdSave and cmdExit close it and set it back
    ''' to Nothing.
    ''' </summary>
    Dim document As GemBox.Pdf.PdfDocument = Nothing

    ''' <summary>
    ''' Folder of the first file picked in the last Choose Files dialog; it is also copied into the
    ''' settings and into the button Tag.
    ''' </summary>
    Dim strRecentOpenedFolder As String = ""
    ''' <summary>
    ''' Entry point for callers: returns True only when the PDF opened past the password check,
    ''' after which the form is ready to show. Any runtime error jumps to L0, and the function then
    ''' returns its default False.
    ''' </summary>
    Public Function OpenPdfFile(ByVal strPdfFile As String) As Boolean
        On Error GoTo L0
        Dim bolPasswordCorrect As Boolean = False

        PdfFile = strPdfFile

        'START PASSWORD CHECK SECTION HERE--------------------------
        'Pls check using open with password because embedded collections need password to work on its embedded files
        bolPasswordCorrect = mPDF.TryPasswordProtectedPDF(document, PdfFile, correctPassword, False)

        ' The UI settings are read before InitializeUISettings so that the column widths come from
        ' the stored values. The existing list is filled last because it needs the opened
        ' document.
        If bolPasswordCorrect = True Then

            'Password check completed-----------------
            'Only proceed if password process is true
            mSettings.objUISettings.ReadUIFileInsertion()
            InitializeUISettings()


            ShowExistingFilesfromPdf()

        End If

        ' On a failed check nothing is filled, and the caller receives False.
        Return bolPasswordCorrect

' Reached only on error, since Return leaves the function before this label.
L0:     mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmEmbedFiles.OpenPdfFile")

    End Function

    ''' <summary>
    ''' Applies the stored column widths to both lists, then sets the tooltips and the title. The
    ''' column order is fixed: the existing list is Name, Size, Description, and the queue adds
    ''' Location as a fourth column. This matches the subitems added by ShowExistingFilesfromPdf and
    ''' AddNewFileToList.
    ''' </summary>
    Private Sub InitializeUISettings()
        On Error GoTo L0
        Dim objUISettings As cUISettings

        objUISettings = mSettings.objUISettings

        lvExistingFiles.Columns(0).Width = objUISettings.PdfFileInsertion_Existing_Name

        lvExistingFiles.Columns(1).Width = objUISettings.PdfFileInsertion_Existing_Size

        lvExistingFiles.Columns(2).Width = objUISettings.PdfFileInsertion_Existing_Desc

        lvNewFiles.Columns(0).Width = objUISettings.PdfFileInsertion_New_Name

        lvNewFiles.Columns(1).Width = objUISettings.PdfFileInsertion_New_Size

        lvNewFiles.Columns(2).Width = objUISettings.PdfFileInsertion_New_Desc

        lvNewFiles.Columns(3).Width = objUISettings.PdfFileInsertion_New_Location


        ' Only the local reference is cleared; the shared settings object in mSettings stays in
        ' place for later reads.
        objUISettings = Nothing

        SetupToolTips()

        Me.Text = mGlobal.TOOLBARNAME & " : " & "Embed, Extract, Remove Files in PDF"

Exit_line:
        Exit Sub

L0:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmEmbedFiles.InitializeUISettings")
        GoTo Exit_line
    End Sub

    ''' <summary>
    ''' Tooltip texts for every button and both lists; an error here is only logged, and the form
    ''' stays usable.
    ''' </summary>
    Private Sub SetupToolTips()
        On Error GoTo L0
        With TT

            .SetToolTip(cbSave, "Extract the selected files from the PDF to your computer disk/drive")

            .SetToolTip(cbSaveAll, "Extract all the files from the PDF to your computer disk/drive")

            .SetToolTip(cbDelete, "Remove the selected file permanently from the PDF file")

            .SetToolTip(lvExistingFiles, "The list of attachment files that are embedded in the PDF file in their original format")

            .SetToolTip(cbAddDescription, "Add or edit the description of the selected file to be embedded into the PDF file")

            .SetToolTip(cbDeleteNew, "Remove the selected files from the queue of files to be embedded into the PDF file")

            .SetToolTip(cbChooseFiles, "Choose the document files from your computer to be inserted into the PDF file")

            .SetToolTip(lvNewFiles, "The list of files that you had chosen for embedding in original format into the PDF file")

            .SetToolTip(cmdSave, "Embed the files from the queue list into the PDF file and save it")

            .SetToolTip(cmdExit, "Cancel and exit the application")
        End With
Exit_line:
        Exit Sub
L0:     mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmEmbedFiles.SetupToolTips")
        GoTo Exit_line
    End Sub
    ''' <summary>
    ''' Mirror of InitializeUISettings: copies the current column widths back into the same seven
    ''' properties and then persists them, so resized columns come back next time. Both cmdSave and
    ''' cmdExit call it.
    ''' </summary>
    Private Sub SaveUISetting()
        On Error GoTo L0
        Dim objUISettings As cUISettings

        objUISettings = mSettings.objUISettings

        objUISettings.PdfFileInsertion_Existing_Name = lvExistingFiles.Columns(0).Width

        objUISettings.PdfFileInsertion_Existing_Size = lvExistingFiles.Columns(1).Width

        objUISettings.PdfFileInsertion_Existing_Desc = lvExistingFiles.Columns(2).Width

        objUISettings.PdfFileInsertion_New_Name = lvNewFiles.Columns(0).Width

        objUISettings.PdfFileInsertion_New_Size = lvNewFiles.Columns(1).Width

        objUISettings.PdfFileInsertion_New_Desc = lvNewFiles.Columns(2).Width

        objUISettings.PdfFileInsertion_New_Location = lvNewFiles.Columns(3).Width

        objUISettings = Nothing

        ' Persists the file-insertion settings, which also hold the last open and save folders
        ' that other methods of this form set.
        mSettings.objUISettings.SaveUIFileInsertion()
Exit_line:
        Exit Sub
L0:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmEmbedFiles.SaveUISetting")
        GoTo Exit_line
    End Sub

    ''' <summary>
    ''' Rebuilds the existing-files list from document.EmbeddedFiles. Each item's Name is its
    ''' zero-based position in that collection (0, 1, 2...), which the extract and remove methods
    ''' turn back into an index with CInt and ElementAt. It must therefore be re-run after any
    ''' change to the collection so that names and positions stay in step.
    ''' </summary>
    Private Sub ShowExistingFilesfromPdf()
        On Error GoTo L0

        Dim inti As Integer = 0
        Dim strType As String = ""

        Dim ico As System.Drawing.Icon
        Dim lvItem As ListViewItem = Nothing
        Dim intFilesCount As Integer = 0

        lvExistingFiles.Items.Clear()
        ' Clearing the shared image list also drops the icons used by lvNewFiles, which the loop
        ' below restores.
        ilFiles.Images.Clear()

        ' ilFiles is shared with lvNewFiles, so the icons of queued files are put back.
        On Error Resume Next
        ' A queued item's ImageKey is its extension, so one icon per extension is restored.
        For Each newItem As ListViewItem In lvNewFiles.Items
            If Not ilFiles.Images.ContainsKey(newItem.ImageKey) Then
                ico = Nothing
                ico = FileAssociatedIcon.GetIconForExtension(newItem.ImageKey, ShellIconSize.SmallIcon)
                ilFiles.Images.Add(newItem.ImageKey, ico.ToBitmap())
                If ico IsNot Nothing Then ico.Dispose()
            End If
        Next
        ' Any error from the icon lookup is discarded here, so a missing icon only leaves items
        ' without an image.
        Err.Clear()
        On Error GoTo L0

        ' The count is shown even when it is zero, for example 'report.pdf (0 files)'.
        intFilesCount = document.EmbeddedFiles.Count

        lblPdf.Text = fncGetFileName(PdfFile) & " (" & intFilesCount & " files)"

        If intFilesCount > 0 Then
            'mPDFAttachment.fncGetAttachmentsFromLastSelectedPage is not safe to use as the desired page selected from bookmark tree may not be touched yet to retrieve the annotations
            For Each item As Object In document.EmbeddedFiles
                ' Each entry of EmbeddedFiles is read late-bound as a key/value pair, and its
                ' Value holds the file specification with the name, description and embedded data.
                Dim pdfItem As PdfFileSpecification = item.Value

                With pdfItem.EmbeddedFile

                    'Get the lvItem extension type and check from list 
                    strType = GetExtensionNameFromFileName(pdfItem.Name)

                    ' Icons are cached per extension, so two .docx attachments look up the shell
                    ' icon only once.
                    If Not ilFiles.Images.ContainsKey(strType) Then
                        On Error Resume Next
                        'Add a default icon at this position at first
                        ico = Nothing
                        ico = FileAssociatedIcon.GetIconForExtension(strType, ShellIconSize.SmallIcon)
                        ilFiles.Images.Add(strType, ico.ToBitmap())
                        If ico IsNot Nothing Then ico.Dispose()

                        Err.Clear()
                        On Error GoTo L0

                    End If

                    ' The key CStr(inti) is the position later used by ElementAt, and the third
                    ' argument picks the cached icon by extension.
                    lvItem = lvExistingFiles.Items.Add(CStr(inti), pdfItem.Name, strType)

                    ' Size column, formatted from the embedded file's byte count.
                    lvItem.SubItems.Add(GetFileSizeFromBytes(.Size.Value))

                    lvItem.SubItems.Add(pdfItem.Description)

                    inti = inti + 1
                End With

            Next ' each attachment
        End If
Exit_line:
        Exit Sub

L0:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmEmbedFiles.ShowExistingFilesfromPdf")
        GoTo Exit_line
    End Sub

    ''' <summary>
    ''' Embeds every queued file that still exists on disk, using its path (the item key) and the
    ''' description in subitem 2, then saves the PDF in place. A file whose Add fails is skipped
    ''' without a message and is not counted.
    ''' </summary>
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        On Error GoTo L0

        Dim pdfItem As PdfFileSpecification = Nothing

        If document Is Nothing Then
            Exit Sub
        End If

        ' With nothing queued the handler returns at once, so the form and the document both stay
        ' open.
        If lvNewFiles.Items Is Nothing Then
            Exit Sub
        Else
            If lvNewFiles.Items.Count = 0 Then
                Exit Sub
            End If
        End If

        Dim intCount As Integer = 0
        Dim strDesc As String = ""

        For Each LvItem As ListViewItem In lvNewFiles.Items
            If My.Computer.FileSystem.FileExists(LvItem.Name) Then
                pdfItem = Nothing
                On Error Resume Next
                ' Errors from Add are swallowed so that one bad file does not stop the others;
                ' pdfItem then stays Nothing.
                pdfItem = document.EmbeddedFiles.Add(LvItem.Name).Value

                Err.Clear()

                On Error GoTo L0

                If Not pdfItem Is Nothing Then
                    intCount = intCount + 1
                    strDesc = LvItem.SubItems.Item(2).Text
                    pdfItem.Description = strDesc
                End If
            End If
        Next

        ' Example: with three queued files, one of which was deleted from disk after queuing,
        ' intCount is 2 and the message reads '2 files inserted into report.pdf successfully'.
        ' When none is inserted nothing is saved, but the document is still closed below.
        If intCount > 0 Then
            ' Makes viewers open with the attachments panel showing, so the new files are visible.
            document.PageMode = PdfPageMode.UseAttachments
            document.Save()
            DisplayMessageInfo(intCount & " files inserted into " & fncGetFileName(PdfFile) & " successfully")

        End If


        ' The form is finished with the document after this point; a later click exits early at
        ' the Nothing check.
        If Not document Is Nothing Then

            document.Close()
            document = Nothing
        End If


        SaveUISetting()

        ' Setting DialogResult closes a modal form and tells the caller that embedding ran.
        Me.DialogResult = DialogResult.OK

Exit_line:
        Exit Sub

L0:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmEmbedFiles.cmdSave_Click")
        GoTo Exit_line
    End Sub
    ''' <summary>
    ''' Lets the user pick several files, queues the allowed ones and reports the banned ones
    ''' together. The folder of the first picked file is remembered for the next dialog.
    ''' </summary>
    Private Sub cbChooseFiles_Click(sender As Object, e As EventArgs) Handles cbChooseFiles.Click
        On Error GoTo L0

        Dim strIFile As String

        With OFD
            .Filter = "All file (*.*)|*.*"
            .Multiselect = True
            .FilterIndex = 0

            strRecentOpenedFolder = mSettings.objUISettings.PdfFileInsertion_LastOpenFolderUsed

            If My.Computer.FileSystem.DirectoryExists(strRecentOpenedFolder) Then
                .InitialDirectory = strRecentOpenedFolder
            End If


            Dim strFinalFile As String = ""

            If .ShowDialog = DialogResult.OK Then
                If .FileNames.Count > 0 Then

                    strRecentOpenedFolder = fncGetFolderPath(.FileNames(0))

                    For Each strIFile In .FileNames
                        If mFileExtension.IsBannedFileFormat(strIFile) = False Then
                            AddNewFileToList(strIFile)
                        Else
                            ' Banned names are joined one per line into a single message, which is
                            ' shown after the loop.
                            If strFinalFile = "" Then
                                strFinalFile = fncGetFileName(strIFile)
                            Else
                                strFinalFile = strFinalFile & vbNewLine & fncGetFileName(strIFile)
                            End If
                        End If
                    Next

                    ' Counts are taken from the list itself, so a file already in the queue and
                    ' skipped by AddNewFileToList is not counted twice.
                    lblWarning.Text = lvNewFiles.Items.Count & " files in the queue for insertion."

                    cbChooseFiles.Tag = strRecentOpenedFolder

                    lblEmbedFiles.Text = "Insert new files to " & fncGetFileName(PdfFile) & " (" & lvNewFiles.Items.Count & ")"

                    mSettings.objUISettings.PdfFileInsertion_LastOpenFolderUsed = strRecentOpenedFolder



                    If strFinalFile <> "" Then
                        MsgBox("The following files are not supported for insertion into PDF document as attachments:" & vbNewLine & vbNewLine & strFinalFile, MsgBoxStyle.Critical)
                    End If
                End If
            End If


        End With
Exit_line:
        Exit Sub

L0:     mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmEmbedFiles.cbChooseFile_Click")
        GoTo Exit_line

    End Sub

    ''' <summary>
    ''' Adds one disk file to the queue keyed by its full path, so picking the same file twice
    ''' leaves a single entry. The subitems are size, an empty description and the folder, in the
    ''' order that cmdSave and AddDescriptionToFile rely on (description at index 2).
    ''' </summary>
    Private Sub AddNewFileToList(strFile As String)
        On Error GoTo L0
        Dim strType As String = ""

        Dim ico As System.Drawing.Icon = Nothing
        Dim lvItem As ListViewItem = Nothing

        If lvNewFiles.Items.ContainsKey(strFile) = False Then
            strType = GetExtensionNameFromFileName(strFile)


            ' Each extension gets its icon only once, shared with the existing-files list.
            If Not ilFiles.Images.ContainsKey(strType) Then
                On Error Resume Next
                'Add a default icon at this position at first
                ico = FileAssociatedIcon.GetIconForExtension(strType, ShellIconSize.SmallIcon)
                ilFiles.Images.Add(strType, ico.ToBitmap())
                If ico IsNot Nothing Then ico.Dispose()

                Err.Clear()

            End If

            ' Restored outside the If so that it also applies when the icon was already cached.
            On Error GoTo L0

            ' FileInfo is only used to read the byte length for the size column.
            Dim fil As New IO.FileInfo(strFile)

            lvItem = lvNewFiles.Items.Add(strFile, fncGetFileName(strFile), strType)
            lvItem.Checked = True
            lvItem.SubItems.Add(GetFileSizeFromBytes(fil.Length))
            ' Tag keeps the full path as well; cmdSave reads the path from Name instead.
            lvItem.Tag = strFile
            lvItem.SubItems.Add("")
            lvItem.SubItems.Add(fncGetFolderPath(strFile))
        End If
Exit_line:
        Exit Sub

L0:     mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmEmbedFiles.AddNewFileToList")
        GoTo Exit_line
    End Sub

    ''' <summary>
    ''' Cancels the form: saves the column widths, closes the document without embedding the queued
    ''' files, and returns Cancel to the caller.
    ''' </summary>
    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        On Error GoTo L0

        SaveUISetting()

        If Not document Is Nothing Then

            document.Close()
            document = Nothing
        End If

        Me.DialogResult = DialogResult.Cancel

Exit_line:
        Exit Sub
L0:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmEmbedFiles.cmdExit_Click")
        GoTo Exit_line
    End Sub

    Private Sub cbSave_Click(sender As Object, e As EventArgs) Handles cbSave.Click
        SaveSelectedFiles()
    End Sub

    ''' <summary>
    ''' Extracts the selected attachments. A single selection asks for a file name in a save dialog,
    ''' while several selections ask for a folder and derive each name from its attachment. In both
    ''' cases the list item's Name gives the position in document.EmbeddedFiles.
    ''' </summary>
    Private Sub SaveSelectedFiles()
        On Error GoTo L0


        If lvExistingFiles.SelectedItems Is Nothing Then
            Exit Sub
        Else
            If lvExistingFiles.SelectedItems.Count > 0 Then

                Dim strDefaultFolder As String = mSettings.objUISettings.PdfFileInsertion_LastSaveFolderUsed

                Dim LvItem As ListViewItem = Nothing

                If lvExistingFiles.SelectedItems.Count = 1 Then
                    LvItem = lvExistingFiles.SelectedItems(0)
                    Dim strFileName As String = ""
                    Dim bolContinue As Boolean = True

                    ' The attachment's own name is offered as the default file name.
                    SFD.FileName = LvItem.Text
                    SFD.Filter = "All files (*.*)|*.*"
                    If My.Computer.FileSystem.DirectoryExists(strDefaultFolder) Then
                        SFD.InitialDirectory = strDefaultFolder
                    End If

                    If SFD.ShowDialog = DialogResult.OK Then
                        If SFD.FileName <> "" Then
                            strFileName = SFD.FileName
                        Else
                            bolContinue = False
                        End If
                    Else
                        bolContinue = False
                    End If

                    ' Cancel or an empty name leaves the method without writing anything or
                    ' updating the save folder.
                    If bolContinue = False Then
                        Exit Sub
                    End If

                    Dim pdfAtt As PdfFileSpecification = Nothing

                    ' Looks up the attachment by the item's Name; for example, the third listed
                    ' attachment has Name '2' and maps to ElementAt(2).
                    pdfAtt = document.EmbeddedFiles.ElementAt(CInt(LvItem.Name)).Value

                    If Not pdfAtt Is Nothing Then
                        With pdfAtt.EmbeddedFile
                            ' FileMode.Create writes a new file or truncates an existing one, and
                            ' the embedded bytes are copied unchanged.
                            Using stream As Stream = .OpenRead()

                                ' Save embedded file on disk.
                                Using fileStream As New FileStream(strFileName, FileMode.Create)

                                    stream.CopyTo(fileStream)

                                End Using
                            End Using
                        End With

                    End If

                    ' The chosen file's folder becomes the default for the next extraction.
                    strDefaultFolder = fncGetFolderPath(strFileName)
                    mSettings.objUISettings.PdfFileInsertion_LastSaveFolderUsed = strDefaultFolder

                Else
                    ' Used only when two or more items are selected.
                    FBD.ShowNewFolderButton = True

                    If My.Computer.FileSystem.DirectoryExists(strDefaultFolder) Then
                        FBD.SelectedPath = strDefaultFolder
                    End If
                    FBD.Description = "Choose the destination folder to save the selected files"

                    If FBD.ShowDialog() = DialogResult.OK Then
                        strDefaultFolder = FBD.SelectedPath
                        Dim pdfAtt As PdfFileSpecification = Nothing
                        Dim strFileName As String = ""

                        If document.EmbeddedFiles.Count > 0 Then
                            For Each LvItem In lvExistingFiles.SelectedItems

                                pdfAtt = document.EmbeddedFiles.ElementAt(CInt(LvItem.Name)).Value

                                If Not pdfAtt Is Nothing Then
                                    With pdfAtt.EmbeddedFile

                                        ' The path is the trimmed folder passed through
                                        ' fncClearEndSlash, then a backslash, then the attachment
                                        ' name run through GetValidWindowsFileName.
                                        ' GetFileNamePathWithoutOverwriting is applied before the
                                        ' write.
                                        strFileName = fncClearEndSlash(Trim(strDefaultFolder)) & "\" & GetValidWindowsFileName(pdfAtt.Name)
                                        strFileName = GetFileNamePathWithoutOverwriting(strFileName)

                                        Using stream As Stream = .OpenRead()

                                            ' Save embedded file on disk.
                                            Using fileStream As New FileStream(strFileName, FileMode.Create)

                                                stream.CopyTo(fileStream)

                                            End Using
                                        End Using

                                    End With

                                End If

                            Next
                            ' The folder is remembered only after the whole loop has finished.
                            mSettings.objUISettings.PdfFileInsertion_LastSaveFolderUsed = strDefaultFolder
                        End If
                    End If
                End If

            End If


        End If


Exit_line:
        Exit Sub
L0:     mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmEmbedFiles.SaveSelectedFiles")
        GoTo Exit_line
    End Sub


    Private Sub cbDelete_Click(sender As Object, e As EventArgs) Handles cbDelete.Click
        DeleteSelectedFileFromPdf()
    End Sub

    ''' <summary>
    ''' Removes one selected attachment after a Yes confirmation and saves the PDF at once, so the
    ''' removal reaches disk immediately. With several items selected nothing is removed.
    ''' </summary>
    Private Sub DeleteSelectedFileFromPdf()
        On Error GoTo L0
        Dim intCount As Integer = 0

        If lvExistingFiles.SelectedItems Is Nothing Then
            Exit Sub
        End If

        If lvExistingFiles.SelectedItems.Count > 0 Then
            Dim LvItem As ListViewItem = Nothing


            If lvExistingFiles.SelectedItems.Count = 1 Then
                LvItem = lvExistingFiles.SelectedItems(0)


                Dim intReply As MsgBoxResult = MsgBox("Are you sure you want to remove the attachment '" & LvItem.Text & "' permanently from " & fncGetFileName(PdfFile) & "?" & vbNewLine & vbNewLine & "NOTE: This action can't be undone", MsgBoxStyle.Question Or MsgBoxStyle.YesNo)
                If intReply = MsgBoxResult.Yes Then
                    ' RemoveAt shifts the later attachments down by one, so the list is rebuilt
                    ' straight after the save to renumber the item names.
                    document.EmbeddedFiles.RemoveAt(CInt(LvItem.Name))
                    document.Save()

                    ShowExistingFilesfromPdf()
                End If

            End If

        End If
        ' Refreshes the count label on every path that reaches here, including when nothing was
        ' removed.
        intCount = document.EmbeddedFiles.Count

        lblPdf.Text = fncGetFileName(PdfFile) & " (" & intCount & " files)"

Exit_line:
        Exit Sub

L0:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmEmbedFiles.DeleteSelectedFileFromPdf")
        GoTo Exit_line
    End Sub

    Private Sub cbSaveAll_Click(sender As Object, e As EventArgs) Handles cbSaveAll.Click
        SaveAllFilesFromPdf()
    End Sub

    ''' <summary>
    ''' Does the same extraction as the multi-select branch of SaveSelectedFiles, but over every
    ''' listed attachment.
    ''' </summary>
    Private Sub SaveAllFilesFromPdf()


        On Error GoTo L0

        If lvExistingFiles.Items Is Nothing Then
            Exit Sub
        End If

        ' The folder dialog is not shown when the list is empty.
        If lvExistingFiles.Items.Count > 0 Then
            Dim strDefaultFolder As String = mSettings.objUISettings.PdfFileInsertion_LastSaveFolderUsed

            Dim LvItem As ListViewItem = Nothing

            FBD.ShowNewFolderButton = True

            If My.Computer.FileSystem.DirectoryExists(strDefaultFolder) Then
                FBD.SelectedPath = strDefaultFolder
            End If
            FBD.Description = "Choose the destination folder to save all the files to"

            If FBD.ShowDialog() = DialogResult.OK Then
                strDefaultFolder = FBD.SelectedPath
                Dim pdfAtt As PdfFileSpecification = Nothing
                Dim strFileName As String = ""

                If document.EmbeddedFiles.Count > 0 Then
                    For Each LvItem In lvExistingFiles.Items

                        ' Each item's Name is mapped back to its position in EmbeddedFiles, as in
                        ' SaveSelectedFiles.
                        pdfAtt = document.EmbeddedFiles.ElementAt(CInt(LvItem.Name)).Value

                        If Not pdfAtt Is Nothing Then
                            With pdfAtt.EmbeddedFile

                                strFileName = fncClearEndSlash(Trim(strDefaultFolder)) & "\" & GetValidWindowsFileName(pdfAtt.Name)
                                strFileName = GetFileNamePathWithoutOverwriting(strFileName)

                                Using stream As Stream = .OpenRead()

                                    ' Save embedded file on disk.
                                    Using fileStream As New FileStream(strFileName, FileMode.Create)

                                        stream.CopyTo(fileStream)

                                    End Using
                                End Using

                            End With
                        End If

                    Next
                    ' The chosen folder is saved as the default for the next extraction.
                    mSettings.objUISettings.PdfFileInsertion_LastSaveFolderUsed = strDefaultFolder
                End If
            End If

        End If

Exit_line:
        Exit Sub

L0:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmEmbedFiles.SaveAllFilesFromPdf")
        GoTo Exit_line
    End Sub

    Private Sub ExtractAndSaveSelectedFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExtractAndSaveSelectedFileToolStripMenuItem.Click
        SaveSelectedFiles()
    End Sub

    Private Sub ExtractAllFilesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExtractAllFilesToolStripMenuItem.Click
        SaveAllFilesFromPdf()
    End Sub

    Private Sub RemoveSelectedFileFromPDFToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveSelectedFileFromPDFToolStripMenuItem.Click
        DeleteSelectedFileFromPdf()
    End Sub

    ''' <summary>
    ''' Drops the selected entries from the queue only; the PDF itself is untouched. The labels then
    ''' show the remaining count, or revert to the plain title when the queue is empty.
    ''' </summary>
    Private Sub cbDeleteNew_Click(sender As Object, e As EventArgs) Handles cbDeleteNew.Click
        On Error GoTo L0

        If lvNewFiles.SelectedItems Is Nothing Then
            Exit Sub
        Else
            If lvNewFiles.SelectedItems.Count > 0 Then
                For Each LvItem As ListViewItem In lvNewFiles.SelectedItems
                    LvItem.Remove()
                Next
                If lvNewFiles.Items.Count = 0 Then
                    lblWarning.Text = ""
                    lblEmbedFiles.Text = "Insert new files to " & fncGetFileName(PdfFile)
                Else
                    lblWarning.Text = lvNewFiles.Items.Count & " files in the queue for insertion."
                    lblEmbedFiles.Text = "Insert new files to " & fncGetFileName(PdfFile) & " (" & lvNewFiles.Items.Count & ")"
                End If
            End If
        End If
Exit_line:
        Exit Sub
L0:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmEmbedFiles.cbDeleteNew_Click")
        Exit Sub
    End Sub


    Private Sub cbAddDescription_Click(sender As Object, e As EventArgs) Handles cbAddDescription.Click
        AddDescriptionToFile()
    End Sub

    ''' <summary>
    ''' Edits the description of the single selected queued file; cmdSave writes that subitem 2 text
    ''' into the PDF.
    ''' </summary>
    Private Sub AddDescriptionToFile()

        On Error GoTo L0

        If lvNewFiles.SelectedItems Is Nothing Then

            Exit Sub
        End If

        If lvNewFiles.SelectedItems.Count = 1 Then
            Dim LvItem As ListViewItem = Nothing

            LvItem = lvNewFiles.SelectedItems(0)
            Dim strNewDesc As String = LvItem.SubItems.Item(2).Text

            ' A blank default is replaced by a space, so pressing OK without typing returns a
            ' non-empty value, while Cancel returns an empty string.
            If strNewDesc = "" Then
                strNewDesc = " "
            End If

            strNewDesc = InputBox("Add a few description on the file '" & LvItem.Text & "'", "Add Description to Embedded File", strNewDesc)

            ' An empty result is treated as Cancel and leaves the description as it was.
            If strNewDesc <> "" Then
                LvItem.SubItems.Item(2).Text = strNewDesc
            End If
        End If
Exit_line:
        Exit Sub
L0:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmEmbedFiles.cbAddDescription_Click")
        GoTo Exit_line
    End Sub


    ''' <summary>
    ''' Ctrl+A selects all queued files, Ctrl+Z clears the selection, and Delete removes the
    ''' selected files from the queue.
    ''' </summary>
    Private Sub lvNewFiles_KeyDown(sender As Object, e As KeyEventArgs) Handles lvNewFiles.KeyDown
        On Error GoTo L0
        If e.KeyCode = Keys.A And e.Control = True Then
            If lvNewFiles.Items.Count > 0 Then
                For Each Litem As ListViewItem In lvNewFiles.Items
                    Litem.Selected = True
                Next
            End If
        ElseIf e.KeyCode = Keys.Z And e.Control = True Then
            If lvNewFiles.Items.Count > 0 Then
                For Each Litem As ListViewItem In lvNewFiles.Items
                    Litem.Selected = False
                Next
            End If
        ElseIf e.KeyCode = Keys.Delete Then
            RemoveSelectedFilesfromList()
        End If
Exit_line:
        Exit Sub
L0:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmEmbedFiles.lvFiles_KeyDown")
        GoTo Exit_line
    End Sub

    ''' <summary>
    ''' Removes the selected queued files and refreshes the count labels in the same way as
    ''' cbDeleteNew_Click; the PDF is not changed.
    ''' </summary>
    Private Sub RemoveSelectedFilesfromList()
        On Error GoTo L0
        If lvNewFiles.SelectedItems.Count > 0 Then

            Dim LvItem As ListViewItem = Nothing
            Dim strName As String = ""

            If lvNewFiles.SelectedItems.Count = 1 Then
                LvItem = lvNewFiles.SelectedItems(0)

                LvItem.Remove()
            Else
                Dim strItem As New List(Of String)

                For Each LvItem In lvNewFiles.SelectedItems
                    strName = LvItem.Name

                    strItem.Add(strName)
                Next

                If strItem.Count > 0 Then

                    For Each LvItem In lvNewFiles.SelectedItems
                        LvItem.Remove()
                    Next

                End If

            End If

            If lvNewFiles.Items.Count = 0 Then
                lblWarning.Text = ""
                lblEmbedFiles.Text = "Insert new files to " & fncGetFileName(PdfFile)
            Else
                lblWarning.Text = lvNewFiles.Items.Count & " files in the queue for insertion."
                lblEmbedFiles.Text = "Insert new files to " & fncGetFileName(PdfFile) & " (" & lvNewFiles.Items.Count & ")"
            End If
        End If
Exit_line:
        Exit Sub
L0:
        mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmEmbedFiles.RemoveSelectedFilesfromList")
        GoTo Exit_line
    End Sub

    Private Sub RemoveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveToolStripMenuItem.Click
        RemoveSelectedFilesfromList()
    End Sub

    Private Sub AddDescriptionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AddDescriptionToolStripMenuItem.Click
        AddDescriptionToFile()
    End Sub

    ''' <summary>
    ''' Empty handler; selecting an item does nothing by itself.
    ''' </summary>
    Private Sub lvExistingFiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvExistingFiles.SelectedIndexChanged

    End Sub

    Private Sub lvNewFiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvNewFiles.SelectedIndexChanged

    End Sub
End Class
