''' <summary>
''' Save does not copy the entries into objAutomation. After an OK result, the values are still only
''' in the controls.
''' </summary>
Public Class frmNewAutoFolder

    ''' <summary>
    ''' Read only when blnNewFolder is False, to prefill the controls on Load.
    ''' </summary>
    Public objAutomation As New cAutomation
    ''' <summary>
    ''' Set this before the form loads. True skips prefilling and turns on the check that the Input
    ''' folder is not already watched. False prefills from objAutomation.
    ''' </summary>
    Public blnNewFolder As Boolean

    ''' <summary>
    ''' Checks run in order and stop at the first failure, leaving its message in lblWarning and
    ''' DialogResult unset, so the dialog stays open. DialogResult becomes OK only after every check
    ''' passes. The numeric labels are what Erl reports to subGlobalErrorHandler, so keep them when
    ''' editing.
    ''' </summary>
    Private Sub cmdSave_Click(sender As System.Object, e As System.EventArgs) Handles cmdSave.Click
        ' *****************************************************************************************
        'Routine Name      : cmdSave_Click
        'Inputs parameters : sender As System.Object, e As System.EventArgs
        'Returns           : n/a
        'Date Created      : 20200421
        'Description       : Validate the data input for the automation folder and close the form
        ' *****************************************************************************************
10:     On Error GoTo ErrorHandler

        ' CHECK FOLDERS VALIDITY
20:     If Me.tbSourceFolder.Text = "" Or Not My.Computer.FileSystem.DirectoryExists(Me.tbSourceFolder.Text) Then
30:         Me.lblWarning.Text = "Please select a valid Input folder"
40:         Exit Sub
        End If
60:     If Me.tbOutputFolder.Text = "" Or Not My.Computer.FileSystem.DirectoryExists(Me.tbOutputFolder.Text) Then
70:         Me.lblWarning.Text = "Please select a valid Output folder"
80:         Exit Sub
        End If
100:    If LCase(fncClearEndSlash(Trim(Me.tbOutputFolder.Text))) = LCase(fncClearEndSlash(Trim(Me.tbSourceFolder.Text))) Then
110:        Me.lblWarning.Text = "Input and Output folders cannot be the same one!"
120:        Exit Sub
        End If
140:    If blnNewFolder Then
150:        If objGlobalSettings.objAutomationList.dicList.ContainsKey(Me.tbSourceFolder.Text) Then
160:            Me.lblWarning.Text = "The Input folder '" & Me.tbSourceFolder.Text & "' is already in the list of watched folders for PDF automation!" & vbNewLine & vbNewLine & "Please specify another Input folder"
170:            Exit Sub
            End If
190:    End If

200:    Me.DialogResult = Windows.Forms.DialogResult.OK

210:    Exit Sub
        ' ******************************************************************
ErrorHandler:
220:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmNewAutoFolder.cmdSave_Click")
    End Sub

    ''' <summary>
    ''' Setting DialogResult closes the form when it is shown modally.
    ''' </summary>
    Private Sub cmdExit_Click(sender As System.Object, e As System.EventArgs) Handles cmdExit.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' FBD is shared with the output chooser, so its Description is reset on every call. The text
    ''' box changes only when the user confirms with OK.
    ''' </summary>
    Private Sub cmdChooseSourceFolder_Click(sender As System.Object, e As System.EventArgs) Handles cmdChooseSourceFolder.Click
        ' *****************************************************************************************
        'Routine Name      : cmdChooseSourceFolder_Click
        'Inputs parameters : sender As System.Object, e As System.EventArgs
        'Returns           : n/a
        'Date Created      : 20200421
        'Description       : Select the input folder
        ' *****************************************************************************************
10:     On Error GoTo ErrorHandler

        Me.FBD.Description = "Choose the Input folder from which files will be converted to PDF documents"
20:     If Me.FBD.ShowDialog = Windows.Forms.DialogResult.OK Then
30:         Me.tbSourceFolder.Text = Me.FBD.SelectedPath
40:     End If

50:     Exit Sub
        ' ******************************************************************
