' Collects document files into an ordered queue and prepares each one as a PDF path for combining
' into a single PDF. Files reach the ListView from the open-file dialog, from Explorer
' drag-and-drop, or from PdfFile when the form loads. Each row's Name is its full path, which is
' the key used for duplicate checks and for dicFiles. When the user merges, the form asks for an
' output path, copies the row keys into dicFiles in list order and starts BackgroundWorker1. The
' worker fills each dicFiles value with a PDF path and reports progress, and on completion the
' form sets DialogResult OK, leaving dicFiles and PdfFile as its public results. Column widths,
' window size and state, and the last folder are read from mSettings.objUISettings on load and
' written back before merging and on close.
Imports System.IO
Imports System.ComponentModel
Imports PeldeNor.PdfHelper


Public Class frmMergePDFs

    ''' <summary>
    ''' Keys are the queued full paths in list order, added by cmdSave_Click; values start empty and
    ''' BackgroundWorker1_DoWork sets each one to the PDF path that stands for that file.
    ''' </summary>
    Public dicFiles As New Dictionary(Of String, String)

    ''' <summary>
    ''' Applies the saved layout, with a floor of 800 by 500 so a tiny stored size cannot shrink the
    ''' window. Any stored state other than Normal opens the form maximized.
    ''' </summary>
    Private Sub InitializeUISettings()
        On Error GoTo L0
        Dim objUI As cUISettings = mSettings.objUISettings
        lvFiles.Columns(0).Width = objUI.MergeFilesToPdf_Name
        lvFiles.Columns(1).Width = objUI.MergeFilesToPdf_Size
        lvFiles.Columns(2).Width = objUI.MergeFilesToPdf_Location
        lvFiles.Columns(3).Width = objUI.MergeFilesToPdf_Type
        Dim iWidth As Integer = mSettings.objUISettings.MergeFilesToPdf_Form_Width
        Dim iHeight As Integer = mSettings.objUISettings.MergeFilesToPdf_Form_Height
        If iWidth < 800 Then iWidth = 800
        If iHeight < 500 Then iHeight = 500
        Me.Width = iWidth
        Me.Height = iHeight
        If objUI.MergeFilesToPdf_WindowState = FormWindowState.Normal Then
            WindowState = FormWindowState.Normal
        Else
            WindowState = FormWindowState.Maximized
        End If
        Me.Text = TOOLBARNAME & " : Combine multiple files to one PDF file"
        objUI = Nothing

        'Setup the tooltips for all controls on the form
        SetupToolTips()

        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.InitializeUISettings")
    End Sub

    Private Sub SetupToolTips()
        On Error GoTo L0
        With TT
            .SetToolTip(cbDelete, "Remove the selected files from the queue")
            .SetToolTip(cbUp, "Move the selected files up one level In the queue")
            .SetToolTip(cbDown, "Move the selected files down one level In the queue")
            .SetToolTip(lvFiles, "The queue list With the chosen files for merging into one PDF file")
            .SetToolTip(cbChooseFiles, "Choose any files from your computer that will be combined together into one PDF file")
            .SetToolTip(cmdMerge, "Merge all the chosen files into one and save it to a PDF file")
            .SetToolTip(cmdCancel, "Cancel and exit the application")
        End With
        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.SetupToolTips")
    End Sub

    ''' <summary>
    ''' Width and height are written only in the Normal state, so closing while maximized keeps the
    ''' last restored size rather than the screen size. SaveUIMergeFilesToPdf persists the values;
    ''' it is called before a merge and again on close.
    ''' </summary>
    Private Sub SaveUISetting()
        On Error GoTo L0
        With mSettings.objUISettings
            .MergeFilesToPdf_Name = lvFiles.Columns(0).Width
            .MergeFilesToPdf_Size = lvFiles.Columns(1).Width
            .MergeFilesToPdf_Location = lvFiles.Columns(2).Width
            .MergeFilesToPdf_Type = lvFiles.Columns(3).Width
            If Me.WindowState = FormWindowState.Normal Then
                .MergeFilesToPdf_Form_Width = Me.Width
                .MergeFilesToPdf_Form_Height = Me.Height
            End If
            If Me.WindowState = FormWindowState.Maximized Then
                .MergeFilesToPdf_WindowState = FormWindowState.Maximized
            Else
                .MergeFilesToPdf_WindowState = FormWindowState.Normal
            End If
            .SaveUIMergeFilesToPdf()
        End With
        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.SaveUISetting")
    End Sub

    Private Sub cbChooseFiles_Click(sender As Object, e As EventArgs) Handles cbChooseFiles.Click
        AddFilesToQueue()
    End Sub

    ''' <summary>
    ''' Lets the user pick several files at once, starting in the last folder used when that folder
    ''' still exists. The folder of the first chosen file becomes the remembered folder for next
    ''' time.
    ''' </summary>
    Private Sub AddFilesToQueue()
        On Error GoTo L0
        OFD.Filter = mFileExtension.GetSupportedFileFilters()
        OFD.Multiselect = True
        OFD.FilterIndex = 0
        OFD.FileName = ""
        Dim strFolderPath As String = mSettings.objUISettings.MergeFilesToPdf_LastOpenFolder
        If My.Computer.FileSystem.DirectoryExists(strFolderPath) Then OFD.InitialDirectory = strFolderPath
        If OFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' All picked files come from one dialog folder, so the first name is enough to find
            ' it.
            strFolderPath = mFileHandling.fncGetFolderPath(OFD.FileNames(0))
            For Each strFile As String In OFD.FileNames
                AddNewFileToList(strFile)
            Next
            mSettings.objUISettings.MergeFilesToPdf_LastOpenFolder = strFolderPath 'Save the last open folder
            lblWarning.Text = lvFiles.Items.Count & " files in the queue for insertion."
            cbChooseFiles.Tag = strFolderPath
        End If
        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.AddFilesToQueue")
    End Sub

    ''' <summary>
    ''' Adds one file chosen in the dialog. A path already present as a key is skipped, so picking
    ''' the same file twice leaves one row. Unlike AddFileToListView, it does not filter by
    ''' supported extension here, because the dialog filter already limits the choice, and it marks
    ''' the row Checked.
    ''' </summary>
    Private Sub AddNewFileToList(ByVal strFile As String)
        On Error GoTo L0
        Dim strExtension As String = ""
        Dim fileIcon As System.Drawing.Icon = Nothing
        Dim item As ListViewItem = Nothing

        If Not lvFiles.Items.ContainsKey(strFile) Then
            strExtension = mFileHandling.GetExtensionNameFromFileName(strFile)

            ' Icons are cached in ilFiles once per extension. Resume Next lets a missing shell
            ' icon (a Nothing fileIcon makes ToBitmap fail) be skipped, so the row is still added,
            ' just without an image.
            If Not ilFiles.Images.ContainsKey(strExtension) Then
                On Error Resume Next
                fileIcon = FileAssociatedIcon.GetIconForExtension(strExtension, ShellIconSize.SmallIcon)
                ilFiles.Images.Add(strExtension, fileIcon.ToBitmap())
                If fileIcon IsNot Nothing Then fileIcon.Dispose()
                Err.Clear()
            End If

            ' Error handling goes back to the normal handler, so a failure reading the file's size
            ' is reported instead of being ignored.
            On Error GoTo L0
            Dim fiFile As New FileInfo(strFile)
            ' The full path is used as the item key so ContainsKey can detect duplicates and so
            ' dicFiles can later be filled from item Names.
            item = lvFiles.Items.Add(strFile, mFileHandling.fncGetFileName(strFile), strExtension)
            item.Checked = True
            item.SubItems.Add(mFileHandling.GetFileSizeFromBytes(fiFile.Length))
            item.Tag = strFile
            item.SubItems.Add(mFileHandling.fncGetFolderPath(strFile))
            item.SubItems.Add(GetFileType(strExtension))
        End If
        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.AddNewFileToList")
    End Sub


    ''' <summary>
    ''' CancelAsync only raises a cancellation request on the worker. Setting DialogResult is what
    ''' closes the form when it was shown with ShowDialog.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        On Error GoTo L0
        BackgroundWorker1.CancelAsync()
        BackgroundWorker1.Dispose()
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.cmdCancel_Click")
    End Sub

    ''' <summary>
    ''' Holds the file the form was opened with (added to the queue on load and used to seed the
    ''' save dialog), and after a confirmed save dialog holds the chosen output PDF path.
    ''' </summary>
    Public PdfFile As String = ""
    ''' <summary>
    ''' Requires two or more queued rows, then asks for the output path. Only a confirmed, non-empty
    ''' choice continues. For example, a PdfFile in C:\docs seeds the dialog with that folder and a
    ''' .pdf name built from its base name.
    ''' </summary>
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdMerge.Click
        On Error GoTo L0

        If lvFiles.Items.Count <= 1 Then
            Call MsgBox("You need to add at least 2 or more document files to combine to a single one PDF file", MsgBoxStyle.Information, TOOLBARNAME)
            lblWarning.Text = "Add at least 2 or more document files to the queue list above for merging into one PDF file"
            lblWarning.Visible = True
            Exit Sub
        End If

        Dim blnContinue As Boolean = True
        SFD.FileName = mFileHandling.GetFileNameWithoutExtension(PdfFile) & ".pdf"
        SFD.Filter = "PDF files (*.pdf)|*.pdf"
        SFD.InitialDirectory = mFileHandling.fncGetFolderPath(PdfFile)
        If SFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If SFD.FileName <> "" Then
                PdfFile = mFileHandling.EnsurePDFExtension(SFD.FileName)
            Else
                blnContinue = False
            End If
        Else
            blnContinue = False
        End If

        ' Keys are copied in the current ListView order, so the order the user arranged becomes
        ' the order the worker processes them. Settings are saved before the worker starts and the
        ' Merge button is hidden, so the merge cannot be started again while it runs.
        If blnContinue Then
            ' Add all the queued files into the global dictionary
            For Each it As ListViewItem In lvFiles.Items
                dicFiles.Add(it.Name, "")
            Next
            pb.Visible = True
            cmdCancel.Visible = True
            cmdMerge.Visible = False
            SaveUISetting()
            BackgroundWorker1.RunWorkerAsync()
        End If
        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.cmdSave_Click")
    End Sub

    ''' <summary>
    ''' Runs off the UI thread and must not touch controls directly; progress goes through
    ''' ReportProgress. Non-PDF files are converted into a fresh temp folder named with 7 random
    ''' characters.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        On Error GoTo L0
        Dim strNewFile As String = ""
        Dim strDisplayText As String = ""
        Dim iCount As Integer = 0
        Dim strTempFolder As String = ""
        Dim strFile As String = ""
        ' A random folder name keeps this run's converted files apart from other runs in the
        ' shared temp path.
        strTempFolder = fncClearEndSlash(mFileHandling.fncGetTempPath()) & "\" & mFileHandling.GenerateRandomString(7)

        ' Loop through the files one by one, as cmdSave_Click queued them in dicFiles on the UI
        ' thread; the list itself is left to that thread, where it may change meanwhile.
        For Each strFile In dicFiles.Keys.ToArray()
            ' iCount is both the 1-based progress value and the name of the subfolder for a
            ' converted file. With four queued files, the third report is value 3 with maximum 4.
            iCount += 1
            strDisplayText = "Processing " & mFileHandling.fncGetFileName(strFile) & "..."
            BackgroundWorker1.ReportProgress(iCount, New mFileHandling.ProgressDialogUpdate(strDisplayText, dicFiles.Count))
            'Check to see if this is a pdf file or convert the file type to pdf file using MSO/Gembox library
            If Not mFileExtension.IsPdfFile(strFile) Then
                If Not My.Computer.FileSystem.DirectoryExists(strTempFolder) Then My.Computer.FileSystem.CreateDirectory(strTempFolder)
                ' Each converted file gets its own numbered subfolder, such as <temp>\<random>\2\.
                ' Two sources with the same file name from different folders therefore do not
                ' overwrite each other's PDF.
                strNewFile = fncClearEndSlash(strTempFolder) & "\" & CStr(iCount)
                My.Computer.FileSystem.CreateDirectory(strNewFile)
                strNewFile = strNewFile & "\" & mFileHandling.fncGetFileName(strFile) & ".pdf"
                ' The converted path returned by FileToPDF, not the one requested, is what gets
                ' stored.
                strNewFile = mMain.FileToPDF(strFile, strNewFile, False, False, "")
            Else
                ' A file that is already a PDF is not converted; its value is its own path with
                ' ".PASSWORD" appended.
                strNewFile = strFile & ".PASSWORD"
            End If
            dicFiles.Item(strFile) = strNewFile
        Next
        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.BackgroundWorker1_DoWork")
    End Sub

    ''' <summary>
    ''' Runs on the UI thread, so it may update the label, progress bar and title.
    ''' ProgressPercentage holds a file count rather than a percentage, so the percent is worked out
    ''' from Value over Maximum: value 3 with maximum 4 shows 75 %.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        On Error GoTo L0
        If TypeOf e.UserState Is mFileHandling.ProgressDialogUpdate Then
            Dim objTransient As mFileHandling.ProgressDialogUpdate = CType(e.UserState, mFileHandling.ProgressDialogUpdate)
            lblWarning.Text = objTransient.Text
            With pb
                ' Maximum is set before Value, so a Value up to the file count is always within
                ' range of the bar.
                .Maximum = objTransient.Maximum
                .Value = e.ProgressPercentage
                Me.Text = "Progress Status (" & CInt((pb.Value / pb.Maximum) * 100) & " %)"
                .Visible = True
            End With
        End If
        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.BackgroundWorker1_ProgressChanged")
    End Sub

    ''' <summary>
    ''' Setting DialogResult OK closes the form for the caller, with dicFiles now holding a PDF path
    ''' for every queued file that was processed.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        On Error GoTo L0
        cmdCancel.Visible = False
        BackgroundWorker1.Dispose()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.BackgroundWorker1_RunWorkerCompleted")
    End Sub


    ''' <summary>
    ''' Moves a single selected row up one place; no selection, several selected rows, or the top
    ''' row leave the list unchanged. For rows A, B, C with B selected, slot 0 becomes a copy of B
    ''' and slot 1 a copy of A.
    ''' </summary>
    Private Sub cbUp_Click(sender As Object, e As EventArgs) Handles cbUp.Click
        On Error GoTo L0
        If lvFiles.SelectedIndices.Count = 0 Then Exit Sub
        If lvFiles.SelectedIndices.Count > 1 Then Exit Sub

        Dim iSel As Integer = lvFiles.SelectedIndices(0)
        If iSel = 0 Then Exit Sub

        ' Both keys are read before the swap, because the rows are replaced by clones and each key
        ' must be written back onto the row it belongs to.
        Dim itm As ListViewItem = lvFiles.Items.Item(iSel - 1)
        Dim StrName As String = itm.Name
        Dim StrFileName As String = lvFiles.Items(iSel).Name

        ' Swap the selected item with the previous item.
        lvFiles.Items.Item(iSel - 1) = CType(lvFiles.Items.Item(iSel).Clone(), ListViewItem)
        lvFiles.Items(iSel) = itm.Clone()
        ' Restoring the Name keeps the full-path key with its row, which ContainsKey checks and
        ' the dicFiles fill in cmdSave_Click both rely on.
        lvFiles.Items(iSel - 1).Name = StrFileName
        lvFiles.Items(iSel).Name = StrName
        lvFiles.Items.Item(iSel - 1).Focused = True
        lvFiles.Items.Item(iSel - 1).Selected = True
        lvFiles.Select()

        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.cbUp_Click")
    End Sub

    ''' <summary>
    ''' Mirror of cbUp_Click: swaps the single selected row with the next one and does nothing when
    ''' the last row is selected.
    ''' </summary>
    Private Sub cbDown_Click(sender As Object, e As EventArgs) Handles cbDown.Click
        On Error GoTo L0
        If lvFiles.SelectedIndices.Count = 0 Then Exit Sub
        If lvFiles.SelectedIndices.Count > 1 Then Exit Sub
        Dim iSel As Integer = lvFiles.SelectedIndices(0)
        If iSel = lvFiles.Items.Count - 1 Then Exit Sub

        Dim itm As ListViewItem = lvFiles.Items.Item(iSel + 1)
        Dim StrName As String = itm.Name
        Dim StrFileName As String = lvFiles.Items(iSel).Name

        ' Swap the selected item with the next item.
        lvFiles.Items.Item(iSel + 1) = CType(lvFiles.Items.Item(iSel).Clone(), ListViewItem)
        lvFiles.Items(iSel) = itm.Clone()
        lvFiles.Items(iSel + 1).Name = StrFileName
        lvFiles.Items(iSel).Name = StrName
        lvFiles.Items.Item(iSel + 1).Focused = True
        lvFiles.Items.Item(iSel + 1).Selected = True
        lvFiles.Select()
        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.cbDown_Click")
    End Sub

