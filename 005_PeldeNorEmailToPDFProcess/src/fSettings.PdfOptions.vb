' Lets the user build two ordered lists of PDF files, lbBOF and lbEOF, and keeps the PDF option
' controls of the settings form consistent. Each list item is keyed by the file's full path, shows
' the file name with the "pdf" image key, and carries the folder as its first subitem. Buttons
' add, remove or move the selected entry one row up or down. The other handlers enable the
' compression and encryption sub-options only while their parent checkbox is ticked, show the
' trackbar value, store a chosen .pfx/.p12 signature path, and limit key lengths to the chosen
' algorithm. Every handler sends failures to subGlobalErrorHandler with Erl(), so the numbered
' label that failed is logged.
Imports PeldeNor.EmailToPDFHelper

Partial Public Class fSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds every name returned in the dialog's FileNames. The full path is used as the item key,
    ''' so ContainsKey skips a path already in lbBOF. FileName is blanked first so the previous pick
    ''' is not offered again as the default.
    ''' </summary>
    Private Sub cmdAddBof_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddBof.Click
10:     On Error GoTo Error_Handler
20:     Dim strFilename As String

60:     OpenFileDialog1.Filter = "PDF Files (*.pdf)|*.pdf"
70:     OpenFileDialog1.FileName = ""
80:     If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
110:        If OpenFileDialog1.FileNames.Count > 0 Then
120:            For Each strFilename In OpenFileDialog1.FileNames
121:                If Not lbBOF.Items.ContainsKey(strFilename) Then
122:                    lbBOF.Items.Add(strFilename, mFileHandling.fncGetFileName(strFilename), "pdf").SubItems.Add(mFileHandling.fncGetFolderPath(strFilename))
                    End If
170:            Next
1701:       End If
180:    End If
130:    Exit Sub

' Erl() gives the numbered label of the failing step, such as 122 when adding an item fails.
Error_Handler:
140:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileOI.cmdAddBof_Click")
        Exit Sub
    End Sub
    ''' <summary>
    ''' Mirrors cmdAddBof_Click for lbEOF. The two lists check keys separately, so the same path can
    ''' sit in both.
    ''' </summary>
    Private Sub cmdAddEof_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddEof.Click
10:     On Error GoTo Error_Handler
20:     Dim strFilename As String

60:     OpenFileDialog1.Filter = "PDF Files (*.pdf)|*.pdf"
70:     OpenFileDialog1.FileName = ""
80:     If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
110:        If OpenFileDialog1.FileNames.Count > 0 Then
120:            For Each strFilename In OpenFileDialog1.FileNames
121:                If Not lbEOF.Items.ContainsKey(strFilename) Then
122:                    lbEOF.Items.Add(strFilename, mFileHandling.fncGetFileName(strFilename), "pdf").SubItems.Add(mFileHandling.fncGetFolderPath(strFilename))
                    End If
170:            Next
1701:       End If
180:    End If
130:    Exit Sub

Error_Handler:
140:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "FileOI.cmdAddEof_Click")
        Exit Sub
    End Sub

    ''' <summary>
    ''' Removes all selected rows by repeatedly taking SelectedItems(0) until none are left. A For
    ''' Each loop is not used because each removal shrinks SelectedItems while it would be walked.
    ''' </summary>
    Private Sub cbRemoveBof_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbRemoveBof.Click
10:     On Error GoTo Error_Handler

20:     If lbBOF.Items.Count = 0 Then Exit Sub
30:     If lbBOF.SelectedItems Is Nothing Then Exit Sub

40:     If (lbBOF.SelectedItems.Count > 0) Then
50:         Do While lbBOF.SelectedItems.Count > 0
60:             lbBOF.Items.Remove(lbBOF.SelectedItems(0))
70:         Loop
80:     End If

90:     Exit Sub

Error_Handler:
100:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.cbRemoveBof")
        Exit Sub
    End Sub
    Private Sub cbRemoveEof_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbRemoveEof.Click
10:     On Error GoTo Error_Handler

20:     If lbEOF.Items.Count = 0 Then Exit Sub
30:     If lbEOF.SelectedItems Is Nothing Then Exit Sub

40:     If (lbEOF.SelectedItems.Count > 0) Then
50:         Do While lbEOF.SelectedItems.Count > 0
60:             lbEOF.Items.Remove(lbEOF.SelectedItems(0))
70:         Loop
80:     End If

90:     Exit Sub

Error_Handler:
100:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.cbRemoveEof")
        Exit Sub
    End Sub
    ''' <summary>
    ''' Moves the single selected row down one place by swapping clones of it and its neighbour. It
    ''' does nothing when no row or more than one row is selected, or when the last row is selected.
    ''' Example: rows A,B,C with A selected give NewIdx 1; row 1 becomes a clone of A and row 0 a
    ''' clone of B, so the list reads B,A,C and row 1 is reselected.
    ''' </summary>
    Private Sub cbDownBof_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDownBof.Click
10:     On Error GoTo Error_Handler
        ' bSelIndex is the row being moved and NewIdx is the row it moves to.
        Dim bSelIndex As Integer
        Dim copyItem As ListViewItem
        Dim NewIdx As Integer
        ' Both keys (full paths) are saved before the swap and written back after it. This keeps
        ' each row's Name matching its path for the ContainsKey check in the add handlers.
        Dim strIndexName As String
        Dim strNewIndexName As String

20:     If lbBOF.SelectedIndices.Count = 0 Then
30:         Exit Sub
        ElseIf lbBOF.SelectedIndices.Count > 1 Then
50:         Exit Sub
        End If

70:     bSelIndex = lbBOF.SelectedIndices(0)
80:     If bSelIndex = lbBOF.Items.Count - 1 Then
90:         Exit Sub
        End If
110:    NewIdx = bSelIndex + 1

140:    copyItem = lbBOF.Items(NewIdx)
150:    strNewIndexName = copyItem.Name
160:    strIndexName = lbBOF.Items(bSelIndex).Name
170:    lbBOF.Items(NewIdx) = lbBOF.Items(bSelIndex).Clone
180:    lbBOF.Items(bSelIndex) = copyItem.Clone

190:    lbBOF.Items(NewIdx).Name = strIndexName
200:    lbBOF.Items(bSelIndex).Name = strNewIndexName

210:    lbBOF.Items(NewIdx).Focused = True
220:    lbBOF.Items(NewIdx).Selected = True

230:    lbBOF.Select()

240:    Exit Sub
Error_Handler:
250:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmOrder.cbDownBof_Click")
        Exit Sub
    End Sub
    ''' <summary>
    ''' Moves the selected row up one place; the first row cannot move. Example: A,B,C with C
    ''' selected becomes A,C,B, and C stays selected so repeated clicks keep moving it.
    ''' </summary>
    Private Sub cbUpBof_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbUpBof.Click
10:     On Error GoTo Error_Handler
        Dim bSelIndex As Integer
        Dim copyItem As ListViewItem
        Dim NewIdx As Integer
        Dim strIndexName As String
        Dim strNewIndexName As String

20:     If lbBOF.SelectedIndices.Count = 0 Then
30:         Exit Sub
        ElseIf lbBOF.SelectedIndices.Count > 1 Then
50:         Exit Sub
        End If

70:     bSelIndex = lbBOF.SelectedIndices(0)
80:     If bSelIndex = 0 Then
90:         Exit Sub
        End If
110:    NewIdx = bSelIndex - 1

140:    copyItem = lbBOF.Items(NewIdx)
150:    strNewIndexName = copyItem.Name
160:    strIndexName = lbBOF.Items(bSelIndex).Name
170:    lbBOF.Items(NewIdx) = lbBOF.Items(bSelIndex).Clone
180:    lbBOF.Items(bSelIndex) = copyItem.Clone

190:    lbBOF.Items(NewIdx).Name = strIndexName
200:    lbBOF.Items(bSelIndex).Name = strNewIndexName

210:    lbBOF.Items(NewIdx).Focused = True
220:    lbBOF.Items(NewIdx).Selected = True
230:    lbBOF.Select()

250:    Exit Sub
Error_Handler:
260:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmOrder.cbUpBof_Click")
        Exit Sub
    End Sub
    ''' <summary>
    ''' Same swap as cbDownBof_Click, applied to lbEOF.
    ''' </summary>
    Private Sub cbDownEof_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDownEof.Click
