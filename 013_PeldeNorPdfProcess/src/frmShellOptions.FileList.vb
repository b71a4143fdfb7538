' Backs the file-queue side of a shell options form: files arrive through the Add dialog, or by
' dropping files and folders from outside, and land in lvFiles keyed by full path, with
' per-extension icons cached in ilFiles. Internal drags, the Up/Down buttons and column clicks
' reorder that list. The Watermark and Bates buttons copy dialog values into the shared
' PDFParameters and mSettings state and refresh the status-strip labels. Every handler sends
' errors to mErrorHandling.subGlobalErrorHandler with the Erl line label.
Imports PeldeNor.PdfHelper
Imports PeldeNor.PdfHelper.mSettings

Partial Public Class frmShellOptions
    Inherits System.Windows.Forms.Form

    ' The column that is being sorted.

    Private Sub cmdWatermark_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdWatermark.Click
10:     On Error GoTo Err_Handler
20:     Dim hDlg As New frmWatermark
30:     If hDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
40:         mSettings.blnInitializedPDFWatermark = True
50:         With hDlg
60:             PDFParameters.PDFWatermark.intFontColor = .intFontColor
70:             PDFParameters.PDFWatermark.FontName = .cboFonts.Text
80:             PDFParameters.PDFWatermark.blnBold = .chkBold.Checked
90:             PDFParameters.PDFWatermark.blnItalics = .chkItalics.Checked

100:            If .optText.Checked Then
                    ' Text mode takes its opacity from cboOpacity and image mode from
                    ' cboOpacityImage; with neither option checked the stored opacity keeps its
                    ' previous value and only the type becomes None.
                    PDFParameters.PDFWatermark.watermarkFontOpacity = CSng(.cboOpacity.Text)
110:                PDFParameters.PDFWatermark.WatermarkType = enWatermarkType.Text
120:            ElseIf .optImage.Checked = True Then
                    PDFParameters.PDFWatermark.watermarkFontOpacity = CSng(.cboOpacityImage.Text)
130:                PDFParameters.PDFWatermark.WatermarkType = enWatermarkType.Image
140:            Else
150:                PDFParameters.PDFWatermark.WatermarkType = enWatermarkType.None
160:            End If

170:            PDFParameters.PDFWatermark.watermarkText = Split(.tbTexts.Text, vbNewLine)
180:            PDFParameters.PDFWatermark.watermarkRotation = .PDFWatermark.watermarkRotation

190:            PDFParameters.PDFWatermark.watermarkFontSize = CSng(.cboSize.Text)

230:            PDFParameters.PDFWatermark.WatermarkImagePath = .tbImagePath.Text

240:            If IsWatermarkApplied() Then
250:                tsWatermarkApplied.ImageKey = "WatermarkApplied"
260:                tsWatermarkApplied.Text = "Watermark Applied & (" & hDlg.TemplateNameToEdit & ")"
                    ' The remove link is labelled with the dialog's template name, so it names
                    ' what the user would strip off.
                    llRemoveWatermark.Text = "Remove " & hDlg.TemplateNameToEdit
                    ' Link visibility follows the IsWatermarkApplied result, so the link only
                    ' shows when there is something to remove.
                    llRemoveWatermark.Visible = True
270:            Else
280:                tsWatermarkApplied.ImageKey = "NoWatermark"
290:                tsWatermarkApplied.Text = "No Watermark"
                    ' Hidden again whenever the new settings leave no watermark applied.
                    llRemoveWatermark.Visible = False
300:            End If

310:        End With
        End If
320:    On Error Resume Next
330:    hDlg.Close()
335:    hDlg.Dispose()
340:    hDlg = Nothing
350:    Err.Clear()
360:    Exit Sub

' Reached by any error before label 320, so the close and dispose steps after it do not run on
' this path.
Err_Handler:
370:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.cmdWatermark_Click")
    End Sub

    ''' <summary>
    ''' Shows frmBates modally and, on OK only, copies its fields into PDFParameters.PDFBates and
    ''' sets blnInitializedPDFBates. The text boxes are assigned directly, so any conversion to the
    ''' target member types happens implicitly. If none of the six placement options is checked,
    ''' batesPlacement keeps its earlier value.
    ''' </summary>
    Private Sub cmdBates_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBates.Click