#Region "SORTING COMMAND CODE"
    ''' <summary>
    ''' Sort state for the list, passed to SortListViewByColumn on each header click so the helper
    ''' can compare against the previous column.
    ''' </summary>
    Private m_SortingColumn As ColumnHeader = Nothing

    Private Sub lvFiles_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles lvFiles.ColumnClick
        ' Get the new sorting column.
        mListViewFunctions.SortListViewByColumn(lvFiles, m_SortingColumn, e.Column)
    End Sub
#End Region

#Region "DRAG DROP events for lvFiles"
    Private hitItem As System.Windows.Forms.ListViewItem = Nothing

    ''' <summary>
    ''' Files from Explorer are accepted as a copy. Rows dragged within the list are a move, or a
    ''' copy while Ctrl (KeyState bit 8) is held.
    ''' </summary>
    Private Sub lvFiles_DragEnter(sender As Object, e As DragEventArgs) Handles lvFiles.DragEnter
        On Error GoTo L0
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        ElseIf e.Data.GetDataPresent(GetType(ListView.SelectedListViewItemCollection)) Then
            If (e.KeyState And 8) = 8 Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.Move
            End If
        End If
        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.lvFiles_DragEnter")
    End Sub

    ''' <summary>
    ''' Handles two kinds of drop. When the data has no FileDrop list, files is Nothing and
    ''' files.Count raises an error, which jumps to L3. L3 clears the error and resumes at L0, where
    ''' the dragged rows are reordered.
    ''' </summary>
    Private Sub lvFiles_DragDrop(sender As Object, e As DragEventArgs) Handles lvFiles.DragDrop
        On Error GoTo L3
        Dim lview As System.Windows.Forms.ListView = DirectCast(sender, ListView)
        ' The hit test uses the current cursor position converted to list coordinates to find the
        ' row the drop landed on.
        Dim p As System.Drawing.Point = lview.PointToClient(System.Windows.Forms.Cursor.Position)
        Dim hit As System.Windows.Forms.ListViewHitTestInfo = lview.HitTest(p)

        hitItem = Nothing
        ' First check for dragged ListViewItems
        Dim resultItems As System.Windows.Forms.ListView.SelectedListViewItemCollection = CType(e.Data.GetData(GetType(System.Windows.Forms.ListView.SelectedListViewItemCollection)), System.Windows.Forms.ListView.SelectedListViewItemCollection)
        Dim files As String() = Nothing

        files = CType(e.Data.GetData(DataFormats.FileDrop), String())

        If files.Count > 0 Then
            ' Drag and drop files from windows explorer
            If files.Count > 0 Then
                LoadDraggedFilesToListView(files)
            End If
            Exit Sub
        End If
' From here a real failure goes to the global handler instead of looping back through L3.
L0:     On Error GoTo L2
        ' Drag and drop from the list view alone - we need to reorder the list view items
        Me.lvFiles.ListViewItemSorter = Nothing ' Disable sorting
        Dim lvi As System.Windows.Forms.ListViewItem = Nothing
        If Not hit Is Nothing Then
            hitItem = hit.Item
        End If
        ' A drop on empty space below the rows has no hit item, so nothing is inserted.
        If hitItem IsNot Nothing Then
            Dim strName As String
            For Each itm As System.Windows.Forms.ListViewItem In resultItems
                strName = itm.Name
                ' Clone the item and insert it.
                lvi = lview.Items.Insert(hitItem.Index, CType(itm.Clone(), System.Windows.Forms.ListViewItem))
                lvi.Name = strName
            Next
        End If
        Exit Sub
L2:     Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.lvFiles_DragDrop")
        Exit Sub
L3:     Err.Clear()
        GoTo L0
    End Sub

    ''' <summary>
    ''' Expands each dropped folder to the files directly inside it (subfolders are not searched)
    ''' and adds plain paths as they are. The label then shows the new count.
    ''' </summary>
    Private Sub LoadDraggedFilesToListView(files As String())
        On Error GoTo L0
        Dim strFile As String
        Dim dirInfo As System.IO.DirectoryInfo = Nothing

        For Each strFile In files
            If My.Computer.FileSystem.DirectoryExists(strFile) Then
                dirInfo = My.Computer.FileSystem.GetDirectoryInfo(strFile)
                If Not dirInfo Is Nothing Then
                    For Each fi As System.IO.FileInfo In dirInfo.GetFiles()
                        AddFileToListView(fi.FullName)
                    Next
                End If
                dirInfo = Nothing
            Else
                AddFileToListView(strFile)
            End If
        Next
        lblWarning.Text = GetFilesDisplay()
        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.LoadDraggedFilesToListView")
    End Sub

    ''' <summary>
    ''' Adds a dropped file only when its extension is supported and its path is not already a key.
    ''' When no shell icon can be loaded, the blank resource image stands in under that extension's
    ''' key.
    ''' </summary>
    Private Sub AddFileToListView(ByVal strFile As String)
        On Error GoTo L0
        Dim itm As ListViewItem = Nothing
        Dim strExtension As String = ""
        Dim fileIcon As System.Drawing.Icon
        Dim fiFile As System.IO.FileInfo = Nothing

        If mFileExtension.IsFileExtensionSupported(strFile) Then
            If Not lvFiles.Items.ContainsKey(strFile) Then
                strExtension = mFileHandling.GetExtensionNameFromFileName(strFile)

                If Not ilFiles.Images.ContainsKey(strExtension) Then
                    fileIcon = FileAssociatedIcon.GetIconForExtension(strExtension, ShellIconSize.SmallIcon)
                    ' Resume Next lets the blank-icon fallback run when ToBitmap fails, for
                    ' example when fileIcon is Nothing.
                    On Error Resume Next
                    ilFiles.Images.Add(strExtension, fileIcon.ToBitmap())
                    If Err.Number <> 0 Then
                        ilFiles.Images.Add(strExtension, My.Resources.blank)
                    End If
                    If fileIcon IsNot Nothing Then fileIcon.Dispose()
                    Err.Clear()
                End If

                On Error GoTo L0
                itm = lvFiles.Items.Add(strFile, mFileHandling.fncGetFileName(strFile), strExtension)
                itm.Tag = strFile
                fiFile = My.Computer.FileSystem.GetFileInfo(strFile)
                itm.SubItems.Add(mFileHandling.GetFileSizeFromBytes(fiFile.Length))
                itm.SubItems.Add(mFileHandling.fncGetFolderPath(strFile))
                itm.SubItems.Add(GetFileType(strExtension))
            End If
        End If
        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.AddFileToListView")
    End Sub

    Private dicFileTypes As New Dictionary(Of String, String)

    ''' <summary>
    ''' Returns the type description shown in the Type column, cached per lowercase extension so the
    ''' registry is read once per extension. The default value of
    ''' HKEY_CLASSES_ROOT\&lt;extension&gt; names a second key, whose default value is the
    ''' description. At each step the extension itself is used when no value is found.
    ''' </summary>
    Public Function GetFileType(ByVal Extention As String) As String
        On Error GoTo L0
        Dim strType As String = ""
        If dicFileTypes.ContainsKey(LCase(Extention)) Then
            strType = dicFileTypes.Item(LCase(Extention))
        Else
            strType = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\" & My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\" & Extention, "", Extention).ToString, "", Extention).ToString()
            dicFileTypes.Add(LCase(Extention), strType)
        End If
        Return strType
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.GetFileType")
    End Function

    ''' <summary>
    ''' Builds the queue label with singular and plural forms, for example "1 File In the queue" or
    ''' "3 Files In the queue".
    ''' </summary>
    Private Function GetFilesDisplay() As String
        On Error GoTo L0
        Dim strFiles As String = ""
        Dim iCount As Integer = lvFiles.Items.Count
        If iCount = 0 Then
            strFiles = "No Files In the queue"
        ElseIf iCount = 1 Then
            strFiles = iCount & " File In the queue"
        Else
            strFiles = iCount & " Files In the queue"
        End If
        Return strFiles
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.GetFilesDisplay")
    End Function

    ''' <summary>
    ''' Ctrl+A selects every row, Ctrl+Z clears the selection, and Delete removes the selected rows.
    ''' </summary>
    Private Sub lvFiles_KeyDown(sender As Object, e As KeyEventArgs) Handles lvFiles.KeyDown
        On Error GoTo L0
        If e.KeyCode = Keys.A And e.Control Then
            If lvFiles.Items.Count > 0 Then
                For Each it As ListViewItem In lvFiles.Items
                    it.Selected = True
                Next
            End If
        ElseIf e.KeyCode = Keys.Z And e.Control Then
            If lvFiles.Items.Count > 0 Then
                For Each it As ListViewItem In lvFiles.Items
                    it.Selected = False
                Next
            End If
        ElseIf e.KeyCode = Keys.Delete Then
            RemoveSelectedFilesfromList()
        End If

        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.lvFiles_KeyDown")
    End Sub

    ''' <summary>
    ''' A single selected row is removed directly. With several selected, their keys are gathered
    ''' first and the rows are then removed from the selection, after which the label count is
    ''' refreshed.
    ''' </summary>
    Private Sub RemoveSelectedFilesfromList()
        On Error GoTo L0

        If lvFiles.SelectedItems.Count > 0 Then
            Dim it As ListViewItem = Nothing ' --ListViewItem created outside of the loop
            Dim strName As String = "" ' --Key name defined outside of the loop
            If lvFiles.SelectedItems.Count = 1 Then
                it = lvFiles.SelectedItems(0)
                it.Remove()
            Else
                Dim strKeysToDelete As New List(Of String) ' --Create a list of the keys to delete
                For Each it In lvFiles.SelectedItems
                    strName = it.Name
                    strKeysToDelete.Add(strName)
                Next

                'Delete the selected files from the list
                If strKeysToDelete.Count > 0 Then
                    For Each it In lvFiles.SelectedItems
                        it.Remove()
                    Next
                End If
            End If
            lblWarning.Text = GetFilesDisplay()
        End If
        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.RemoveSelectedFilesfromList")
    End Sub

    Private Sub cbDelete_Click(sender As Object, e As EventArgs) Handles cbDelete.Click
        RemoveSelectedFilesfromList()
    End Sub

    ''' <summary>
    ''' Reloads the saved layout, then queues PdfFile when that file exists. Enabling the timer
    ''' opens the file dialog after Load returns, so the form is already on screen when the user is
    ''' asked for more files.
    ''' </summary>
    Private Sub frmMergePDFs_Load(sender As Object, e As EventArgs) Handles Me.Load
        On Error GoTo L0
        mSettings.objUISettings = New cUISettings
        mSettings.objUISettings.ReadUIMergeFilesToPdf()
        InitializeUISettings()
        If My.Computer.FileSystem.FileExists(PdfFile) Then
            Dim itm As ListViewItem = Nothing
            Dim strExtension As String = ""
            Dim fileIcon As System.Drawing.Icon
            Dim fi As FileInfo = Nothing

            strExtension = mFileHandling.GetExtensionNameFromFileName(PdfFile)

            If Not ilFiles.Images.ContainsKey(strExtension) Then
                On Error Resume Next
                fileIcon = FileAssociatedIcon.GetIconForExtension(strExtension, ShellIconSize.SmallIcon)
                ilFiles.Images.Add(strExtension, fileIcon.ToBitmap())
                If fileIcon IsNot Nothing Then fileIcon.Dispose()
                Err.Clear()
            End If

            fi = New FileInfo(PdfFile)
            itm = lvFiles.Items.Add(PdfFile, mFileHandling.fncGetFileName(PdfFile), strExtension)
            itm.Checked = True
            itm.SubItems.Add(mFileHandling.GetFileSizeFromBytes(fi.Length))
            itm.Tag = PdfFile
            itm.SubItems.Add(mFileHandling.fncGetFolderPath(PdfFile))
            itm.SubItems.Add(GetFileType(strExtension))
            TimerChooseFiles.Enabled = True
        End If
        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.frmMergePDFs_Load")
    End Sub

    ''' <summary>
    ''' Saves the layout on every close, including after a merge or a cancel, and then releases the
    ''' cached data.
    ''' </summary>
    Private Sub frmMergePDFs_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        On Error GoTo L0
        SaveUISetting()
        DisposeAllObjects()
        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.FormClosing")
    End Sub

    ''' <summary>
    ''' Drops the form's references and the file-type cache; GetFileType cannot be used after this.
    ''' </summary>
    Private Sub DisposeAllObjects()
        On Error GoTo L0
        hitItem = Nothing
        m_SortingColumn = Nothing
        If Not dicFileTypes Is Nothing Then dicFileTypes.Clear()
        dicFileTypes = Nothing

        GC.Collect()
        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs.DisposeAllObjects")
    End Sub

    ''' <summary>
    ''' After a manual resize in the Normal state, widths under 800 and heights under 600 are set
    ''' back up to those minimums.
    ''' </summary>
    Private Sub frmMergePDFs_ResizeEnd(sender As Object, e As EventArgs) Handles MyBase.ResizeEnd
        On Error GoTo L0
        If Me.WindowState = FormWindowState.Normal Then
            Dim ii As Integer = Me.Width
            Dim jj As Integer = Me.Height
            If ii < 800 Then Me.Width = 800
            If jj < 600 Then Me.Height = 600
        End If

        Exit Sub
L0: Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmMergePDFs_ResizeEnd")
    End Sub

    ''' <summary>
    ''' The timer is turned off first so that the dialog opens exactly once per load.
    ''' </summary>
    Private Sub TimerChooseFiles_Tick(sender As Object, e As EventArgs) Handles TimerChooseFiles.Tick
        TimerChooseFiles.Enabled = False
        AddFilesToQueue()
    End Sub

    Private Sub lvFiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvFiles.SelectedIndexChanged

    End Sub
#End Region
End Class
