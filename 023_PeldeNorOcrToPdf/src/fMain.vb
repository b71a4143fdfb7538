' Main window of the OCR tool: it builds a queue of scanned PDF and image files from the file
' dialog, a folder picker or drag and drop, and then hands that queue to a modal progress form
' that runs the OCR. Every add path goes through AddFileToList, which rejects missing or
' already-listed files and PDFs that IsPdfScanned refuses. The new rows are collected and added to
' lvFiles in one AddRange call, then re-sorted and recounted. Column widths, sort column, window
' size and the last source and destination folders are held in the shared objUISettings object; it
' is read on Load and written on closing. The chosen files, language, output type and destination
' reach the OCR step through shared module-level values that OcrToPdfWordText sets before it opens
' fProgress.
Imports System.IO

Public Class fMain
    ''' <summary>
    ''' Column the list is currently sorted by. Its header text carries a "&gt; " or "&lt; " prefix
    ''' that marks the direction, and SaveUISettings reads that prefix back when it stores the sort
    ''' order.
    ''' </summary>
    Private m_SortingColumn As ColumnHeader = Nothing
    ''' <summary>
    ''' Set by the cancel button while a batch of files is loading. The loading loops call
    ''' Application.DoEvents, so the click is handled in the middle of the loop and the flag is seen
    ''' on the next file.
    ''' </summary>
    Dim blnCancelLoading As Boolean = False
    ''' <summary>
    ''' Tested by lvFiles_MouseMove before it removes dragged items after a Move drop, and reset to
    ''' Nothing once they are removed.
    ''' </summary>
    Dim hitItem As ListViewItem = Nothing
#Region "File Open and List"

    Private Sub cmdOpen_Click(sender As Object, e As EventArgs) Handles cmdAddFiles.Click
        On Error GoTo ErrLabel
        Dim strFiles() As String = Nothing
        Dim strFolder As String = ""
        Dim strFilter As String = ""

        ' The filter lists both spellings for JPEG and TIFF. It matches the extensions that
        ' AddFolder accepts when it scans a folder.
        strFilter = "Supported Files (PDF, PNG, JPG, TIF, BMP, GIF)|*.pdf;*.png;*.jpg;*.jpeg;*.tiff;*.tif;*.bmp;*.gif"
        ' OpenFileFromDisk returns Nothing when the dialog is cancelled or raises an error, so
        ' that case is checked before Count.
        strFiles = OpenFileFromDisk(strFilter)
        If Not strFiles Is Nothing Then
            If strFiles.Count = 0 Then Exit Sub
            ListFilesInLV(strFiles)
            Me.lblFolderName.Text = "List of scanned PDF or Image files to be OCR-ed to PDF (" & Me.lvFiles.Items.Count & ")"
            Me.lblPSTsOpened.Text = "Files in Queue List : " & Me.lvFiles.Items.Count
        End If
        Exit Sub
