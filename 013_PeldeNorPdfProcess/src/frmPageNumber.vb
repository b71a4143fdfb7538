' Dialog for editing page-number insertion settings: on load it reads the stored UI settings into
' an enable checkbox and six position radio buttons, and on save it writes them back, persists
' them and closes with OK. Location codes run 0 to 5, top-left to bottom-right, and both handlers
' report errors through the global error handler.
Imports PeldeNor.PdfHelper

Public Class frmPageNumber
    Private Sub frmPageNumber_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error GoTo L0

        mSettings.objUISettings.ReadUIInsertPageNumber()

        'Added on 06/27/2022
        chkAddPageNumber.Checked = mSettings.objUISettings.InsertPageNumber_intAddPageNumber
        ' A stored code outside 0 to 5 leaves every position button unchecked.
        Select Case mSettings.objUISettings.InsertPageNumber_intPageNumberLocation
            Case Is = 0
                optTopLeft.Checked = True
            Case Is = 1
                optTopCenter.Checked = True
            Case Is = 2
                optTopRight.Checked = True
            Case Is = 3
                optBottomLeft.Checked = True
            Case Is = 4
                optBottomCenter.Checked = True
            Case Is = 5
                optBottomRight.Checked = True
        End Select

        Exit Sub

L0:
    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fSettings.frmSettings_Load")
    End Sub

    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
10:
        On Error GoTo L0

        mSettings.objUISettings.InsertPageNumber_intAddPageNumber = chkAddPageNumber.Checked

        Dim intPageNumLocation As Integer = 0
        ' The chain stops at the first checked button; with none checked, the location stays 0
        ' (top-left).
        If optTopLeft.Checked Then intPageNumLocation = 0 Else If optTopCenter.Checked Then intPageNumLocation = 1 Else If optTopRight.Checked Then intPageNumLocation = 2 Else If optBottomLeft.Checked Then intPageNumLocation = 3 Else If optBottomCenter.Checked Then intPageNumLocation = 4 Else If optBottomRight.Checked Then intPageNumLocation = 5
        mSettings.objUISettings.InsertPageNumber_intPageNumberLocation = intPageNumLocation

1630:
1740:        Call mSettings.objUISettings.SaveUIInsertPageNumber()

        ' Setting the result closes a modally shown form.
        Me.DialogResult = DialogResult.OK

        Exit Sub
L0:
1750:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "fSettings.cmdSave_Click")
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        ' Cancel skips the save, so stored settings stay unchanged.
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