10:     On Error GoTo Error_Handler
        Dim bSelIndex As Integer
        Dim copyItem As ListViewItem
        Dim NewIdx As Integer
        Dim strIndexName As String
        Dim strNewIndexName As String

20:     If lbEOF.SelectedIndices.Count = 0 Then
30:         Exit Sub
        ElseIf lbEOF.SelectedIndices.Count > 1 Then
50:         Exit Sub
        End If

70:     bSelIndex = lbEOF.SelectedIndices(0)
80:     If bSelIndex = lbEOF.Items.Count - 1 Then
90:         Exit Sub
        End If
110:    NewIdx = bSelIndex + 1

140:    copyItem = lbEOF.Items(NewIdx)
150:    strNewIndexName = copyItem.Name
160:    strIndexName = lbEOF.Items(bSelIndex).Name
170:    lbEOF.Items(NewIdx) = lbEOF.Items(bSelIndex).Clone
180:    lbEOF.Items(bSelIndex) = copyItem.Clone

190:    lbEOF.Items(NewIdx).Name = strIndexName
200:    lbEOF.Items(bSelIndex).Name = strNewIndexName

210:    lbEOF.Items(NewIdx).Focused = True
220:    lbEOF.Items(NewIdx).Selected = True

230:    lbEOF.Select()