ErrLabel:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileOI.cmdOpen_Click")
    End Sub
    ''' <summary>
    ''' Loads a batch of paths with a progress bar and a cancel button. Rows are gathered in a local
    ''' list and added with one AddRange after the loop, so the ListView is updated once and not
    ''' once per file.
    ''' </summary>
    Private Sub ListFilesInLV(strFiles() As String)
        On Error GoTo ErrLabel
        ' The flag is cleared at the start so that a cancel from an earlier load does not stop
        ' this one at once.
        blnCancelLoading = False
        Dim intCount As Integer = 0
        Dim intLvCount As Integer = Me.lvFiles.Items.Count
        intCount = strFiles.Count

        If intCount > 0 Then
            ' The progress maximum equals the number of paths, and intJ1 advances once per path
            ' whether or not a row was made. For example, 5 paths with 2 rejected still bring the
            ' bar to 5 of 5.
            Me.pbLoadingFolder.Maximum = intCount
            Me.pbLoadingFolder.Visible = True
            Me.lblLoadingFolder.Visible = True
            Me.cbCancelLoading.Visible = True

            Dim intJ1 As Integer = 0

            Dim objItem As ListViewItem = Nothing
            Dim objListItems As New List(Of ListViewItem)
            Dim intNotScannedPdf As Integer = 0

            For Each strFile As String In strFiles

                objItem = AddFileToList(strFile, intNotScannedPdf)
                If Not objItem Is Nothing Then
                    objListItems.Add(objItem)
                    intLvCount += 1
                End If
                ' Cancel is checked after the current file has been handled. The rows built so far
                ' are still added below.
                If blnCancelLoading = True Then Exit For
                intJ1 += 1
                Me.pbLoadingFolder.Value = intJ1
                Application.DoEvents()
            Next
            If objListItems.Count > 0 Then
                Me.lvFiles.Items.AddRange(objListItems.ToArray)
                objListItems.Clear()
                objListItems = Nothing
            End If

            Me.pbLoadingFolder.Visible = False
            Me.lblLoadingFolder.Visible = False
            Me.cbCancelLoading.Visible = False

            ' A new batch goes in at the end of the list, so the saved sort column is applied
            ' again after the AddRange.
            If m_SortingColumn IsNot Nothing Then
                SortListViewByColumn(Me.lvFiles, m_SortingColumn, m_SortingColumn.Index)
            End If
            UpdateCount()
            ' AddFileToList adds one to this counter through ByRef for each PDF it turns away, so
            ' one message covers the whole batch.
            If intNotScannedPdf > 0 Then
                MsgBox("Some PDF files (" & intNotScannedPdf & ") are not added as they don't appear to be scanned document or are password protected ", vbInformation, Nothing)
            End If
        End If
        Exit Sub
ErrLabel:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileOI.ListEmailsInLV")
    End Sub

    ''' <summary>
    ''' Lets the user pick a source folder, starting at the last one used. The choice is saved at
    ''' once, so it is kept even if loading fails.
    ''' </summary>
    Private Sub cmdAddFolders_Click(sender As Object, e As EventArgs) Handles cmdAddFolders.Click

        On Error GoTo ErrLabel

        Dim strSelectedFolder As String = ""


        If My.Computer.FileSystem.DirectoryExists(objUISettings.FolderSourceFolder) Then
            FBD.SelectedPath = objUISettings.FolderSourceFolder
        End If
        FBD.ShowNewFolderButton = False
        FBD.Description = "Choose a folder from your disk where your PDF files are located."

        If FBD.ShowDialog = Windows.Forms.DialogResult.OK Then
            strSelectedFolder = FBD.SelectedPath
            objUISettings.FolderSourceFolder = strSelectedFolder
            objUISettings.SaveUICommon()
            AddFolder(strSelectedFolder)
        End If

        Exit Sub
ErrLabel:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.cmdAddFolders_Click")

    End Sub
    ''' <summary>
    ''' Adds the supported files found directly in one folder; subfolders are not searched. Both the
    ''' folder button and drag and drop call it, and it adds its rows itself, so a dropped folder
    ''' shows up before the loose files dropped with it.
    ''' </summary>
    Private Sub AddFolder(strFolderPath As String)

        blnCancelLoading = False
        Dim intCount As Integer = 0
        Dim blnMultipleFolder As Boolean = False
        Dim arrExt As String() = New String() {".pdf", ".png", ".jpg", ".jpeg", ".tiff", ".tif", ".bmp", ".gif"} '// File extensions 
        ' The extension is lowercased before the lookup, so "SCAN.PDF" matches ".pdf". A file with
        ' no extension gets an empty string and is left out.
        Dim arrFiles As String() = System.IO.Directory.EnumerateFiles(strFolderPath, "*.*", IO.SearchOption.TopDirectoryOnly).Where(Function(file) arrExt.Contains(System.IO.Path.GetExtension(file).ToLower())).ToArray()

        intCount = arrFiles.Length
        If intCount > 0 Then
            Me.pbLoadingFolder.Maximum = intCount
            Me.pbLoadingFolder.Visible = True
            Me.lblLoadingFolder.Visible = True
            Me.cbCancelLoading.Visible = True

            Dim intLvCount As Integer = Me.lvFiles.Items.Count
            Dim intNotScannedPdf As Integer = 0
            Dim intJ As Integer = 0

            Dim objListItems As New List(Of ListViewItem)
            Dim objItem As ListViewItem = Nothing
            For Each strFile As String In arrFiles
                intLvCount += 1
                objItem = AddFileToList(strFile, intNotScannedPdf)
                If Not objItem Is Nothing Then
                    objListItems.Add(objItem)
                    intJ += 1
                    ' Here the bar only moves for files that were added. If 10 files are found and
                    ' 3 are rejected, the loading ends with the bar at 7 of 10.
                    Me.pbLoadingFolder.Value = intJ
                End If
                Application.DoEvents()
                ' Unlike ListFilesInLV, cancel is checked after DoEvents, so a click that is
                ' handled during this pass stops the loop before the next file.
                If blnCancelLoading = True Then Exit For
            Next

            If objListItems.Count > 0 Then
                Me.lvFiles.Items.AddRange(objListItems.ToArray)
            End If

            objListItems.Clear()
            objListItems = Nothing

            Me.pbLoadingFolder.Visible = False
            Me.lblLoadingFolder.Visible = False
            Me.cbCancelLoading.Visible = False
            If m_SortingColumn IsNot Nothing Then
                SortListViewByColumn(Me.lvFiles, m_SortingColumn, m_SortingColumn.Index)
            End If
            UpdateCount()
            If intNotScannedPdf > 0 Then
                MsgBox("Some PDF files (" & intNotScannedPdf & ") are not added as they don't appear to be scanned document or are password protected ", vbInformation, Nothing)
            End If

        End If

    End Sub
    ''' <summary>
    ''' Both labels show the ListView row count. Call it after any add or remove so the captions
    ''' stay in step with the queue.
    ''' </summary>
    Private Sub UpdateCount()
        On Error GoTo ErrLabel
        Me.lblPSTsOpened.Text = "Files in Queue List : " & Me.lvFiles.Items.Count
        Me.lblFolderName.Text = "List of scanned PDF or Image files to be OCR-ed to PDF (" & Me.lvFiles.Items.Count & ")"
        Exit Sub