ErrorHandler:
60:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmNewAutoFolder.cmdChooseSourceFolder_Click")
    End Sub

    ''' <summary>
    ''' Same shared FBD as the input chooser. Cancelling keeps the current output path.
    ''' </summary>
    Private Sub cmdChooseOutputFolder_Click(sender As System.Object, e As System.EventArgs) Handles cmdChooseOutputFolder.Click
        ' *****************************************************************************************
        'Routine Name      : cmdChooseOutputFolder_Click
        'Inputs parameters : sender As System.Object, e As System.EventArgs
        'Returns           : n/a
        'Date Created      : 20200421
        'Description       : Select the output folder
        ' *****************************************************************************************
10:     On Error GoTo ErrorHandler

        Me.FBD.Description = "Choose the folder where the PDF documents converted from the files of the Input folder will be stored"

20:     If Me.FBD.ShowDialog = Windows.Forms.DialogResult.OK Then
30:         Me.tbOutputFolder.Text = Me.FBD.SelectedPath
40:     End If

50:     Exit Sub
        ' ******************************************************************
ErrorHandler:
60:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmNewAutoFolder.cmdChooseOutputFolder_Click")
    End Sub

    ''' <summary>
    ''' Blank or whitespace-only input is ignored. Items.Contains compares strings by case, so "TXT"
    ''' and "txt" can both be listed. The box is Sorted, so a new entry goes into alphabetical
    ''' position, not at the end. The text box is cleared only when an entry is actually added.
    ''' </summary>
    Private Sub cmdAddNewExtension_Click(sender As System.Object, e As System.EventArgs) Handles cmdAddNewExtension.Click
        ' *****************************************************************************************
        'Routine Name      : cmdAddNewExtension_Click
        'Inputs parameters : sender As System.Object, e As System.EventArgs
        'Returns           : n/a
        'Date Created      : 20200426
        'Description       : Add a new extension to the list
        ' *****************************************************************************************
10:     On Error GoTo ErrorHandler
        Dim strNewExtension As String

20:     strNewExtension = Trim(txtNewExtension.Text)
30:     If strNewExtension <> "" Then
40:         If Not lbExtensions.Items.Contains(strNewExtension) Then
50:             lbExtensions.Items.Add(strNewExtension)
                ' CLEAR THE TEXT BEFORE TO OFFER TO CREATE A NEW ONE
60:             txtNewExtension.Text = ""
70:         End If
80:     End If

90:     Exit Sub
        ' ******************************************************************
ErrorHandler:
100:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmNewAutoFolder.cmdAddNewExtension_Click")
    End Sub

    ''' <summary>
    ''' Each pass removes the first selected item, which drops it from SelectedItems. The loop
    ''' therefore ends once the selection is empty, and it never enumerates a collection that is
    ''' changing under it.
    ''' </summary>
    Private Sub cmdRemoveExtensions_Click(sender As System.Object, e As System.EventArgs) Handles cmdRemoveExtensions.Click
        ' *****************************************************************************************
        'Routine Name      : cmdRemoveExtensions_Click
        'Inputs parameters : sender As System.Object, e As System.EventArgs
        'Returns           : n/a
        'Date Created      : 20200426
        'Description       : Delete the selected extensions from the list
        ' *****************************************************************************************
10:     On Error GoTo ErrorHandler

20:     If lbExtensions.Items.Count = 0 Then
            Exit Sub
        End If
30:     If lbExtensions.SelectedItems Is Nothing Then
            Exit Sub
        End If

40:     If lbExtensions.SelectedItems.Count > 0 Then
            ' MULTIPLE SELECTION FROM THE ITEM
50:         While lbExtensions.SelectedItems.Count > 0
60:             lbExtensions.Items.Remove(lbExtensions.SelectedItems(0))
70:         End While
80:     End If

90:     Exit Sub
        ' ******************************************************************
ErrorHandler:
100:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmNewAutoFolder.cmdRemoveExtensions_Click")
    End Sub

    ''' <summary>
    ''' An empty extension list means every file type is converted, so an existing job with no
    ''' extensions leaves the list box empty. A new job always starts as Active.
    ''' </summary>
    Private Sub frmNewFolder_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        ' *****************************************************************************************
        'Routine Name      : frmNewFolder_Load
        'Inputs parameters : sender As System.Object, e As System.EventArgs
        'Returns           : n/a
        'Date Created      : 20200426
        'Description       : Load data from automation screen
        ' *****************************************************************************************
10:     On Error GoTo ErrorHandler

20:     If Not blnNewFolder Then
            ' IT is an existing folder
30:         If objAutomation.Extensions.dicList.Count > 0 Then
40:             objAutomation.Extensions.ToListBox(lbExtensions)
50:         End If
60:         tbSourceFolder.Text = objAutomation.SourceFolder
70:         tbOutputFolder.Text = objAutomation.OutputFolder
80:         ckhActive.Checked = objAutomation.IsActive
90:
        Else
            ' NEW FOLDER
100:        ckhActive.Checked = True
110:    End If

120:    Exit Sub
        ' ******************************************************************
ErrorHandler:
130:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmNewAutoFolder.Load")
    End Sub

End Class