10:     On Error GoTo Err_Handler
20:     Dim hDlg As New frmBates
30:     If hDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
40:         mSettings.blnInitializedPDFBates = True
50:         With hDlg
60:             PDFParameters.PDFBates.intFontColor = .intFontColor
70:             PDFParameters.PDFBates.FontName = .cboFonts.Text
80:             PDFParameters.PDFBates.BatesTemplateName = .TemplateNameToEdit
90:             PDFParameters.PDFBates.batesDigits = .tbDigits.Text
100:            PDFParameters.PDFBates.batesStartAt = .tbStart.Text
110:            PDFParameters.PDFBates.batesPrefix = .tbPrefix.Text
120:            PDFParameters.PDFBates.batesSuffix = .tbSuffix.Text
130:            PDFParameters.PDFBates.batesFontSize = .cboSize.Text

140:            If .optTopLeft.Checked Then
150:                PDFParameters.PDFBates.batesPlacement = enBatesPlacement.TopLeft
160:            ElseIf .optTopMiddle.Checked Then
170:                PDFParameters.PDFBates.batesPlacement = enBatesPlacement.TopCenter
180:            ElseIf .optTopRight.Checked Then
190:                PDFParameters.PDFBates.batesPlacement = enBatesPlacement.TopRight
200:            ElseIf .optBottomLeft.Checked Then
210:                PDFParameters.PDFBates.batesPlacement = enBatesPlacement.BottomLeft
220:            ElseIf .optBottomMiddle.Checked Then
230:                PDFParameters.PDFBates.batesPlacement = enBatesPlacement.BottomCenter
240:            ElseIf .optBottomRight.Checked Then
250:                PDFParameters.PDFBates.batesPlacement = enBatesPlacement.BottomRight
260:            End If

270:            If IsBatesApplied() Then
280:                tsBatesApplied.ImageKey = "BatesApplied"
290:                tsBatesApplied.Text = "Bates Applied (" & hDlg.TemplateNameToEdit & ")"
                    llRemoveBates.Text = "Remove " & hDlg.TemplateNameToEdit
300:                llRemoveBates.Visible = True
310:            Else
320:                tsBatesApplied.ImageKey = "NoBates"
330:                tsBatesApplied.Text = "No Bates"
340:                llRemoveBates.Visible = False
350:            End If

360:        End With
        End If
370:    On Error Resume Next
380:    hDlg.Close()
385:    hDlg.Dispose()
390:    hDlg = Nothing
400:    Err.Clear()
410:    Exit Sub

' Reports the failing label through Erl; the dialog cleanup after label 370 is skipped here.
Err_Handler:
420:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.cmdBates_Click")
    End Sub

    ''' <summary>
    ''' Starts a drag on any mouse move with the left button down. DoDragDrop blocks until the drop
    ''' finishes, so lvFiles_DragDrop has already run and set hitItem when it returns. A Move result
    ''' with hitItem set means clones were inserted in this same list, so the still-selected
    ''' originals are removed here.
    ''' </summary>
    Private Sub lvFiles_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvFiles.MouseMove
10:     On Error GoTo Err_Handler
20:     If e.Button = Windows.Forms.MouseButtons.Left Then
30:         Dim lvw As ListView = CType(sender, ListView)
40:         If lvw.DoDragDrop(lvw.SelectedItems, DragDropEffects.Move Or DragDropEffects.Copy) = DragDropEffects.Move Then
                ' Move (not Copy)
                ' Remove move items from list, if dropped in items of the same list
50:             If hitItem IsNot Nothing Then
60:                 For Each item As ListViewItem In lvw.SelectedItems
70:                     lvw.Items.Remove(item)
80:                 Next
                    ' Reset so the next drag does not see a stale drop target and remove items
                    ' again.
                    hitItem = Nothing
90:             End If
100:        End If
110:    End If
120:    Exit Sub