ErrLabel:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.UpdateCount")

    End Sub
    ''' <summary>
    ''' Builds one row for a file, or returns Nothing when the file is missing, already listed, or a
    ''' PDF that IsPdfScanned rejects. The full path is the row's key, Name and Tag, and other code
    ''' depends on that. ContainsKey uses it to skip duplicates, UpdateFilesQueue and the OCR menu
    ''' item read the path from Name, and the icon is looked up by the extension without its dot.
    ''' </summary>
    Private Function AddFileToList(strFile As String, ByRef intNotScannedPdf As Integer) As ListViewItem
        On Error GoTo ErrLabel
        Dim objItem As ListViewItem = Nothing
        Dim objIcon As Drawing.Icon
        Dim strExt As String = ""
        Dim strExtWithoutDot As String = ""

        If My.Computer.FileSystem.FileExists(strFile) Then
            ' Exit Function here returns the default Nothing, so a file that is already in the
            ' list is skipped quietly and is not counted as a rejected PDF.
            If Me.lvFiles.Items.ContainsKey(strFile) = True Then Exit Function
            If IsPdfFile(strFile) Then
                ' Only PDFs are checked for scanned content. Image files always go on to get a
                ' row.
                If Not IsPdfScanned(strFile) Then
                    intNotScannedPdf += 1
                    Return Nothing
                End If
            End If

            strExt = GetExtensionNameFromFileName(strFile)
            strExtWithoutDot = GetExtensionNameWithoutDotFromFileName(strFile)

            If Me.ilFiles.Images.ContainsKey(strExt) = False Then
                ' From here on, errors resume on the next line. A failure to get the shell icon is
                ' then caught by the Err.Number test below and the blank resource image is added
                ' instead.
                On Error Resume Next
                objIcon = FileAssociatedIcon.GetIconForExtension(strExt, ShellIconSize.SmallIcon)
                Me.ilFiles.Images.Add(strExtWithoutDot, objIcon)


                If Err.Number <> 0 Then
                    Me.ilFiles.Images.Add(strExtWithoutDot, My.Resources.Resource1.blank)
                End If
                ' The error is cleared so that a failed icon lookup is not taken as a fault later
                ' in the method.
                Err.Clear()
            End If

            Dim objFileInfo As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(strFile)

            ' The order of the sub-items must match the order in which ReadUISettings adds the
            ' columns: name, size, type, created, modified, folder. Sorting and the column headers
            ' depend on these positions.
            objItem = New ListViewItem(New String() {
                            fncGetFileName(strFile), '// File name
                            GetFileSizeFromBytes(objFileInfo.Length), '// File size
                            GetFileTypeInfo(strFile), '// File type
                            objFileInfo.CreationTime, '// Created
                            objFileInfo.LastWriteTime,
                            fncGetFolderPath(strFile)
                        })
            objItem.Tag = strFile
            objItem.Name = strFile
            objItem.ImageKey = strExtWithoutDot
            ' With this set to False, each sub-item can keep its own colours and font and does not
            ' take the row's style.
            objItem.UseItemStyleForSubItems = False
            With objItem.SubItems(1)

            End With
        End If

        Return objItem
