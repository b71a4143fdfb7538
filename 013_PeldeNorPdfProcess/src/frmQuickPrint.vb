' A print options dialog that loads saved printer settings from mSettings.objUISettings into its
' controls and writes them back whenever the form closes. The caller sets intCurrentPage before
' showing the form, and the form shows that number next to the current-page option. The page range
' is stored as 0 for current, 1 for all and 2 for custom, and orientation as 0 for portrait or 1
' for landscape. Paper size and copies are stored as list indexes, not values. The Print button
' returns OK only when a printer name is present, and Exit returns Cancel.
Imports System.Drawing.Printing
Imports PeldeNor.PdfHelper

Public Class frmQuickPrint
    ''' <summary>
    ''' Load appends this value to the option's caption, so it must be assigned before the form is
    ''' shown; otherwise the caption reads "(0)".
    ''' </summary>
    Public intCurrentPage As Integer = 0

    ''' <summary>
    ''' Each combo box is filled before its SelectedIndex is assigned, because an index beyond the
    ''' item count throws and jumps to L0. The stored paper size is a position in this list, so
    ''' reordering or inserting items changes what saved values mean.
    ''' </summary>
    Private Sub frmQuickPrint_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Purpose : Initialise form
        'Inputs  : None
        'Outputs : None

10:     On Error GoTo L0

        '1. Load settings
20:     mSettings.objUISettings.ReadPrinterSettings()


        '2. Populate page size combobox
30:     With cboPageSize
40:         .Items.Add("Letter")
50:         .Items.Add("Tabloid")
60:         .Items.Add("Legal")
70:         .Items.Add("Statement")
80:         .Items.Add("Executive")
90:         .Items.Add("A3")
100:        .Items.Add("A4")
110:        .Items.Add("A5")
120:        .Items.Add("A6")
130:        .Items.Add("B4")
140:        .Items.Add("B5")
150:        .Items.Add("Folio")
160:        .Items.Add("Quarto")
170:        .Items.Add("Standard9x11")
180:        .Items.Add("Standard10x11")
190:        .Items.Add("Standard10x14")
200:        .Items.Add("Standard11x17")
210:        .Items.Add("Note")

220:        cboPageSize.SelectedIndex = mSettings.objUISettings.Print_PaperSize
230:    End With


        '3. Populate copies combobox
240:    For lngcopy As Integer = 1 To 100
250:        With cboCopies
260:            .Items.Add(lngcopy)
270:        End With
        Next lngcopy

280:    cboCopies.SelectedIndex = mSettings.objUISettings.Print_Copies

        '4. Populate printer dropdowns
290:    For Each strPrinter As String In PrinterSettings.InstalledPrinters
300:        cboPrinters.Items.Add(strPrinter)
310:    Next

320:    cboPrinters.Text = mSettings.objUISettings.Print_Printer

        '5. Preselect checkboxes
330:    chkCollate.Checked = mSettings.objUISettings.Print_Collate
340:    chkPrintGrayscale.Checked = mSettings.objUISettings.Print_Grayscale
350:    chkPrintBothSides.Checked = mSettings.objUISettings.Print_BothSidesOfPaper


        '6. Current page option
360:    'Set the text of the radio button to show the current page
370:    optCurrentPage.Text &= " (" & intCurrentPage & ")"

380:    Select Case mSettings.objUISettings.Print_Range
            ' These codes must match those written in saveSettings. A stored value outside 0 to 2
            ' leaves all three options unchanged.
            Case 0
390:            optCurrentPage.Checked = True
400:        Case 1
410:            optAllPages.Checked = True
420:        Case 2
430:            optCustomPages.Checked = True
440:    End Select

        '7. Orientation
450:    If mSettings.objUISettings.Print_Orientation = 0 Then
460:        optPortrait.Checked = True
470:    Else
480:        optLandscape.Checked = True
490:    End If

        '8. Paper size
500:    cboPageSize.SelectedIndex = mSettings.objUISettings.Print_PaperSize

510:    Exit Sub
' Erl reports the last numbered label reached, which is why every statement carries a line number.
L0:
520:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPrint.frmPrint_Load")
    End Sub

    ''' <summary>
    ''' Mirrors the Load routine. Copies are saved as an index into a list starting at 1, so index 2
    ''' means 3 copies. If no range option is checked, the range defaults to 0 (current page).
    ''' </summary>
    Private Sub saveSettings()
        'Purpose : 1. Save settings
        '          2. Collate pages, both sides of paper
        'Inputs  : None
        'Outputs : None

10:     On Error GoTo L0

        '1. Save printer settings
20:     mSettings.objUISettings.Print_PaperSize = cboPageSize.SelectedIndex
30:     mSettings.objUISettings.Print_Copies = cboCopies.SelectedIndex
40:     mSettings.objUISettings.Print_Printer = cboPrinters.Text
50:     mSettings.objUISettings.Print_Collate = chkCollate.Checked
60:     mSettings.objUISettings.Print_Grayscale = chkPrintGrayscale.Checked
70:     mSettings.objUISettings.Print_BothSidesOfPaper = chkPrintBothSides.Checked

80:     Dim intSelectedRange As Integer = 0

90:     If optCurrentPage.Checked = True Then
100:        intSelectedRange = 0
110:    ElseIf optAllPages.Checked = True Then
120:        intSelectedRange = 1
130:    ElseIf optCustomPages.Checked = True Then
140:        intSelectedRange = 2
150:    End If

160:    mSettings.objUISettings.Print_Range = intSelectedRange


170:    If optPortrait.Checked = True Then
180:        mSettings.objUISettings.Print_Orientation = 0
190:    Else
200:        mSettings.objUISettings.Print_Orientation = 1
210:    End If

320:    mSettings.objUISettings.SavePrinterSettings()

330:    Exit Sub
L0:
340:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPrint.saveSettings")
    End Sub


    ''' <summary>
    ''' When the form is shown modally, setting DialogResult closes it, which raises FormClosing, so
    ''' settings are saved even on cancel.
    ''' </summary>
    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        'Purpose : Close the form
        'Inputs  : None
        'Outputs : None

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Compares each entry with intStart plus its position. With intStart 3, the entries
    ''' "3","4","5" give True, while "3","5" stops at the second entry because 5 &lt;&gt; 3+1. An
    ''' empty array returns True. A non-numeric entry makes CInt throw, and the function then
    ''' returns the default False.
    ''' </summary>
    Private Function IsSelectedPagesInSequence(ByVal intStart As Integer, ByVal varPages() As String) As Boolean
        'Purpose : Return true if the pages are sequence from starting integer, e.g. 1,2,3,4,5
        '           Return false otherwise, e.g. 1,3,5,7,9
        'Inputs  : intStart =   Starting page
        '          varPages =   Array of selected pages
        'Outputs : Boolean

10:     On Error GoTo L0

20:     Dim blnInSequence As Boolean = True
30:     Dim intLastDifference As Integer = 0

40:     For Each strPage As String In varPages
            '1. Compare incremented page value to original value
50:         If CInt(strPage) <> intStart + intLastDifference Then
60:             blnInSequence = False
70:             Exit For
80:         End If

            '2. Re-assign last difference, e.g. in array, position 0 will be 0, position 1 will be intLastDifference
90:         intLastDifference = intLastDifference + 1
100:    Next

110:    Return blnInSequence

120:    Exit Function
L0:
130:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPrint.IsSelectedPagesInSequence")
    End Function

    ''' <summary>
    ''' Runs on every close, whether the result is OK or Cancel.
    ''' </summary>
    Private Sub frmExtractImages_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
10:     On Error GoTo L0

        '2. Save settings
20:     saveSettings()

40:     Exit Sub
L0:
50:     mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPrint.frmExtractImages_FormClosing")
    End Sub

    ''' <summary>
    ''' The printer name is checked only for being non-empty.
    ''' </summary>
    Private Sub cmdPrint_Click(sender As Object, e As EventArgs) Handles cmdPrint.Click

10:     On Error GoTo L0
20:     Dim strPrinter As String = Nothing

30:     strPrinter = cboPrinters.Text

40:     If strPrinter = "" Then
50:         lblWarning.Text = "Please select a printer from the drop down to continue"
60:         lblWarning.Visible = True
70:         Exit Sub
80:     End If

        ' Closes a modal dialog with OK, and FormClosing then saves the chosen options.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

90:     Exit Sub
L0:
100:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmPrint.cmdPrint_Click")
    End Sub

End Class
