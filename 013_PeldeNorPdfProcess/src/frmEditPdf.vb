''' <summary>
''' Organizes the pages of PdfFile: moves and deletes pages, inserts the pages of other documents
''' (frmAddOfficeDocs) or of a web page (frmInsertFromUrl), shows the PDF's permissions
''' (frmProperties), and saves the pages in their new order over the file. Each list item's Tag is
''' its page. OpenPdfFile must succeed before the form is shown.
''' </summary>
Public Class frmEditPdf

    Public PdfFile As String = ""
    Public CorrectPassword As String = ""
    Private docOriginalPdf As PdfDocument = Nothing
    ''' <summary>
    ''' The documents whose pages were inserted; they stay open until the form closes.
    ''' </summary>
    Private lstInsertedDocuments As New List(Of PdfDocument)

    ''' <summary>
    ''' Loads the PDF, asking for its password when it has one, and lists its pages. False when it
    ''' can't be read.
    ''' </summary>
    Public Function OpenPdfFile(ByVal strPdfFile As String) As Boolean
10:     On Error GoTo L0
20:     docOriginalPdf = LoadPdfFile(strPdfFile, CorrectPassword, False)
30:     If docOriginalPdf Is Nothing Then Return False
40:     PdfFile = strPdfFile
50:     AddPages(docOriginalPdf, strPdfFile, CorrectPassword, Enumerable.Range(0, docOriginalPdf.Pages.Count).ToList(), 0)
60:     Return True
L0:
70:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmEditPdf.OpenPdfFile")
    End Function

    ''' <summary>
    ''' Inserts the pages lstPageIndexes (from 0) of objDocument, read from strFile, into the list at
    ''' intPosition, each with its thumbnail.
    ''' </summary>
    Private Sub AddPages(ByVal objDocument As PdfDocument, ByVal strFile As String, ByVal strPassword As String, ByVal lstPageIndexes As List(Of Integer), ByVal intPosition As Integer)
10:     On Error GoTo L0
20:     Dim rasterizer As New SelectPdf.PdfRasterizer
30:     If strPassword = "" Then rasterizer.Load(strFile) Else rasterizer.Load(strFile, strPassword)
40:     rasterizer.Resolution = 12
50:     Dim imgPages() As Image = rasterizer.ConvertToImages()
60:     For Each intIndex As Integer In lstPageIndexes
70:         Dim strKey As String = CStr(ilPages.Images.Count)
80:         ilPages.Images.Add(strKey, imgPages(intIndex))
90:         Dim objItem As New ListViewItem("", strKey)
100:        objItem.Tag = objDocument.Pages(intIndex)
110:        lvPages.Items.Insert(intPosition, objItem)
120:        intPosition += 1
130:    Next
140:    NumberPages()
150:    Exit Sub
L0:
160:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmEditPdf.AddPages")
    End Sub

    ''' <summary>
    ''' Captions each item with its page number in the new order.
    ''' </summary>
    Private Sub NumberPages()
        For Each objItem As ListViewItem In lvPages.Items
            objItem.Text = "Page " & (objItem.Index + 1)
        Next
        lblTitle.Text = fncGetFileName(PdfFile) & " (" & lvPages.Items.Count & " Pages)"
    End Sub

    ''' <summary>
    ''' The page number of the first selected page, 1 when none is selected.
    ''' </summary>
    Private Function CurrentPage() As Integer
        If lvPages.SelectedItems.Count = 0 Then Return 1
        Return lvPages.SelectedItems(0).Index + 1
    End Function

    ''' <summary>
    ''' The list position for a saved insert choice: 0 first, 1 last, 2 the current page, 3 the page
    ''' chosen in cboPages. Inserted pages take the place of that page.
    ''' </summary>
    Private Function InsertPosition(ByVal intChoice As Integer, ByVal cboPages As ComboBox) As Integer
        Select Case intChoice
            Case 0
                Return 0
            Case 1
                Return lvPages.Items.Count
            Case 2
                Return CurrentPage() - 1
            Case Else
                Return CInt(cboPages.Text) - 1
        End Select
    End Function

    Private Sub frmEditPdf_Load(sender As Object, e As EventArgs) Handles MyBase.Load
10:     On Error GoTo L0
20:     objUISettings.ReadUIOrganizePdf()
30:     Me.Width = Math.Max(objUISettings.OrganizePdf_Form_Width, 640)
40:     Me.Height = Math.Max(objUISettings.OrganizePdf_Form_Height, 480)
50:     If objUISettings.OrganizePdf_WindowState <> 0 Then Me.WindowState = FormWindowState.Maximized
60:     Exit Sub
L0:
70:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmEditPdf_Load")
    End Sub

    Private Sub cmdMoveUp_Click(sender As Object, e As EventArgs) Handles cmdMoveUp.Click
        MoveSelectedPage(-1)
    End Sub

    Private Sub cmdMoveDown_Click(sender As Object, e As EventArgs) Handles cmdMoveDown.Click
        MoveSelectedPage(1)
    End Sub

    ''' <summary>
    ''' Moves the first selected page intStep places, when it stays within the list.
    ''' </summary>
    Private Sub MoveSelectedPage(ByVal intStep As Integer)
