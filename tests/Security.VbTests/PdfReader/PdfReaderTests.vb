Imports System.IO
Imports System.Windows.Forms
Imports GemBox.Pdf
Imports GemBox.Pdf.Content
Imports Microsoft.Win32
Imports PeldeNor.PdfReader

''' <summary>
''' The PDF Reader's jobs on PDFs made here, done in the viewer as a user does them; the dialogs
''' they open are answered through FormsDriver.
''' </summary>
Public Class PdfReaderTests
    Implements IDisposable

    Private ReadOnly strDir As String = NewTempDir()
    Private frm As frmWebView

    Public Sub New()
        Registry.CurrentUser.DeleteSubKeyTree("Software\PeldeNor\PdfHelper", False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        frm?.Close()
        Registry.CurrentUser.DeleteSubKeyTree("Software\PeldeNor\PdfHelper", False)
    End Sub

    ''' <summary>
    ''' Two pages with notes.txt attached; with a password it opens only with it.
    ''' </summary>
    Private Function MakePdf(strName As String, Optional strPassword As String = "") As String
        Dim strNotes As String = Path.Combine(strDir, "notes.txt")
        File.WriteAllText(strNotes, "Meeting notes")
        Dim strFile As String = Path.Combine(strDir, strName)
        Using objDocument As New PdfDocument
            For Each strText As String In {"First page", "Second page"}
                Dim objText As New PdfFormattedText With {.FontSize = 24}
                objText.Append(strText)
                objDocument.Pages.Add().Content.DrawText(objText, New PdfPoint(100, 700))
            Next
            objDocument.EmbeddedFiles.Add(strNotes)
            If strPassword <> "" Then objDocument.SaveOptions.SetPasswordEncryption().DocumentOpenPassword = strPassword
            objDocument.Save(strFile)
        End Using
        Return strFile
    End Function

    ''' <summary>
    ''' The viewer on the file, as the program shows it when started with the file; a password is
    ''' typed into the prompt.
    ''' </summary>
    Private Sub OpenViewer(strFile As String, Optional strPassword As String = "", Optional lstPrompts As List(Of String) = Nothing)
        frm = New frmWebView
        If strPassword <> "" Then
            Answer(Sub(f)
                       lstPrompts?.Add(Find(Of Label)(f, "lblEnterPassword").Text)
                       Find(Of TextBox)(f, "tbPassword").Text = strPassword
                       Press(f, "OK")
                   End Sub)
        End If
        Assert.True(frm.OpenPdfFile(strFile))
        frm.Show()
    End Sub

    Private ReadOnly Property Attachments As ListView
        Get
            Return Find(Of ListView)(frm, "lvAttachments")
        End Get
    End Property

    ''' <summary>
    ''' Opens the attachments panel and selects the first attachment.
    ''' </summary>
    Private Sub SelectFirstAttachment()
        Item(frm, "cmdShowAttachments").PerformClick()
        Attachments.Items(0).Selected = True
    End Sub

    <Fact>
    Public Sub OpenShowsThePagesAndListsTheAttachments()
        OpenViewer(MakePdf("report.pdf"))

        Dim objView As Control = Find(Of Control)(frm, "WebView21")
        Assert.Equal(2, AllControls(objView).OfType(Of PictureBox).Count())
        Assert.Equal("notes.txt", Attachments.Items.Cast(Of ListViewItem).Single().Text)
        Assert.Equal("Attachments (1)", Item(frm, "cmdShowAttachments").Text)
    End Sub

    <Fact>
    Public Sub PasswordProtectedPdfOpensWithThePasswordAsked()
        Dim lstPrompts As New List(Of String)
        OpenViewer(MakePdf("locked.pdf", "secret"), "secret", lstPrompts)

        Assert.Contains("'locked.pdf' file is password-protected", lstPrompts.Single())
        Assert.Equal("notes.txt", Attachments.Items(0).Text)
    End Sub

    <Fact>
    Public Sub ZoomInOutAndBackTo100()
        OpenViewer(MakePdf("report.pdf"))

        Item(frm, "cmdZoomIn2").PerformClick()
        Item(frm, "cmdZoomIn2").PerformClick()
        Assert.Equal("150 %", Item(frm, "lblZoom").Text)
        Item(frm, "cmdZoomOut2").PerformClick()
        Assert.Equal("125 %", Item(frm, "lblZoom").Text)
        Item(frm, "cmdOriginalSize2").PerformClick()
        Assert.Equal("100 %", Item(frm, "lblZoom").Text)
    End Sub

    <Fact>
    Public Sub SavedCopyOpensWithoutPassword()
        OpenViewer(MakePdf("locked.pdf", "secret"), "secret")
        Dim strCopy As String = Path.Combine(strDir, "copy.pdf")

        Answer(FileName(strCopy))
        Item(frm, "cmdSaveACopy").PerformClick()

        Using objCopy As PdfDocument = PdfDocument.Load(strCopy)
            Assert.Equal(2, objCopy.Pages.Count)
            Assert.Equal(1, objCopy.EmbeddedFiles.Count)
        End Using
    End Sub

    <Fact>
    Public Sub SelectedAttachmentIsSavedAs()
        OpenViewer(MakePdf("locked.pdf", "secret"), "secret")
        Dim strSaved As String = Path.Combine(strDir, "saved.txt")

        SelectFirstAttachment()
        Answer(FileName(strSaved))
        Item(frm, "cmdSaveAttachmentsAs").PerformClick()

        Assert.Equal("Meeting notes", File.ReadAllText(strSaved))
    End Sub

    <Fact>
    Public Sub AllAttachmentsAreSavedIntoTheChosenFolder()
        OpenViewer(MakePdf("report.pdf"))
        Dim strFolder As String = NewTempDir()
        objUiSettings.PdfViewer_LastSaveFolderUsed = strFolder

        Answer(Button("OK"))
        Item(frm, "cmdSaveAllAttachmentsAs").PerformClick()

        Assert.Equal("Meeting notes", File.ReadAllText(Path.Combine(strFolder, "notes.txt")))
    End Sub

    <Fact>
    Public Sub ViewWritesTheAttachmentForItsProgram()
        OpenViewer(MakePdf("report.pdf"))
        Dim strTemp As String = Path.Combine(PeldeNor.PdfHelper.fncGetTempPath(), "notes.txt")
        File.Delete(strTemp)

        SelectFirstAttachment()
        Item(frm, "cmdOpenAttachment").PerformClick()

        Assert.Equal("Meeting notes", File.ReadAllText(strTemp))
    End Sub

    <Fact>
    Public Sub AddedAttachmentIsSavedInThePdf()
        Dim strPdf As String = MakePdf("report.pdf")
        Dim strNew As String = Path.Combine(strDir, "budget.csv")
        File.WriteAllText(strNew, "1;2")
        OpenViewer(strPdf)

        Answer(FileName(strNew))
        Item(frm, "cmdAddAttachments").PerformClick()
        frm.Close()

        Using objSaved As PdfDocument = PdfDocument.Load(strPdf)
            Assert.Equal({"budget.csv", "notes.txt"}, objSaved.EmbeddedFiles.Select(Function(e) e.Value.Name).OrderBy(Function(n) n))
        End Using
    End Sub

    <Fact>
    Public Sub RemovedAttachmentIsGoneFromThePdf()
        Dim strPdf As String = MakePdf("report.pdf")
        OpenViewer(strPdf)

        SelectFirstAttachment()
        Answer(Button("Yes"))
        Item(frm, "cmdRemoveAttachments").PerformClick()

        Assert.Equal(0, Attachments.Items.Count)
        frm.Close()
        Using objSaved As PdfDocument = PdfDocument.Load(strPdf)
            Assert.Equal(0, objSaved.EmbeddedFiles.Count)
        End Using
    End Sub

    <Fact>
    Public Sub RemovingAnAttachmentKeepsThePdfsPassword()
        Dim strPdf As String = MakePdf("locked.pdf", "secret")
        OpenViewer(strPdf, "secret")

        SelectFirstAttachment()
        Answer(Button("Yes"))
        Item(frm, "cmdRemoveAttachments").PerformClick()
        frm.Close()

        Assert.Throws(Of GemBox.Pdf.Security.InvalidPdfPasswordException)(Function() PdfDocument.Load(strPdf))
    End Sub

    <Fact>
    Public Sub AboutShowsTheReaderAndItsVersion()
        PeldeNor.PdfHelper.APP_TITLE = "PeldeNor PDF Reader"
        OpenViewer(MakePdf("report.pdf"))
        Dim strTitle As String = ""

        Answer(Sub(f)
                   strTitle = Find(Of Label)(f, "lblTitle").Text
                   Press(f, "OK")
               End Sub)
        Item(frm, "AboutToolStripMenuItem").PerformClick()

        Assert.Equal("PeldeNor PDF Reader", strTitle)
    End Sub

    <Fact>
    Public Sub HelpManualOpensTheReadersManualBesideIt()
        Dim strOpened As String = RecordOpened()
        PeldeNor.PdfHelper.HELPCHM = "PdfReaderManual.pdf"
        OpenViewer(MakePdf("report.pdf"))

        Item(frm, "HelpManualToolStripMenuItem").PerformClick()
        Wait(1000)

        Dim strManual As String = File.ReadAllText(strOpened).Trim()
        Assert.Equal(Path.Combine(PeldeNor.PdfHelper.GetAppFolderPath(), "PdfReaderManual.pdf"), strManual)
        Assert.Contains("Help Manual", PdfText(strManual))
    End Sub

    <Fact>
    Public Sub ErrorReportShowsWhereTheErrorHappened()
        Dim strReport As String = ""

        Answer(Sub(f)
                   strReport = Find(Of TextBox)(f, "txtReport").Text
                   Press(f, "Close")
               End Sub)
        PeldeNor.PdfHelper.subGlobalErrorHandler("Disk full", 61, 120, "frmWebView.SaveSelectedFiles")

        Assert.Contains("In Function: frmWebView.SaveSelectedFiles", strReport)
        Assert.Contains("Exception Description: Disk full", strReport)
    End Sub
End Class