' Any failure in the drag loop is reported with the handler name.
Err_Handler:
130:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.lvFiles_MouseMove")
    End Sub

    ''' <summary>
    ''' Drops of files from outside the list are always treated as Copy. Drags of this list's own
    ''' selected items use Copy or Move depending on the Ctrl bit of KeyState. Any other data leaves
    ''' Effect unchanged, so the drop is not accepted.
    ''' </summary>
    Private Sub lvFiles_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lvFiles.DragEnter
10:     On Error GoTo Err_Handler
20:     If e.Data.GetDataPresent(DataFormats.FileDrop) Then
30:         e.Effect = DragDropEffects.Copy
40:     ElseIf e.Data.GetDataPresent(GetType(ListView.SelectedListViewItemCollection)) Then
            ' Define what the target container does
50:         If (e.KeyState And 8) = 8 Then
                ' Ctrl is pressed -> copy
60:             e.Effect = DragDropEffects.Copy
70:         Else
                ' Ctrl is not pressed -> move
80:             e.Effect = DragDropEffects.Move
90:         End If
100:    End If
110:    Exit Sub

' Reports errors raised while choosing the drag effect.
Err_Handler:
120:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.lvFiles_DragEnter")
    End Sub

    ''' <summary>
    ''' Handles two kinds of drop. For a file drop, fileArr holds paths and the list is loaded from
    ''' them. For an internal item drag, fileArr is Nothing, so reading its Count raises an error;
    ''' Err_Handler clears it and jumps to label 150, where the reorder runs. That path clears
    ''' ListViewItemSorter so inserted positions are not re-sorted, then inserts clones of the
    ''' dragged items before the item under the cursor, keeping each original Name key. Dropping
    ''' below the last item leaves hitItem Nothing, so nothing is inserted.
    ''' </summary>
    Private Sub lvFiles_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lvFiles.DragDrop
10:     On Error GoTo Err_Handler
20:     Dim lvw As ListView = CType(sender, ListView)
30:     Dim pt As Point = lvw.PointToClient(Cursor.Position)
40:     Dim hit As ListViewHitTestInfo = lvw.HitTest(pt)
50:     hitItem = Nothing
60:     Dim strKey As String

70:     Dim items As ListView.SelectedListViewItemCollection = _
           CType(e.Data.GetData(GetType(ListView.SelectedListViewItemCollection)), _
           ListView.SelectedListViewItemCollection)

80:     Dim fileArr As String() = Nothing
90:     fileArr = CType(e.Data.GetData(DataFormats.FileDrop), String())

        'Pdf Process
100:    If fileArr.Count > 0 Then
110:        If fileArr.Count > 0 Then
120:            LoadDraggedFilesToListView(fileArr)
130:        End If
140:        Exit Sub
        End If

150:    On Error GoTo Error_Relayout

160:    lvFiles.ListViewItemSorter = Nothing
170:    Dim newItem As ListViewItem = Nothing

190:    If hit IsNot Nothing Then
200:        hitItem = hit.Item
210:    End If

220:    If hitItem IsNot Nothing Then
            ' Insert item before the item that it was dropped on
230:        For Each item As ListViewItem In items
240:            strKey = item.Name
250:            newItem = lvw.Items.Insert(hitItem.Index, item.Clone)
260:            newItem.Name = strKey
270:        Next
280:    End If
290:    Exit Sub

' Errors in the reorder path, after label 150, are reported here and end the drop.
Error_Relayout:
310:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.lvFiles_DragDrop")
320:    Exit Sub

' This is the route taken when the drop carries list items rather than files: the error is cleared
' and control continues at the reorder code.
Err_Handler:
330:    Err.Clear()
340:    GoTo 150
    End Sub

    ''' <summary>
    ''' Expands each dropped folder to the files directly inside it; GetFiles with no arguments does
    ''' not descend into subfolders. Plain paths are passed on as they are. AddFileToListView does
    ''' all filtering and duplicate checks, and the queue text is refreshed once after the whole
    ''' batch.
    ''' </summary>
    Private Sub LoadDraggedFilesToListView(ByVal files() As String)
10:     On Error GoTo Err_Handler
20:     Dim fileWithoutExtension As String
30:     Dim dInfo As IO.DirectoryInfo = Nothing

50:     For Each file As String In files
60:         If My.Computer.FileSystem.DirectoryExists(file) Then
70:             dInfo = My.Computer.FileSystem.GetDirectoryInfo(file)

80:             If dInfo IsNot Nothing Then
90:                 For Each fInfo As IO.FileInfo In dInfo.GetFiles()
100:                    AddFileToListView(fInfo.FullName)
110:                Next
120:            End If
130:            dInfo = Nothing
140:        Else
150:            AddFileToListView(file)
160:        End If
170:    Next
        ' Clears any earlier problem message once new files have been taken in.
        lblIssue.Text = ""
180:    tsQueue.Text = GetFilesDisplay()

190:    Exit Sub

' One failure aborts the rest of the batch, so later paths are not added.
Err_Handler:
200:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.LoadDraggedFilesToListView")
    End Sub

    ''' <summary>
    ''' Adds one file row unless the extension check fails or a row with the same full-path key
    ''' already exists, so re-dropping a file is a no-op. Icons are fetched from the shell once per
    ''' extension and stored in ilFiles under that extension key. The row carries name, formatted
    ''' size, last write time and folder, with the path in both Name and Tag.
    ''' </summary>
    Private Sub AddFileToListView(ByVal strFile As String)
10:     On Error GoTo Err_Handler
20:     Dim lvItem As ListViewItem = Nothing
30:     Dim img As Icon
40:     Dim strImageKey As String = ""
50:     Dim intCreatedCount As Integer
60:     Dim objFolder As IO.FileInfo = Nothing

70:     If IsFileExtensionSupported(strFile) = False Then Exit Sub
80:     If lvFiles.Items.ContainsKey(strFile) = True Then Exit Sub


90:     strImageKey = GetExtensionNameFromFileName(strFile)

110:    If Not ilFiles.Images.ContainsKey(strImageKey) Then
120:        img = FileAssociatedIcon.GetIconForExtension(strImageKey, ShellIconSize.SmallIcon)

            ' Resume Next lets a failed icon lookup fall through to the blank fallback instead of
            ' leaving the method.
            On Error Resume Next
130:        ilFiles.Images.Add(strImageKey, img.ToBitmap())
            ' Any nonzero error number counts as true, so a failure in GetIconForExtension or
            ' ToBitmap leads to the blank image under the same key.
            If Err.Number Then
                ' Keeps the cache keyed for this extension, so the shell lookup is not retried for
                ' later files of the same type.
                ilFiles.Images.Add(strImageKey, My.Resources.blank)
            End If
            ' The bitmap added to the list is a separate copy, so the shell icon handle can be
            ' released here.
            If img IsNot Nothing Then img.Dispose()
            ' Clears the swallowed error so it does not affect the Err.Number checks or the
            ' handler that follow.
            Err.Clear()
140:    End If

        ' Restores normal handling before the row is built, so a failure reading file info is
        ' reported rather than skipped.
        On Error GoTo Err_Handler
        '1st column of ListView will be FileName, Reset Once item was selected
150:    lvItem = lvFiles.Items.Add(strFile, fncGetFileName(strFile), strImageKey)

160:    lvItem.Tag = strFile
170:    objFolder = My.Computer.FileSystem.GetFileInfo(strFile)
180:    lvItem.SubItems.Add(GetFileSizeFromBytes(objFolder.Length))
190:    lvItem.SubItems.Add(objFolder.LastWriteTime)
200:    lvItem.SubItems.Add(fncGetFolderPath(strFile))


230:    Exit Sub

' Reports the failure together with the handler name.
Err_Handler:
240:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.AddFileToListView")
    End Sub

    ''' <summary>
    ''' Hands the list, the m_SortingColumn field and the clicked column index to
    ''' SortListViewByColumn; it has no error handler of its own.
    ''' </summary>
    Private Sub lvFiles_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvFiles.ColumnClick
        ' Call the sort routine.
        Call SortListViewByColumn(lvFiles, m_SortingColumn, e.Column)
    End Sub

    ''' <summary>
    ''' Sets Cancel and hides the form rather than closing it, so the instance and its list stay
    ''' available to whatever showed it.
    ''' </summary>
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
10:     On Error GoTo Err_Handler
30:     DialogResult = Windows.Forms.DialogResult.Cancel
40:     Me.Hide()
50:     Exit Sub

' Reports a failure while hiding the form.
Err_Handler:
60:     Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.cmdExit_Click")
    End Sub

    ''' <summary>
    ''' Opens a multi-select file dialog and turns each picked path into a row. A path is skipped
    ''' when IsSupportedSourceFileFormat rejects it or lvFiles already holds its key. New rows are
    ''' built into lvItems and added with one AddRange call, and the queue text is refreshed
    ''' afterwards. The per-extension icon cache works as in AddFileToListView, with img reset first
    ''' so a failed lookup does not dispose an earlier icon twice.
    ''' </summary>
    Private Sub cbAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbAdd.Click
