Imports System.Drawing
Imports System.IO
Imports System.IO.Compression
Imports System.Windows.Forms
Imports GemBox.Pdf
Imports GemBox.Pdf.Content
Imports Microsoft.Win32
Imports PeldeNor.OcrToPdf
Imports PeldeNor.PdfHelper

''' <summary>
''' The OCR tool's jobs on scans made here, in its windows as a user does them, from empty settings;
''' the dialogs they open are answered through FormsDriver.
''' </summary>
Public Class OcrToPdfTests
    Implements IDisposable

    Private ReadOnly strDir As String = NewTempDir()
    Private ReadOnly lstForms As New List(Of Form)

    Public Sub New()
        Registry.CurrentUser.DeleteSubKeyTree("Software\PeldeNor\PdfHelper", False)
        ' The languages lie in ocr_data beside the program, as in bin/.
        Dim strData As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ocr_data")
        If Not Directory.Exists(strData) Then Process.Start("ln", "-s """ & Path.Combine(Bin, "ocr_data") & """ """ & strData & """").WaitForExit()
        subGetLicense()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        lstForms.ForEach(Sub(f) f.Close())
        Registry.CurrentUser.DeleteSubKeyTree("Software\PeldeNor\PdfHelper", False)
    End Sub

    Private Function Shown(Of T As {Form, New})(Optional objSetup As Action(Of T) = Nothing) As T
        Dim frm As New T
        objSetup?.Invoke(frm)
        lstForms.Add(frm)
        frm.Show()
        Return frm
    End Function

    ''' <summary>
    ''' A scan: the text in black on white, 150 dpi.
    ''' </summary>
    Private Function ScannedImage(strFolder As String, strName As String, strText As String) As String
        Dim strFile As String = Path.Combine(strFolder, strName)
        Directory.CreateDirectory(strFolder)
        Using objImage As New Bitmap(1200, 300), g As Graphics = Graphics.FromImage(objImage), objFont As New Font(FontFamily.GenericSansSerif, 40)
            g.Clear(Color.White)
            g.DrawString(strText, objFont, Brushes.Black, 40, 100)
            objImage.SetResolution(150, 150)
            objImage.Save(strFile, If(strName.EndsWith(".jpg"), Imaging.ImageFormat.Jpeg, Imaging.ImageFormat.Png))
        End Using
        Return strFile
    End Function

    ''' <summary>
    ''' A PDF of scanned pages, one page per text.
    ''' </summary>
    Private Function ScannedPdf(strName As String, ParamArray strTexts() As String) As String
        Dim strFile As String = Path.Combine(strDir, strName)
        Using objDocument As New PdfDocument
            For Each strText As String In strTexts
                Dim objScan As PdfImage = PdfImage.Load(ScannedImage(Path.Combine(strDir, "scans"), strText & ".png", strText))
                objDocument.Pages.Add().Content.Elements.AddGroup().DrawImage(objScan, New PdfPoint(10, 500))
            Next
            objDocument.Save(strFile)
        End Using
        Return strFile
    End Function

    Private Shared Function Queue(frm As fMain) As ListView
        Return Find(Of ListView)(frm, "lvFiles")
    End Function

    <Fact>
    Public Sub TrialStateIsShown()
        Dim frm As fMain = Shown(Of fMain)()

        Assert.Equal("TRIAL EDITION (30 days remaining)", Item(frm, "lblVersion").Text)
    End Sub

    <Fact>
    Public Sub AfterTheTrialOcrAsksForALicenceAndWritesNothing()
        WriteSettingToRegistry("", "linfo", fncEncrypt("<License FirstRun=""" & Today.AddDays(-CONST_TRIAL_DAYS - 1).ToString("yyyy-MM-dd") & """ />"))
        subGetLicense()
        Dim frm As fMain = Shown(Of fMain)()
        Answer(FileName(ScannedImage(strDir, "page.png", "Scanned invoice 4711")))
        Item(frm, "cmdAddFiles").PerformClick()
        Dim objDialog As Form = Nothing

        Answer(Sub(f)
                   objDialog = f
                   f.Close()
               End Sub)
        DirectCast(Item(frm, "cmdOcrToPdf"), ToolStripSplitButton).PerformButtonClick()

        Assert.Equal("TRIAL EDITION", Item(frm, "lblVersion").Text)
        Assert.IsType(Of fLicense)(objDialog)
        Assert.Empty(Directory.GetFiles(strDir, "*.pdf"))
    End Sub

    <Fact>
    Public Sub FilesAndFoldersAreQueuedRemovedAndCleared()
        Dim strScans As String = Path.Combine(strDir, "scans")
        Dim strPage As String = ScannedImage(strScans, "page.png", "Scanned invoice 4711")
        ScannedImage(strScans, "receipt.jpg", "Receipt")
        Using objText As New PdfDocument
            Dim objLine As New PdfFormattedText
            objLine.Append("Typed letter")
            objText.Pages.Add().Content.DrawText(objLine, New PdfPoint(100, 700))
            objText.Save(Path.Combine(strScans, "typed.pdf"))
        End Using
        Dim frm As fMain = Shown(Of fMain)()

        Answer(FileName(strPage))
        Item(frm, "cmdAddFiles").PerformClick()
        Answer(Button("OK"), Button("OK"))
        Item(frm, "cmdAddFolders").PerformClick()
        Assert.Equal({"page.png", "receipt.jpg"}, Queue(frm).Items.Cast(Of ListViewItem).Select(Function(i) i.Text))

        Queue(frm).Items(0).Selected = True
        Item(frm, "cmdDelete").PerformClick()
        Assert.Equal("receipt.jpg", Queue(frm).Items.Cast(Of ListViewItem).Single().Text)
        Item(frm, "cmdClearList").PerformClick()
        Assert.Equal(0, Queue(frm).Items.Count)
    End Sub

    <Fact>
    Public Sub QueueIsReadIntoPdfWordAndTextFilesInTheChosenFolder()
        Dim strOutput As String = NewTempDir()
        Dim frm As fMain = Shown(Of fMain)()
        Answer(FileName(ScannedImage(strDir, "page.png", "Scanned invoice 4711")))
        Item(frm, "cmdAddFiles").PerformClick()
        mGlobals.objUISettings.FolderDestinationFolder = strOutput

        Answer(Button("OK"))
        DirectCast(Item(frm, "cmdOcrToPdf"), ToolStripSplitButton).PerformButtonClick()
        Answer(Button("OK"))
        Item(frm, "cmdOcrToWord").PerformClick()
        Answer(Button("OK"))
        Item(frm, "cmdOcrToText").PerformClick()

        Assert.Contains("invoice 4711", PdfText(Path.Combine(strOutput, "page.pdf")))
        Using objWord As ZipArchive = ZipFile.OpenRead(Path.Combine(strOutput, "page.docx")), objBody As New StreamReader(objWord.GetEntry("word/document.xml").Open())
            Assert.Contains("4711", objBody.ReadToEnd())
        End Using
        Assert.Contains("invoice 4711", File.ReadAllText(Path.Combine(strOutput, "page.txt")))
    End Sub

    <Fact>
    Public Sub HelpManualOpensTheOcrToolsManualBesideIt()
        Dim strOpened As String = RecordOpened()
        Answer(Sub(f)
                   Item(f, "HelpManualToolStripMenuItem").PerformClick()
                   f.Close()
               End Sub)
        PeldeNor.OcrToPdf.mMain.Main()
        Wait(1000)

        Dim strManual As String = File.ReadAllText(strOpened).Trim()
        Assert.Equal(Path.Combine(GetAppFolderPath(), "OcrToPdfManual.pdf"), strManual)
        Assert.Contains("Perform OCR", PdfText(strManual))
    End Sub

    <Fact>
    Public Sub SingleFileIsBrowsedByPageAndReadInTheChosenLanguage()
        Dim strOutput As String = Path.Combine(strDir, "letter.ocr.pdf")
        Dim frm As frmOCR = Shown(Of frmOCR)(Sub(f) f.SourceFile = ScannedPdf("letter.pdf", "Dear customer", "Yours sincerely"))
        Wait(2000)
        Assert.Equal("1 / 2", Item(frm, "cboPages2").Text)

        Item(frm, "cmdNext2").PerformClick()
        Assert.Equal("2 / 2", Item(frm, "cboPages2").Text)
        Assert.Equal("English", Find(Of ComboBox)(frm, "cboLangs").SelectedItem)
        Answer(FileName(strOutput))
        Find(Of Button)(frm, "cmdSaveAsPdf").PerformClick()

        Assert.Contains("Yours sincerely", PdfText(strOutput))
    End Sub
End Class