ErrLabel:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.AddFileToList")
    End Function
    ''' <summary>
    ''' Shows the open dialog, starting in the last source folder. It returns the chosen paths, or
    ''' Nothing if the user cancels.
    ''' </summary>
    Public Function OpenFileFromDisk(strFilter As String) As String()
        On Error GoTo ErrLabel
        Dim arrFilePaths As String() = Nothing

        If My.Computer.FileSystem.DirectoryExists(objUISettings.FolderSourceFolder) Then
            OpenFileDialog1.InitialDirectory = objUISettings.FolderSourceFolder
        End If

        OpenFileDialog1.Filter = strFilter
        OpenFileDialog1.FileName = ""

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            arrFilePaths = OpenFileDialog1.FileNames
            Dim strPath As String = ""
            If arrFilePaths.Count > 0 Then
                ' The folder of the first selected file is saved as the new source folder, so the
                ' next open or add-folder dialog starts there.
                strPath = arrFilePaths(0)

                If My.Computer.FileSystem.FileExists(strPath) Then
                    objUISettings.FolderSourceFolder = fncGetFolderPath(strPath)
                    objUISettings.SaveUICommon()
                End If
            End If
        End If
        Return arrFilePaths

ErrLabel:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileOI.OpenFileFromDisk")
        Return Nothing
    End Function

#End Region
#Region "Shell Option Codes"
    ''' <summary>
    ''' ReadUISettings must run first. It creates objUISettings and adds the named columns, and the
    ''' sort column is then looked up by its saved name.
    ''' </summary>
    Private Sub fMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error GoTo ErrLabel

        ReadUISettings()
        Dim strOcrData As String '// Path to tessdata
        If m_SortingColumn Is Nothing Then
            If lvFiles.Columns.ContainsKey(objUISettings.SortingColumnName) Then
                m_SortingColumn = Me.lvFiles.Columns(objUISettings.SortingColumnName)
                If Not m_SortingColumn Is Nothing Then
                    Dim strArrow As String = ""
                    ' The saved order is mapped the other way round: a stored ">" makes the header
                    ' start with "< ", and a stored "<" makes it start with "> ". Any other value
                    ' leaves the header without a prefix.
                    If Trim(objUISettings.SortingColumnOrder) = ">" Then
                        strArrow = "< "
                    ElseIf Trim(objUISettings.SortingColumnOrder) = "<" Then
                        strArrow = "> "
                    End If
                    m_SortingColumn.Text = strArrow & m_SortingColumn.Text
                End If
            End If
        Else
            ' When a sort column is already set, this branch only swaps the direction prefix on
            ' its header.
            If m_SortingColumn.Text.StartsWith("> ") Then
                m_SortingColumn.Text = Replace(m_SortingColumn.Text, "> ", "< ")
            ElseIf m_SortingColumn.Text.StartsWith("< ") Then
                m_SortingColumn.Text = Replace(m_SortingColumn.Text, "< ", "> ")
            End If
        End If

        '// path to tessdata in the application folder 
        strOcrData = fncClearEndSlash(Path.GetDirectoryName(System.Reflection.Assembly.GetAssembly(My.Application.GetType()).Location)) & "\ocr_data"


        ' Each .traineddata file in ocr_data is one OCR language. Its base name, for example "eng"
        ' from "eng.traineddata", is turned into a display name by GetLangNameFromCode, and the
        ' names are added to the language box.
        If My.Computer.FileSystem.DirectoryExists(strOcrData) Then
            '// Check of languages 
            Dim Files() As String
            Files = Directory.GetFiles(strOcrData, "*.traineddata", SearchOption.TopDirectoryOnly)
            For Each file In Files
                cboLangs.Items.Add(GetLangNameFromCode(GetFileNameWithoutExtension(fncGetFileName(file))))
            Next

        End If
        ' English is selected as the default. If the folder is missing or has no English data, the
        ' box may show no valid choice.
        cboLangs.SelectedItem = "English"

        Exit Sub