10:     On Error GoTo Err_Handler
20:     Dim file As String
30:     Dim lvItem As ListViewItem = Nothing
40:     Dim img As Icon
50:     Dim objFolder As System.IO.FileInfo
60:     Dim lvItems As New List(Of ListViewItem)
70:     Dim strImageKey As String = ""

        'Add File Filter
90:     OFD.Filter = "Supported Files|*.docx;*.docm;*.xml;*.doc;*.htm;*.html;*.mht;*.mhtml;*.dotx;*.dotm;*.dot;*.rtf;*.txt;*.odt;*.wpd;*.wps;*.pdf;*.log;*.vb;*.c;*.h;*.config;*.ini;*.css;*.xl;*.xlsx;*.xlsm;*.xlsb;*.xlam;*.xltx;*.xltm;*.xls;*.xlt;*.xla;*.xlm;*.xlw;*.odc;*.uxdc;*.ods;*.csv;*.prn;*.pptx;*.ppt;*.pptm;*.ppsx;*.pps;*.ppsm;*.potx;*.pot;*.potm;*.odp;*.bmp;*.cut;*.dds;*.ico;*.gif;*.jpg;*.jpeg;*.lbm;*.pcd;*.pcx;*.pic;*.png;*.psd;*.sgi;*.tga;*.tif;*.tiff;*.zip;*.eml;*.msg;*.j2k;*.jp2;*.jb2;*.jbig2;*.wmf;*.exr;*.hdr;*.iff;*.jng;*.ppm;*.pgm;*.pbm;*.pfm;*.ras;*.wbmp;*.xbm;*.xpm;*.mng;*.koa;*.raw;*.nef;*.nrw;*.cr2;*.crw;*.pef;*.arw;*.srw;*.sr2;*.orf;*.mrw;*.mdc;*.dcr;*.kdc;*.mos;*.erf;*.raf;*.3fr;*.dng;*.mef;*.rw2;*.x3f;*.srf;*.ari;*.bay;*.cri;*.cap;*.iiq;*.eip;*.dcs;*.drf;*.k25;*.fff;*.ptx;*.pxn;*.r3d;*.rwl;*.rwz;*.cs1;*.cxi;*.j6i"
100:    OFD.FilterIndex = 3
110:    OFD.Multiselect = True