240:    Exit Sub
Error_Handler:
250:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmOrder.cbDownEof_Click")
        Exit Sub
    End Sub
    ''' <summary>
    ''' Same swap as cbUpBof_Click, applied to lbEOF.
    ''' </summary>
    Private Sub cbUpEof_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbUpEof.Click
10:     On Error GoTo Error_Handler
        Dim bSelIndex As Integer
        Dim copyItem As ListViewItem
        Dim NewIdx As Integer
        Dim strIndexName As String
        Dim strNewIndexName As String

20:     If lbEOF.SelectedIndices.Count = 0 Then
30:         Exit Sub
        ElseIf lbEOF.SelectedIndices.Count > 1 Then
50:         Exit Sub
        End If

70:     bSelIndex = lbEOF.SelectedIndices(0)
80:     If bSelIndex = 0 Then
90:         Exit Sub
        End If
110:    NewIdx = bSelIndex - 1

140:    copyItem = lbEOF.Items(NewIdx)
150:    strNewIndexName = copyItem.Name
160:    strIndexName = lbEOF.Items(bSelIndex).Name
170:    lbEOF.Items(NewIdx) = lbEOF.Items(bSelIndex).Clone
180:    lbEOF.Items(bSelIndex) = copyItem.Clone

190:    lbEOF.Items(NewIdx).Name = strIndexName
200:    lbEOF.Items(bSelIndex).Name = strNewIndexName

210:    lbEOF.Items(NewIdx).Focused = True
220:    lbEOF.Items(NewIdx).Selected = True
230:    lbEOF.Select()

250:    Exit Sub
Error_Handler:
260:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.cbUpEof_Click")
        Exit Sub
    End Sub
    ''' <summary>
    ''' Shows the trackbar's integer value in the label; the number is converted to text implicitly.
    ''' </summary>
    Private Sub tbImageCompression_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbImageCompression.Scroll
10:     On Error GoTo Error_Handler