ErrLabel:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileOI.fMain_Load")
    End Sub

    Private Sub fMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        SaveUISettings()
    End Sub

    ''' <summary>
    ''' Creates the shared settings object and loads it, sets the edition caption, adds the six
    ''' named columns with their saved widths, and restores the window size.
    ''' </summary>
    Private Sub ReadUISettings()
        On Error GoTo ErrLabel
        objUISettings = New cUISettings
        objUISettings.ReadUICommon()
        Dim strEdition As String = ""
        If blnRegistered Then
            strEdition = "REGISTERED EDITION"
        Else
            strEdition = "TRIAL EDITION"
        End If
        Dim strLabel As String = ""
        ' The remaining-days count is only shown for an unregistered copy in evaluation.
        If blnEval And blnRegistered = False Then
            strLabel = strEdition & " (" & intRemainingdays & " days remaining)"
        Else
            strLabel = strEdition
        End If
        Me.lblVersion.Text = strLabel
        Me.Text = "PeldeNor OCR to PDF - (" & fncAppVersion() & ") " & strEdition


        Dim intFile As Integer = objUISettings.Col_File
        Dim intType As Integer = objUISettings.Col_Type
        Dim intCreated As Integer = objUISettings.Col_Created
        Dim intModified As Integer = objUISettings.Col_Modified
        Dim intSize As Integer = objUISettings.Col_Size
        Dim intFolder As Integer = objUISettings.Col_Folder

        ' A width that was never saved reads as 0, which equals Nothing for an Integer, so the
        ' default is used. A saved File Name width of 0 becomes 200.
        If intFile = Nothing Then intFile = 200
        If intCreated = Nothing Then intCreated = 150
        If intModified = Nothing Then intModified = 150
        If intFolder = Nothing Then intFolder = 200
        If intSize = Nothing Then intSize = 100
        If intType = Nothing Then intType = 100
        With lvFiles
            ' The key of each column is also stored in its Tag. SaveUISettings finds the widths by
            ' these keys, and the sort column is saved by the column's Name.
            .Columns.Add("Col_File", "File Name", intFile).Tag = "Col_File"
            .Columns.Add("Col_Size", "Size", intSize).Tag = "Col_Size"
            .Columns.Add("Col_Type", "Type", intType).Tag = "Col_Type"
            .Columns.Add("Col_Created", "Created", intCreated).Tag = "Col_Created"
            .Columns.Add("Col_Modified", "Modified", intModified).Tag = "Col_Modified"
            .Columns.Add("Col_Folder", "Folder", intFolder).Tag = "Col_Folder"
        End With

        Dim intW As Integer = objUISettings.Form_Width
        Dim intH As Integer = objUISettings.Form_Height
        ' Saved sizes are raised to at least 800 by 500. A stored 640 by 480 opens as 800 by 500.
        If intW < 800 Then intW = 800
        If intH < 500 Then intH = 500
        Me.WindowState = objUISettings.WindowState
        ' A window saved as minimized opens as Normal and keeps its designer size. In any other
        ' state the clamped saved size is applied.
        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
        Else
            Me.Width = intW
            Me.Height = intH
        End If
        Exit Sub