120:    If OFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
130:        For Each file In OFD.FileNames
140:            If IsSupportedSourceFileFormat(file) = False Then Continue For
150:            If lvFiles.Items.ContainsKey(file) = False Then

160:                strImageKey = GetExtensionNameFromFileName(file)

180:                If Not ilFiles.Images.ContainsKey(strImageKey) Then
190:                    On Error Resume Next
195:                    img = Nothing
200:                    img = FileAssociatedIcon.GetIconForExtension(strImageKey, ShellIconSize.SmallIcon)
210:                    ilFiles.Images.Add(strImageKey, img.ToBitmap())
220:                    If Err.Number Then
230:                        ilFiles.Images.Add(strImageKey, My.Resources.blank)
240:                    End If
245:                    If img IsNot Nothing Then img.Dispose()
250:                    Err.Clear()
260:                End If

270:                On Error GoTo Err_Handler
                    '1st column of ListView will be FileName, Reset Once item was selected
280:                objFolder = My.Computer.FileSystem.GetFileInfo(file)

290:                lvItem = New ListViewItem(New String() {fncGetFileName(file), GetFileSizeFromBytes(objFolder.Length), objFolder.LastWriteTime, fncGetFolderPath(file)})

300:                lvItem.ImageKey = strImageKey
310:                lvItem.Name = file

320:                lvItems.Add(lvItem)


330:            End If
340:            lblIssue.Text = ""
360:        Next

370:        lvFiles.Items.AddRange(lvItems.ToArray)
380:        lvItems.Clear()
390:        lvItems = Nothing

400:        tsQueue.Text = GetFilesDisplay()
410:    End If
420:    Exit Sub

