Imports PeldeNor.PdfHelper

Partial Public Class frmShellOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows the licence dialog modally, then rereads blnEval and blnRegistered to refresh the save
    ''' button, the purchase link and the multiple-file warning.
    ''' </summary>
    Private Sub cmdLicense_Click(sender As Object, e As System.EventArgs) Handles cmdLicense.Click
        'SA-300422-1 Display license form when license button is clicked
10:     On Error GoTo l0

        ' Once the dialog returns, errors are ignored instead of going to l0. This covers the
        ' refresh lines below as well as closing the dialog.
        Dim objfrm As fLicense
20:     objfrm = New fLicense
30:     objfrm.ShowDialog()
40:     On Error Resume Next
50:     objfrm.Close()
60:     objfrm = Nothing
70:     Err.Clear()

80:     cmdSave.Enabled = blnEval
90:     lblPurchase.Visible = Not blnRegistered
100:    If blnEval = True Then
            lblWarningMultiple.Text = ""
        End If
110:    Exit Sub

l0:
120:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmShellOptions.cmdLicense_Click")
    End Sub

    Private Sub cmdAbout_Click(sender As Object, e As EventArgs) Handles cmdAbout.Click
        'SA-030423-1 call show about form on about click
        mMain.ShowAboutForm()
    End Sub

    Private Sub lblHomePage_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblHomePage.LinkClicked
        'visit home page
        mUrl.ProductUrl()
    End Sub

    Private Sub lblFAQs_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblFAQs.LinkClicked
        'visit frequently asked questions url link
        mUrl.KbUrl()
    End Sub

    Private Sub lblPurchase_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblPurchase.LinkClicked
        'visit purchase page
        mUrl.PurchaseUrl()
    End Sub

    Private Sub lblHelp_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblHelp.LinkClicked
        'open pdf help file
        mFunctions.OpenHelpPDFFile()
    End Sub

    ''' <summary>
    ''' Rebuilds PDFParameters.dicFiles from the list view, keyed by file path. Clearing it first
    ''' drops files that were removed from the list. A duplicate path keeps only its first item. An
    ''' error partway through leaves only the items added before it.
    ''' </summary>
    Private Sub UpdateFilesQueue()
10:     On Error GoTo l0

20:     Dim lvItem As ListViewItem = Nothing
30:     Dim fileInfo As mSettings.cFileInfo
40:     Dim itemFile As String = ""
50:     'This function updates the global dictionnary with the files to be processed

        'SA-110820-1 Clear the dictionnary before filling it
60:     mSettings.PDFParameters.dicFiles.Clear()

70:     For Each lvItem In lvFiles.Items
            'Load the content of the Listview into the global dictionary of files
            'SA-110602-1 - QA
            'SA-091220-2 get the file path by the name of the item
80:         itemFile = lvItem.Name
90:         If itemFile = "" Then
                ' This line has no numeric label, so an error here is reported with Erl 90.
                itemFile = lvItem.Tag
            End If
            '02/08/2021
100:        fileInfo = New mSettings.cFileInfo
110:        fileInfo.SourceFile = itemFile
            ' This line has no label, so an error here is reported with Erl 110, the last label
            ' passed.
            fileInfo.SourceFolder = fncClearEndSlash(fncGetFolderPath(itemFile))
120:        If Not mSettings.PDFParameters.dicFiles.ContainsKey(itemFile) Then
130:            mSettings.PDFParameters.dicFiles.Add(fileInfo.SourceFile, fileInfo)
140:        End If
150:    Next
160:    Exit Sub
l0:
170:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmShellOptions.UpdateFilesQueue")
    End Sub

    ''' <summary>
    ''' Replaces the security settings with a new default cSecurity rather than Nothing. It also
    ''' clears the default template name and updates the status bar.
    ''' </summary>
    Private Sub llRemoveSecurity_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llRemoveSecurity.LinkClicked
10:     On Error GoTo l0

20:     PDFParameters.PDFSecurity = New cSecurity
30:     tsPasswordApplied.Text = "No Password Set"
40:     tsPasswordApplied.ImageKey = "NoPassword"
        'SA_230522_1
50:     objGlobalSettings.DefaultTemplateSecurity = ""
        ' This line has no label, so a failure here is reported with Erl 50.
        llRemoveSecurity.Visible = False

60:     Exit Sub

l0:
70:     mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmShellOptions.llRemoveSecurity_LinkClicked")
    End Sub

    ''' <summary>
    ''' Follows the same steps as the security link, for the watermark. Labels 280 and 290 come
    ''' after 20, so Erl values here are not in line order.
    ''' </summary>
    Private Sub llRemoveWatermark_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llRemoveWatermark.LinkClicked
10:     On Error GoTo l0

20:     PDFParameters.PDFWatermark = New cWatermark
280:    tsWatermarkApplied.ImageKey = "NoWatermark"
290:    tsWatermarkApplied.Text = "No Watermark"
        'SA-230522-1
50:     objGlobalSettings.DefaultTemplateWatermark = ""
        llRemoveWatermark.Visible = False


60:     Exit Sub

l0:
70:     mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmShellOptions.llRemoveWatermark_LinkClicked")
    End Sub

    ''' <summary>
    ''' Follows the same steps for Bates, with the same out-of-order labels.
    ''' </summary>
    Private Sub llRemoveBates_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llRemoveBates.LinkClicked
10:     On Error GoTo l0

20:     PDFParameters.PDFBates = New cBate
280:    tsBatesApplied.ImageKey = "NoBates"
290:    tsBatesApplied.Text = "No Bates"
        'SA-230522-1
50:     objGlobalSettings.DefaultTemplateBates = ""
        llRemoveBates.Visible = False


60:     Exit Sub

l0:
70:     mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmShellOptions.llRemoveBates_LinkClicked")
    End Sub

    Private Sub optMultipleSeparateEmailAttachment_CheckedChanged(sender As Object, e As EventArgs) Handles optMultipleSeparateEmailAttachment.CheckedChanged
        'SA-060522-1 If EmailSeparate is selected then hide the "Show output" checkbox since no files will be produced besides the email being sent
        chkShowOutput.Visible = Not optMultipleSeparateEmailAttachment.Checked
    End Sub

    ''' <summary>
    ''' Runs only when a resize ends, so the window can be smaller while it is being dragged.
    ''' Single-file mode is never limited. A height below 500 is raised to exactly 500.
    ''' </summary>
    Private Sub frmShellOptions_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
10:     On Error GoTo l0

        'SA-060522-2 In multiple mode, set a minimum size for the main interface when user resizes the application
20:     If blnSingleFileMode = False Then
30:         If Me.Width < 800 Then
40:             Me.Width = 800
50:         End If
60:         If Me.Height < 500 Then
70:             Me.Height = 500
80:         End If
90:     End If

100:    Exit Sub
l0:
110:    mErrorHandling.subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmShellOptions_ResizeEnd")
    End Sub

    Private Sub chkNewUpdate_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles chkNewUpdate.LinkClicked
        mUpgrade.subCheckUpgrade(False)
    End Sub

    ''' <summary>
    ''' Runs on every close, whatever the reason, so the UI settings are saved even when nothing was
    ''' processed.
    ''' </summary>
    Private Sub frmShellOptions_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        'save the parameters associated for the UI
        SaveUISettings()
    End Sub

    Private Sub lvFiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvFiles.SelectedIndexChanged

    End Sub

End Class