ErrLabel:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileOI.ReadUISettings")
    End Sub
    ''' <summary>
    ''' Runs on FormClosing, so the current layout is saved each time the window closes.
    ''' </summary>
    Private Sub SaveUISettings()
        On Error GoTo ErrLabel

        objUISettings.Col_File = Me.lvFiles.Columns("Col_File").Width
        objUISettings.Col_Type = Me.lvFiles.Columns("Col_Type").Width
        objUISettings.Col_Created = Me.lvFiles.Columns("Col_Created").Width
        objUISettings.Col_Modified = Me.lvFiles.Columns("Col_Modified").Width
        objUISettings.Col_Size = Me.lvFiles.Columns("Col_Size").Width
        objUISettings.Col_Folder = Me.lvFiles.Columns("Col_Folder").Width
        If m_SortingColumn IsNot Nothing Then
            objUISettings.SortingColumnName = m_SortingColumn.Name
            If m_SortingColumn.Text.StartsWith("> ") Then
                ' The order is stored with a trailing space. fMain_Load trims it before comparing,
                ' so both forms load the same way.
                objUISettings.SortingColumnOrder = "> "
            ElseIf m_SortingColumn.Text.StartsWith("< ") Then
                objUISettings.SortingColumnOrder = "< "
            End If
        End If

        ' A minimized state is never stored, so the next start does not open minimized.
        If Not Me.WindowState = FormWindowState.Minimized Then
            objUISettings.WindowState = Me.WindowState
        End If
        ' The size is saved only in the Normal state, so a maximized or minimized window does not
        ' overwrite the last normal size.
        If Me.WindowState = FormWindowState.Normal Then
            objUISettings.Form_Width = Me.Width
            objUISettings.Form_Height = Me.Height
        End If
        objUISettings.SaveUICommon()
        Exit Sub
ErrLabel:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.SaveUISettings")
    End Sub

    ''' <summary>
    ''' Shared entry point for the PDF, Word and text buttons. It stores the output type and
    ''' language in shared values, resets the destination and the file queue, asks for an output
    ''' folder, fills the queue from the list, and then runs fProgress as a modal dialog while the
    ''' main window is hidden.
    ''' </summary>
    Private Sub OcrToPdfWordText(ocrTypeLocal As eOCR)

        On Error GoTo ErrLabel

        Dim objDialogResult As System.Windows.Forms.DialogResult

        ' The OCR is not started when IsValidCall returns False.
        If IsValidCall() = False Then Exit Sub
        OCRType = ocrTypeLocal
        SelectedOcrLanguage = cboLangs.Text
        DestinationFolder = ""
        strDestinationPdfaFile = ""
        ' The queue is emptied before anything else, so a run never carries paths over from an
        ' earlier run.
        objFilesCollection.Clear()

        If Me.lvFiles.Items.Count > 0 Then

            If My.Computer.FileSystem.DirectoryExists(objUISettings.FolderDestinationFolder) Then
                Me.FBD.SelectedPath = objUISettings.FolderDestinationFolder
            End If
            Me.FBD.ShowNewFolderButton = True
            Me.FBD.Description = "Choose a destination folder from your disk where the PDF files would be saved."
            If Me.FBD.ShowDialog = Windows.Forms.DialogResult.OK Then
                DestinationFolder = Me.FBD.SelectedPath
                objUISettings.FolderDestinationFolder = DestinationFolder
                objUISettings.SaveUICommon()
            End If

            ' If the folder dialog is cancelled, DestinationFolder stays empty and nothing else
            ' happens.
            If Not DestinationFolder = "" Then
                UpdateFilesQueue()
                ' The main window is hidden while the progress dialog is open and shown again
                ' after it closes, whatever the dialog returns. The completion caption is only set
                ' when the dialog returns OK.
                Me.Hide()
                frmOcrProgress = New fProgress
                objDialogResult = frmOcrProgress.ShowDialog(Me)
                If objDialogResult = Windows.Forms.DialogResult.OK Then
                    Me.lblFolderName.Text = "OCR to PDF files completed on " & Now()
                End If
                Me.Show()
            End If
        End If
        Exit Sub
ErrLabel:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "MSOffice.OcrToPdfWordText")
    End Sub
    ''' <summary>
    ''' Copies each row's full path into the shared queue. The path is passed both as the value and
    ''' as the key.
    ''' </summary>
    Private Sub UpdateFilesQueue()
        On Error GoTo ErrLabel
        Dim oItem As ListViewItem = Nothing
        For Each oItem In Me.lvFiles.Items
            objFilesCollection.Add(oItem.Name, oItem.Name)
        Next
        Exit Sub
ErrLabel:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.UpdateFilesQueue")
    End Sub
    Private Sub cbCancelLoading_ButtonClick(sender As Object, e As EventArgs) Handles cbCancelLoading.ButtonClick
        ' Only sets the flag. The loading loops poll it after each file.
        blnCancelLoading = True
    End Sub
    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click

        Dim frm As New frmAbout
        frm.ShowDialog()
        frm = Nothing

    End Sub
    Private Sub ProductWebsiteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ProductWebsiteToolStripMenuItem.Click
        ProductUrl()
    End Sub

    ''' <summary>
    ''' Shows the license dialog, then reloads the global settings and rebuilds the edition caption
    ''' with the same rules as ReadUISettings, so a new registration shows without a restart.
    ''' </summary>
    Private Sub LicenseInformationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LicenseInformationToolStripMenuItem.Click
        On Error GoTo ErrLabel
        Dim frm As New fLicense
        frm.ShowDialog()
        ' Errors while closing and releasing the dialog are ignored, so the caption is still
        ' refreshed afterwards.
        On Error Resume Next
        frm.Close()
        frm = Nothing
        Err.Clear()

        Dim strEdition As String = ""
        objGlobalSettings.ReadSettings()
        If blnRegistered Then
            strEdition = "REGISTERED EDITION"
        Else
            strEdition = "TRIAL EDITION"
        End If
        Dim strLabel As String = ""
        If blnEval And blnRegistered = False Then
            strLabel = strEdition & " (" & intRemainingdays & " days remaining)"
        Else
            strLabel = strEdition
        End If
        Me.lblVersion.Text = strLabel
        Me.Text = "PeldeNor OCR to PDF - (" & fncAppVersion() & ") " & strEdition


        Exit Sub
ErrLabel:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmShellOptions.cmdAbout_Click")
    End Sub
    Private Sub HelpManualToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HelpManualToolStripMenuItem.Click
        OpenHelpPDFFile()
    End Sub
    Private Sub lvFiles_KeyDown(sender As Object, e As KeyEventArgs) Handles lvFiles.KeyDown
        On Error GoTo ErrLabel

        ' Ctrl+A selects every row, Ctrl+Z clears the selection, and Delete removes the selected
        ' rows.
        If e.KeyCode = Keys.A And e.Control Then
            If Me.lvFiles.Items.Count > 0 Then
                Dim oItem As ListViewItem = Nothing
                For Each oItem In Me.lvFiles.Items
                    oItem.Selected = True
                Next
            End If
        ElseIf e.KeyCode = Keys.Z And e.Control Then
            If Me.lvFiles.Items.Count > 0 Then
                Dim oItem As ListViewItem = Nothing
                For Each oItem In Me.lvFiles.Items
                    oItem.Selected = False
                Next
            End If
        ElseIf e.KeyCode = Keys.Delete Then
            RemoveFiles()
        End If
        Exit Sub
ErrLabel:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "lvEmails_KeyDown")
    End Sub

    ''' <summary>
    ''' Removes the selected rows from the list only; files on disk are not touched. The labels are
    ''' then refreshed through UpdateCount.
    ''' </summary>
    Private Sub RemoveFiles()
        On Error GoTo ErrLabel

        If Me.lvFiles.SelectedItems.Count > 0 Then
            Dim oItem As ListViewItem = Nothing
            Dim strFilePath As String = ""
            ' A single selection is removed directly. For several, the paths are gathered first
            ' and the non-empty list is the test for going on to the removal loop.
            If Me.lvFiles.SelectedItems.Count = 1 Then
                oItem = Me.lvFiles.SelectedItems.Item(0)
                oItem.Remove()
            Else
                Dim objList As New List(Of String)
                For Each oItem In Me.lvFiles.SelectedItems
                    strFilePath = oItem.Name
                    objList.Add(strFilePath)
                Next
                If objList.Count > 0 Then
                    For Each oItem In Me.lvFiles.SelectedItems
                        oItem.Remove()
                    Next
                End If
            End If
            UpdateCount()
        End If
        Exit Sub
ErrLabel:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "RemoveMsgFiles")
    End Sub
    Private Sub lvFiles_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles lvFiles.DragEnter
        On Error GoTo ErrLabel

        ' The Copy effect is only set for file drops. Any other data keeps the default effect, and
        ' the drop is refused.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If

        Exit Sub
ErrLabel:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.lvFiles_DragEnter")
    End Sub

    Private Sub lvFiles_DragDrop(sender As Object, e As DragEventArgs) Handles lvFiles.DragDrop
        On Error GoTo ErrLabel
        Dim files() As String = Nothing
        ' FileDrop data is an array of full paths for the dropped files and folders.
        files = e.Data.GetData(DataFormats.FileDrop)
        If files.Count > 0 Then
            If files.Count > 0 Then
                LoadDraggedFilesToListView(files)
            End If
        End If

        Exit Sub
ErrLabel:
        ' Errors during a drop are cleared with no message shown.
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Dropped folders go to AddFolder, which adds its own rows at once. A dropped file is only
    ''' taken if it is a PDF, so dropped images are skipped here even though the open dialog and
    ''' folder scan accept them.
    ''' </summary>
    Private Sub LoadDraggedFilesToListView(files As String())
        On Error GoTo ErrLabel

        Dim strFile As String = ""
        Dim intTotal As Integer = Me.lvFiles.Items.Count
        Dim intNotScannedPdf As Integer = 0
        Dim itm As ListViewItem = Nothing
        Dim objListItems As New List(Of ListViewItem)

        For Each strFile In files
            If My.Computer.FileSystem.DirectoryExists(strFile) Then
                AddFolder(strFile)
            Else
                If IsPdfFile(strFile) Then

                    intTotal += 1
                    itm = AddFileToList(strFile, intNotScannedPdf)
                    If Not itm Is Nothing Then
                        objListItems.Add(itm)
                    End If
                End If
            End If
        Next
        ' The PDF rows collected in this loop are added together after any folders that were in
        ' the same drop.
        If objListItems.Count > 0 Then
            Me.lvFiles.Items.AddRange(objListItems.ToArray)
            objListItems.Clear()
            objListItems = Nothing
        End If

        UpdateCount()
        ' This count only covers PDFs that were dropped directly. PDFs rejected inside dropped
        ' folders were already reported by AddFolder.
        If intNotScannedPdf > 0 Then
            MsgBox("Some PDF files (" & intNotScannedPdf & ") are not added as they don't appear to be scanned document or are password protected ", vbInformation, Nothing)
        End If

        Exit Sub