' An error here abandons the whole pending batch, since AddRange has not yet run.
Err_Handler:
430:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.cbAdd_Click")
    End Sub

    ''' <summary>
    ''' Collects the selected keys first and removes them afterwards, because removing rows while
    ''' looping over SelectedItems would change the collection being enumerated. The dictionary
    ''' holds each key once, and RemoveByKey then deletes by that key.
    ''' </summary>
    Private Sub cbRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbRemove.Click
10:     On Error GoTo Err_Handler
20:     Dim lvItem As ListViewItem = Nothing
30:     Dim ItemToRemove As New Dictionary(Of String, String)

40:     For Each lvItem In lvFiles.SelectedItems
50:         If ItemToRemove.ContainsKey(lvItem.Name) = False Then
60:             ItemToRemove.Add(lvItem.Name, lvItem.Name)
70:         End If
80:     Next

90:     For Each rmv As String In ItemToRemove.Keys
100:        lvFiles.Items.RemoveByKey(rmv)
110:    Next

120:    tsQueue.Text = GetFilesDisplay()
130:    Exit Sub

' Reports the failure together with the handler name.
Err_Handler:
140:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.cbRemove_Click")
    End Sub

    ''' <summary>
    ''' Moves the single selected row one place down by swapping it with its lower neighbour. Each
    ''' position gets a clone of the other row, and the Name keys are set again on the clones. For
    ''' [a, b, c] with a selected at 0, the result is [b, a, c] with a focused and selected at index
    ''' 1.
    ''' </summary>
    Private Sub cbDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbDown.Click
10:     On Error GoTo Err_Handler
20:     If lvFiles.SelectedIndices.Count = 0 Then Exit Sub
        ' Multi-selection is ignored, since only one swap pair is handled.
        If lvFiles.SelectedIndices.Count > 1 Then Exit Sub

70:     Dim selectedIndex As Integer = lvFiles.SelectedIndices(0)
        ' Holds the neighbouring row before its slot is overwritten by the selected row's clone.
        Dim lvItemA As ListViewItem
        ' Keeps both Name keys so they can be put back on the swapped clones.
        Dim strItemAName, strItemB As String

80:     If selectedIndex = lvFiles.Items.Count - 1 Then Exit Sub

140:    lvItemA = lvFiles.Items(selectedIndex + 1)
150:    strItemAName = lvItemA.Name
160:    strItemB = lvFiles.Items(selectedIndex).Name

        'Reset Name Key to guarantee following command work correctly
170:    lvFiles.Items(selectedIndex + 1) = lvFiles.Items(selectedIndex).Clone
180:    lvFiles.Items(selectedIndex) = lvItemA.Clone

190:    lvFiles.Items(selectedIndex + 1).Name = strItemB
200:    lvFiles.Items(selectedIndex).Name = strItemAName

210:    lvFiles.Items(selectedIndex + 1).Focused = True
220:    lvFiles.Items(selectedIndex + 1).Selected = True
230:    lvFiles.Select()

240:    Exit Sub

' Reports the failure together with the handler name.
Err_Handler:
250:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.cbDown_Click")
    End Sub

    ''' <summary>
    ''' Mirror of cbDown_Click, swapping the selected row with the one above it. For [a, b, c] with
    ''' c selected at 2, the result is [a, c, b] with c selected at index 1; the first row cannot
    ''' move up.
    ''' </summary>
    Private Sub cbUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbUp.Click
10:     On Error GoTo Err_Handler
20:     If lvFiles.SelectedIndices.Count = 0 Then Exit Sub
        ' Only a single selection can be moved.
        If lvFiles.SelectedIndices.Count > 1 Then Exit Sub


70:     Dim selectedIndex As Integer = lvFiles.SelectedIndices(0)
        ' Holds the row above before its slot is overwritten.
        Dim lvItemA As ListViewItem
        ' Both keys are saved so that key-based lookups still find the swapped rows.
        Dim strItemAName, strItemB As String

80:     If selectedIndex = 0 Then Exit Sub

140:    lvItemA = lvFiles.Items(selectedIndex - 1)
150:    strItemAName = lvItemA.Name
160:    strItemB = lvFiles.Items(selectedIndex).Name

        'Reset Name Key to guarantee following command work correctly
170:    lvFiles.Items(selectedIndex - 1) = lvFiles.Items(selectedIndex).Clone
180:    lvFiles.Items(selectedIndex) = lvItemA.Clone

190:    lvFiles.Items(selectedIndex - 1).Name = strItemB
200:    lvFiles.Items(selectedIndex).Name = strItemAName

210:    lvFiles.Items(selectedIndex - 1).Focused = True
220:    lvFiles.Items(selectedIndex - 1).Selected = True
230:    lvFiles.Select()

250:    Exit Sub

' Reports the failure together with the handler name.
Err_Handler:
260:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.cbUp_Click")
    End Sub

    ''' <summary>
    ''' Shows frmSettings modally; the result is not acted on here, and the dialog is closed and
    ''' disposed whichever button ended it.
    ''' </summary>
    Private Sub cmdSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSettings.Click
10:     On Error GoTo Err_Handler
20:     Dim hDlg As New frmSettings
30:     If hDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then

40:     End If
50:     On Error Resume Next
60:     hDlg.Close()
65:     hDlg.Dispose()
70:     hDlg = Nothing
80:     Err.Clear()
100:    Exit Sub

' Only errors raised before label 50 reach this handler.
Err_Handler:
110:    Call mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmShellOptions.cmdSettings_Click")
    End Sub


End Class
