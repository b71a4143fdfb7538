' Collects a generic name and an existing destination folder for split PDF files. The folder
' button fills the folder box from a folder browser. The split button checks both boxes and sets
' the result to OK only when every check passes, which closes the modal dialog; Cancel closes it
' with Cancel.
Imports PeldeNor.PdfHelper

Public Class frmSplitPdfSettings

    Private Sub cbChooseFolder_Click(sender As Object, e As EventArgs) Handles cbChooseFolder.Click

10:     On Error GoTo l0

20:     FBD.ShowNewFolderButton = True
30:     FBD.Description = "Choose the destination folder to save the split PDF files"
40:     If FBD.ShowDialog() = DialogResult.OK Then
50:         tbFolder.Text = FBD.SelectedPath
60:     End If

70:     Exit Sub

l0:
80:     mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cbChooseFolder_Click")

    End Sub

    ''' <summary>
    ''' A failed check shows its message in the warning label and leaves the dialog open. Both
    ''' values are trimmed, so text of only spaces counts as empty.
    ''' </summary>
    Private Sub cmdSplit_Click(sender As Object, e As EventArgs) Handles cmdSplit.Click

        With Me
10:         On Error GoTo l0
            'SA-150820-1

20:         If Trim(.tbName.Text) = "" Then
30:             .lblWarning.Text = "Generic Name of the PDFs is required."
40:             Exit Sub
            End If

60:         If Trim(.tbFolder.Text) = "" Then
70:             .lblWarning.Text = "Please choose a destination folder Name."
80:             Exit Sub
            End If

100:        If My.Computer.FileSystem.DirectoryExists(Trim(.tbFolder.Text)) = False Then
110:            .lblWarning.Text = "Chosen folder path is invalid!"
120:            Exit Sub
            End If


140:        .DialogResult = DialogResult.OK


        End With

150:    Exit Sub

l0:
160:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cmdSplit_Click")

    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        Me.DialogResult = DialogResult.Cancel

    End Sub
End Class