ErrLabel:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmShellOptions.LoadDraggedFilesToListView")
    End Sub

    Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click
        RemoveFiles()
    End Sub

#End Region
#Region " Drag Drop "
    ''' <summary>
    ''' The context menu opens at the click point only when exactly one row is selected. The OCR
    ''' item in that menu reads SelectedItems(0) and relies on this.
    ''' </summary>
    Private Sub lvFiles_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lvFiles.MouseClick
        On Error Resume Next

        If e.Button = Windows.Forms.MouseButtons.Right Then
            If Me.lvFiles.SelectedItems IsNot Nothing Then
                If Me.lvFiles.SelectedItems.Count = 1 Then
                    Me.cmsOCR.Show(sender, e.Location)
                End If
            End If
        End If
        Err.Clear()
    End Sub

    Private Sub lvFiles_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvFiles.MouseMove
        On Error GoTo err_ 'Handle errors
        If e.Button = MouseButtons.Left Then '/Start Drag and Drop when the left mouse button is down 
            Dim lv As ListView = DirectCast(sender, ListView)
            ' The selected-items collection is the drag data. It is not in FileDrop format, so
            ' lvFiles_DragEnter does not accept it as a drop on this list.
            Dim de As DragDropEffects = lv.DoDragDrop(lv.SelectedItems, DragDropEffects.Move Or DragDropEffects.Copy)
            ' Rows are removed only when the target reports a Move and hitItem is set.
            If de = DragDropEffects.Move Then  'Drag and Drop complete, Drop is successful
                If hitItem IsNot Nothing Then '/Remove the selected items from the list
                    For Each item As ListViewItem In lv.SelectedItems
                        lv.Items.Remove(item)
                    Next
                    hitItem = Nothing
                End If
            End If
        End If
        Exit Sub