20:     Me.lblImageCompression.Text = tbImageCompression.Value
30:     Exit Sub
Error_Handler:
40:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.tbImageCompression_Scroll")
    End Sub
    ''' <summary>
    ''' FilterIndex 3 makes the combined "Supported Types" filter, which covers both extensions, the
    ''' default. The path box changes only when the dialog returns OK and the file exists, so a
    ''' cancel keeps the earlier path.
    ''' </summary>
    Private Sub cbChooseSignatureFile_Click(sender As Object, e As EventArgs) Handles cbChooseSignatureFile.Click
10:     On Error GoTo Error_Handler

20:     OpenFileDialog1.Filter = "PFX file (*.pfx)|*.pfx|PKCS 12 file (*.p12)|*.p12|Supported Types|*.pfx;*.p12"
30:     OpenFileDialog1.FilterIndex = 3
40:     If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
50:         If My.Computer.FileSystem.FileExists(OpenFileDialog1.FileName) Then
60:             tbSignaturePath.Text = OpenFileDialog1.FileName
70:         End If
80:     End If

90:     Exit Sub
Error_Handler:
100:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.cbChooseSignatureFile_Click")
    End Sub

    ''' <summary>
    ''' All compression sub-options follow the master checkbox, so they can only be edited while
    ''' compression is applied.
    ''' </summary>
    Private Sub chkApplyPdfCompression_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkApplyPdfCompression.CheckedChanged
10:     On Error GoTo Error_Handler

30:     Me.cboPdfCompressionLevel.Enabled = chkApplyPdfCompression.Checked
40:     Me.chkEnableStructureCompression.Enabled = chkApplyPdfCompression.Checked
50:     Me.chkRemoveDuplicateFonts.Enabled = chkApplyPdfCompression.Checked
60:     Me.chkRemoveUnusedFontGlyphs.Enabled = chkApplyPdfCompression.Checked
70:     Me.chkEnableImagesCompression.Enabled = chkApplyPdfCompression.Checked
80:     Me.tbImageCompression.Enabled = chkApplyPdfCompression.Checked

90:     Exit Sub
Error_Handler:
100:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.chkApplyPdfCompression_CheckedChanged")
    End Sub

    ''' <summary>
    ''' Enables or disables the algorithm and key length choices together. When the box is ticked,
    ''' both algorithm handlers run with Nothing arguments so the key length buttons are narrowed to
    ''' the algorithm already selected.
    ''' </summary>
    Private Sub chkAdvancedEncryptionSettings_CheckedChanged(sender As Object, e As EventArgs) Handles chkAdvancedEncryptionSettings.CheckedChanged
10:     On Error GoTo Error_Handler

20:     Me.optRC4.Enabled = chkAdvancedEncryptionSettings.Checked
30:     Me.optAES.Enabled = chkAdvancedEncryptionSettings.Checked

70:     Me.lblEncryptionAlgorithm.Enabled = chkAdvancedEncryptionSettings.Checked
80:     Me.lblEncryptionKeyLenth.Enabled = chkAdvancedEncryptionSettings.Checked

40:     Me.opt40bits.Enabled = chkAdvancedEncryptionSettings.Checked
50:     Me.opt128bits.Enabled = chkAdvancedEncryptionSettings.Checked
60:     Me.opt256bits.Enabled = chkAdvancedEncryptionSettings.Checked

        ' Each handler acts only if its own option is checked, so calling both is harmless. Only
        ' the selected algorithm's rules take effect.
        If chkAdvancedEncryptionSettings.Checked Then
90:         optRC4_CheckedChanged(Nothing, Nothing)
100:        optAES_CheckedChanged(Nothing, Nothing)
        End If


110:    Exit Sub
Error_Handler:
120:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.chkApplyPdfCompression_CheckedChanged")
    End Sub

    ''' <summary>
    ''' RC4 offers 40 and 128 bits. A checked 256 is moved to 128 before 256 is disabled, so a
    ''' disabled button never remains the selection. Nothing happens when RC4 is being unchecked.
    ''' </summary>
    Private Sub optRC4_CheckedChanged(sender As Object, e As EventArgs) Handles optRC4.CheckedChanged
10:     On Error GoTo Error_Handler

20:     If optRC4.Checked Then
30:         Me.opt40bits.Enabled = True
40:         Me.opt128bits.Enabled = True
50:         If opt256bits.Checked Then
                Me.opt128bits.Checked = True
            End If
60:         Me.opt256bits.Enabled = False
70:     End If

80:     Exit Sub
Error_Handler:
90:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.optRC4_CheckedChanged")


    End Sub

    ''' <summary>
    ''' AES offers 128 and 256 bits. A checked 40 is moved to 128 before 40 is disabled, so the
    ''' selection always stays on an enabled button.
    ''' </summary>
    Private Sub optAES_CheckedChanged(sender As Object, e As EventArgs) Handles optAES.CheckedChanged
10:     On Error GoTo Error_Handler

20:     If optAES.Checked Then
40:         Me.opt128bits.Enabled = True
50:         If opt40bits.Checked Then
                Me.opt128bits.Checked = True
            End If
60:         Me.opt256bits.Enabled = True
30:         Me.opt40bits.Enabled = False
70:     End If


80:     Exit Sub
Error_Handler:
90:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.optRC4_CheckedChanged")


    End Sub
End Class