10:     On Error GoTo L0
20:     If lvPages.SelectedItems.Count = 0 Then Exit Sub
30:     Dim objItem As ListViewItem = lvPages.SelectedItems(0)
40:     Dim intIndex As Integer = objItem.Index + intStep
50:     If intIndex < 0 Or intIndex >= lvPages.Items.Count Then Exit Sub
60:     lvPages.Items.Remove(objItem)
70:     lvPages.Items.Insert(intIndex, objItem)
80:     objItem.Selected = True
90:     NumberPages()
100:    Exit Sub
L0:
110:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmEditPdf.MoveSelectedPage")
    End Sub

    Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click
10:     On Error GoTo L0
20:     If lvPages.SelectedItems.Count = 0 Then Exit Sub
30:     If lvPages.SelectedItems.Count = lvPages.Items.Count Then
40:         MsgBox("A PDF file needs at least one page", MsgBoxStyle.Information)
50:         Exit Sub
60:     End If
70:     For Each objItem As ListViewItem In lvPages.SelectedItems
80:         objItem.Remove()
90:     Next
100:    NumberPages()
110:    Exit Sub
L0:
120:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmEditPdf.cmdDelete_Click")
    End Sub

    ''' <summary>
    ''' Inserts the chosen pages of one document, or all pages of several documents (converted to
    ''' PDF by frmAddOfficeDocs), at the place chosen there.
    ''' </summary>
    Private Sub cmdInsertFiles_Click(sender As Object, e As EventArgs) Handles cmdInsertFiles.Click
10:     On Error GoTo L0
20:     OFD.Filter = GetSupportedFileFilters()
30:     OFD.Multiselect = True
40:     OFD.FileName = ""
50:     If OFD.ShowDialog() <> DialogResult.OK Then Exit Sub

60:     objUISettings.ReadUIInsertOfficeDocs()
70:     Dim fAddOfficeDocs As New frmAddOfficeDocs
80:     fAddOfficeDocs.strChosenFiles = Join(OFD.FileNames, vbNewLine)
90:     fAddOfficeDocs.optCurrentPage.Text &= " (Page " & CurrentPage() & ")"
100:    For intPage As Integer = 1 To lvPages.Items.Count
110:        fAddOfficeDocs.cboPages.Items.Add(intPage)
120:    Next
130:    fAddOfficeDocs.cboPages.Text = CurrentPage()
140:    Select Case objUISettings.InsertOfficeDocs_Position
            ' The numbers frmAddOfficeDocs saves: 0 first, 1 last, 2 custom, 3 current page.
            Case 1
150:            fAddOfficeDocs.optLastPage.Checked = True
160:        Case 2
170:            fAddOfficeDocs.optCustomPage.Checked = True
180:        Case 3
190:            fAddOfficeDocs.optCurrentPage.Checked = True
200:        Case Else
210:            fAddOfficeDocs.optFirstPaage.Checked = True
220:    End Select

230:    If fAddOfficeDocs.ShowDialog() = DialogResult.OK Then
240:        objUISettings.SaveUIInsertOfficeDocs()
250:        Dim intChoice As Integer = Choose(objUISettings.InsertOfficeDocs_Position + 1, 0, 1, 3, 2)
260:        Dim intPosition As Integer = InsertPosition(intChoice, fAddOfficeDocs.cboPages)
270:        If fAddOfficeDocs.SingleFileMode Then
280:            InsertDocument(fAddOfficeDocs.PdfFileTobeAdded, fAddOfficeDocs.OpenPassword, fAddOfficeDocs.newPagesCollection, intPosition)
290:        Else
                ' newPdfCollection is in reverse order, so inserting each at the same place keeps
                ' the order of the chosen files.
300:            For Each strPdf As String In fAddOfficeDocs.newPdfCollection
310:                InsertDocument(strPdf, "", Nothing, intPosition)
320:            Next
330:        End If
340:    End If
350:    fAddOfficeDocs.Dispose()
360:    Exit Sub
L0:
370:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmEditPdf.cmdInsertFiles_Click")
    End Sub

    ''' <summary>
    ''' Inserts the pages lstPageIndexes (all pages when Nothing) of the PDF strPdf at intPosition.
    ''' </summary>
    Private Sub InsertDocument(ByVal strPdf As String, ByVal strPassword As String, ByVal lstPageIndexes As List(Of Integer), ByVal intPosition As Integer)
10:     On Error GoTo L0
20:     Dim objDocument As PdfDocument = LoadPdfFile(strPdf, strPassword, True)
30:     If objDocument Is Nothing Then Exit Sub
40:     lstInsertedDocuments.Add(objDocument)
50:     If lstPageIndexes Is Nothing Then lstPageIndexes = Enumerable.Range(0, objDocument.Pages.Count).ToList()
60:     AddPages(objDocument, strPdf, strPassword, lstPageIndexes, intPosition)
70:     Exit Sub
L0:
80:     subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmEditPdf.InsertDocument")
    End Sub

    ''' <summary>
    ''' Inserts the pages made from a web page at the place chosen in frmInsertFromUrl.
    ''' </summary>
    Private Sub cmdInsertUrl_Click(sender As Object, e As EventArgs) Handles cmdInsertUrl.Click
10:     On Error GoTo L0
20:     Dim fInsertFromUrl As New frmInsertFromUrl
30:     fInsertFromUrl.intCurrentPageNumber = CurrentPage()
40:     fInsertFromUrl.intTotalPdfPages = lvPages.Items.Count
50:     fInsertFromUrl.subIntializeSettings()
60:     If fInsertFromUrl.ShowDialog() = DialogResult.OK Then
            ' The saved choice is 0 first, 1 last, 2 current page, 3 custom.
70:         InsertDocument(fInsertFromUrl.pdfTempFile, "", Nothing, InsertPosition(objUISettings.InsertPageFromUrl_InsertUrlPageAtPosition, fInsertFromUrl.cboPages))
80:     End If
90:     fInsertFromUrl.Dispose()
100:    Exit Sub
L0:
110:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmEditPdf.cmdInsertUrl_Click")
    End Sub

    ''' <summary>
    ''' Shows Yes or No for each permission row of frmProperties, in its order; a PDF without
    ''' encryption allows everything.
    ''' </summary>
    Private Sub cmdProperties_Click(sender As Object, e As EventArgs) Handles cmdProperties.Click
10:     On Error GoTo L0
20:     Dim enPermissions As PdfUserAccessPermissions = CType(255, PdfUserAccessPermissions)
30:     Dim objEncryption As PdfPasswordEncryption = TryCast(docOriginalPdf.SaveOptions.Encryption, PdfPasswordEncryption)
40:     If objEncryption IsNot Nothing Then enPermissions = objEncryption.Permissions
50:     Dim enRows() As PdfUserAccessPermissions = {PdfUserAccessPermissions.Printing, PdfUserAccessPermissions.ModifyingContents, PdfUserAccessPermissions.ExtractingContent,
            PdfUserAccessPermissions.AnnotatingAndFormFilling, PdfUserAccessPermissions.AssemblyDocument, PdfUserAccessPermissions.AccessibilitySupport,
            PdfUserAccessPermissions.FillingFormFields, PdfUserAccessPermissions.GoodQualityPrinting}
60:     Dim fProperties As New frmProperties
70:     fProperties.Text &= " - " & fncGetFileName(PdfFile)
80:     For intRow As Integer = 0 To enRows.Length - 1
90:         fProperties.lvPermissions.Items(intRow).SubItems.Add(IIf((enPermissions And enRows(intRow)) <> 0, "Yes", "No"))
100:    Next
110:    fProperties.ShowDialog()
120:    fProperties.Dispose()
130:    Exit Sub
L0:
140:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmEditPdf.cmdProperties_Click")
    End Sub

    ''' <summary>
    ''' Writes the listed pages, in their order, over PdfFile with the file's own encryption.
    ''' </summary>
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
10:     On Error GoTo L0
20:     Dim objNewDocument As New PdfDocument
30:     For Each objItem As ListViewItem In lvPages.Items
40:         objNewDocument.Pages.Kids.AddClone(CType(objItem.Tag, PdfPage))
50:     Next
60:     objNewDocument.Save(PdfFile, docOriginalPdf.SaveOptions)
70:     objNewDocument.Close()
80:     DisplayMessageInfo(fncGetFileName(PdfFile) & " is saved with " & lvPages.Items.Count & " pages")
90:     Me.DialogResult = DialogResult.OK
100:    Exit Sub
L0:
110:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmEditPdf.cmdSave_Click")
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub frmEditPdf_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
10:     On Error GoTo L0
20:     If Me.WindowState = FormWindowState.Normal Then
30:         objUISettings.OrganizePdf_Form_Width = Me.Width
40:         objUISettings.OrganizePdf_Form_Height = Me.Height
50:     End If
60:     objUISettings.OrganizePdf_WindowState = IIf(Me.WindowState = FormWindowState.Maximized, 1, 0)
70:     objUISettings.SaveUIOrganizePdf()
80:     For Each objDocument As PdfDocument In lstInsertedDocuments
90:         objDocument.Close()
100:    Next
110:    lstInsertedDocuments.Clear()
120:    Exit Sub
L0:
130:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmEditPdf.frmEditPdf_FormClosing")
    End Sub
End Class