err_:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.lvFiles_MouseMove")
    End Sub
    Private Sub RemoveFromQueueToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveFromQueueToolStripMenuItem.Click
        RemoveFiles()
    End Sub

    ''' <summary>
    ''' Clears both the visible list and the shared queue, and sets the labels to their empty-queue
    ''' text instead of calling UpdateCount.
    ''' </summary>
    Private Sub cmdClearList_Click(sender As Object, e As EventArgs) Handles cmdClearList.Click

        Me.lvFiles.Items.Clear()
        objFilesCollection.Clear()
        Me.lblFolderName.Text = "List of scanned PDF or Image files to be OCR-ed to PDF"
        Me.lblPSTsOpened.Text = "No Files in Queue List"
    End Sub
    Private Sub lvFiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvFiles.SelectedIndexChanged

    End Sub

    Private Sub lvFiles_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles lvFiles.ColumnClick
        On Error GoTo ErrLabel

        ' The current sort column and the clicked column index are both passed, so
        ' SortListViewByColumn can compare them to choose the sort direction.
        SortListViewByColumn(Me.lvFiles, m_SortingColumn, e.Column)
        Exit Sub
ErrLabel:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "MSOffice.lvEmails_ColumnClick")
    End Sub
    Private Sub ToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem2.Click
        On Error GoTo ErrLabel
        Dim frmAdd As New frmOCR
        Dim strFilePath As String = ""
        ' Opens the single-file OCR form for the first selected row, using the full path stored in
        ' the row's Name.
        strFilePath = Me.lvFiles.SelectedItems(0).Name
        frmAdd.SourceFile = strFilePath
        frmAdd.ShowDialog()

        Exit Sub
ErrLabel:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "MSOffice.ToolStripMenuItem2_Click")
    End Sub

    Private Sub lblHomePage_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblHomePage.LinkClicked
        OcrUrl()
    End Sub

    Private Sub cmdOcrToPdf_ButtonClick(sender As Object, e As EventArgs) Handles cmdOcrToPdf.ButtonClick
        ' The three OCR buttons differ only in the eOCR value they pass, which becomes the shared
        ' OCRType used by the progress form.
        OcrToPdfWordText(eOCR.ePdf)
    End Sub
    Private Sub cmdOcrToWord_Click(sender As Object, e As EventArgs) Handles cmdOcrToWord.Click
        OcrToPdfWordText(eOCR.eWord)
    End Sub

    Private Sub cmdOcrToText_Click(sender As Object, e As EventArgs) Handles cmdOcrToText.Click
        OcrToPdfWordText(eOCR.eText)
    End Sub
#End Region

End Class
