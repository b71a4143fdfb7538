Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports PeldeNor.PdfHelper

''' <summary>
''' 013's PDF tools (actions 8 to 26), each run by the routine Main calls for its action, on the
''' sample PDFs, with their windows answered as a user would; the results are read back from the
''' files.
''' </summary>
Public Class PdfToolsTests
    Implements IClassFixture(Of SamplePdfs), IDisposable

    Private ReadOnly objPdfs As SamplePdfs

    Public Sub New(objSamples As SamplePdfs)
        objPdfs = objSamples
        ResetSettings()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ResetSettings()
    End Sub

    ''' <summary>The text of the page intPage (from 1) of the PDF.</summary>
    Private Shared Function PageText(strPdf As String, intPage As Integer, Optional strPassword As String = "") As String
        Return Tool("pdftotext", If(strPassword = "", "", "-upw " & strPassword & " ") & "-f " & intPage & " -l " & intPage & " """ & strPdf & """ -")
    End Function

    <Fact>
    Public Sub LicenceActivationRefusedByTheServerKeepsTheTrial()
        Dim intPort As Integer = FreePort()
        WriteSettingToRegistry("", "LicenseServerUrl", "http://127.0.0.1:" & intPort & "/RegisterProduct2.php")
        Dim strWarning As String = ""
        Using objServer As Process = StartServer("license.py", "--port " & intPort, intPort)
            RunAction("ShowLicenseForm", Nothing, SetText("txtRegisteredEmail", "someone@example.com"), SetText("txtCode", "ABCD-1234-EFGH"), Click("cmdActivate"),
                      Function(f)
                          strWarning = f.Controls.Find("lblWarning", True).First().Text
                          ' The trial screen has no Exit button: the window is closed.
                          If strWarning <> "" Then f.BeginInvoke(New Action(AddressOf f.Close))
                          Return strWarning <> ""
                      End Function)
            objServer.Kill()
        End Using

        Assert.Equal(LANG_LICENSE_INVALID, strWarning)
        Assert.False(blnRegistered)
        Assert.Equal(CONST_TRIAL_DAYS, intRemainingdays)
    End Sub

    <Fact>
    Public Sub AboutShowsTheTrialDaysLeft()
        Dim strLicense As String = ""
        RunAction("ShowAboutForm", Nothing, Function(f)
                                                strLicense = f.Controls.Find("lblLicense", True).First().Text
                                                Return True
                                            End Function, Click("cmdOK"))

        Assert.Equal("Trial version: " & CONST_TRIAL_DAYS & " days remaining", strLicense)
    End Sub

    ''' <summary>Page 1 has two bookmarks: it starts one PDF.</summary>
    <Fact>
    Public Sub SplitByBookmarksMakesOnePdfPerChapter()
        Dim strPdf As String = objPdfs.CopyOf("Sample.pdf")
        Dim strFolder As String = NewTempDir()
        RunAction("OpenSplitPdf", strPdf, Click("cmdSplitPDFs"), SetText("tbFolder", strFolder), Check("optPagesRange"), Click("cmdSplit"))

        Assert.Equal({"Sample-1-1.pdf", "Sample-2-2.pdf", "Sample-3-3.pdf", "Sample-4-4.pdf"}, Directory.GetFiles(strFolder).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        Assert.Contains("chapter Three", PdfText(Path.Combine(strFolder, "Sample-3-3.pdf")))
        Assert.Equal(1, PageCount(Path.Combine(strFolder, "Sample-3-3.pdf")))
    End Sub

    <Fact>
    Public Sub MergeAppendsTheAddedPdf()
        Dim strPdf As String = objPdfs.CopyOf("Sample.pdf")
        RunAction("OpenMergePdfs", strPdf, Type(objPdfs.CopyOf("Attached.pdf")), Click("cmdMerge"), Type(strPdf))

        Assert.Equal(8, PageCount(strPdf))
        Assert.Contains("chapter One", PageText(strPdf, 5))
        Assert.Contains("Attached.pdf", Tool("qpdf", "--json=2 --json-key=outlines """ & strPdf & """"))
    End Sub

    <Fact>
    Public Sub OrganizeSavesThePagesInTheirNewOrder()
        Dim strPdf As String = objPdfs.CopyOf("Sample.pdf")
        RunAction("OpenOrganizePdf", strPdf, Pick("lvPages", 2), Click("cmdMoveUp"), Pick("lvPages", 3), Click("cmdDelete"), Click("cmdSave"))

        Assert.Equal(3, PageCount(strPdf))
        Assert.Contains("chapter Three", PageText(strPdf, 2))
        Assert.Contains("chapter Two", PageText(strPdf, 3))
    End Sub

    <Fact>
    Public Sub PdfToWordWritesEachPageOnAPageOfTheDocx()
        Dim strPdf As String = objPdfs.CopyOf("Sample.pdf")
        RunAction("OpenSavePdfToDocx", strPdf)

        ' The DOCX laid out by LibreOffice: Sample.pdf.pdf.
        Dim strFolder As String = Path.GetDirectoryName(strPdf)
        Tool("soffice", "-env:UserInstallation=file://" & strFolder & "/profile --headless --convert-to pdf --outdir """ & strFolder & """ """ & strPdf & ".docx""")
        Assert.Equal(4, PageCount(strPdf & ".pdf"))
        Assert.Contains("Text of chapter Four.", PageText(strPdf & ".pdf", 4))
    End Sub

    ''' <summary>Two documents of the same name from two folders are inserted together.</summary>
    <Fact>
    Public Sub InsertedDocumentsOfTheSameNameEachBringTheirOwnPage()
        Dim strPdf As String = objPdfs.CopyOf("Sample.pdf")
        Dim strNotes As String = ""
        For Each strNote As String In {"first", "second"}
            Dim strFile As String = Path.Combine(NewTempDir(), "note.txt")
            File.WriteAllText(strFile, "The " & strNote & " note")
            strNotes &= " """ & strFile & """"
        Next
        RunAction("OpenOrganizePdf", strPdf, Click("cmdInsertFiles"), Type(Trim(strNotes)), Click("cmdSave"), Click("cmdSave"))

        Assert.Equal(6, PageCount(strPdf))
        Assert.Contains("The first note", PdfText(strPdf))
        Assert.Contains("The second note", PdfText(strPdf))
    End Sub

    ''' <summary>Cancel while the web page is converted: the conversion leaves no PDF in the temp folder.</summary>
    <Fact>
    Public Sub CancelOfInsertFromUrlLeavesNoPdfBehind()
        Dim strPage As String = Path.Combine(NewTempDir(), "page.html")
        File.WriteAllText(strPage, "<html><body><h1>Web page</h1></body></html>")
        Dim strTemp As String = GetWindowsTempEpoFolder()
        Dim intBefore As Integer = Directory.GetFiles(strTemp, "*.pdf", SearchOption.AllDirectories).Length
        RunAction("OpenOrganizePdf", objPdfs.CopyOf("Sample.pdf"), Click("cmdInsertUrl"), SetText("tbURL", New Uri(strPage).AbsoluteUri), Click("cmdSave"), Click("cmdCancel"), Click("cmdExit"))

        ' The worker goes on after the dialog has closed.
        Wait(8000)
        Assert.Equal(intBefore, Directory.GetFiles(strTemp, "*.pdf", SearchOption.AllDirectories).Length)
    End Sub

    <Fact>
    Public Sub PageNumbersAreWrittenAtTheChosenPlace()
        Dim strPdf As String = objPdfs.CopyOf("Sample.pdf")
        RunAction("OpenInsertPageNumberToPdf", strPdf, Check("optBottomRight"), Click("cmdSave"))

        Assert.Contains("Page 2 of 4", PageText(strPdf, 2))
    End Sub

    <Fact>
    Public Sub WatermarkPictureIsStampedOnEveryPage()
        Dim strPdf As String = objPdfs.CopyOf("Sample.pdf")
        RunAction("OpenWatermarkPdf", strPdf, SetText("cboTemplates", "Logo"), Check("optImage"), SetText("tbImagePath", Path.Combine(objPdfs.Folder, "green.png")), Click("cmdSave"))

        Dim strPage As String = Path.Combine(NewTempDir(), "page")
        Tool("pdftoppm", "-r 20 -f 4 -l 4 -png -singlefile """ & strPdf & """ """ & strPage & """")
        Using objPage As New Bitmap(strPage & ".png")
            Dim objCenter As Color = objPage.GetPixel(objPage.Width \ 2, objPage.Height \ 2)
            Assert.True(objCenter.G > objCenter.R + 20, objCenter.ToString)
        End Using
        Assert.DoesNotContain("COMPANY", PageText(strPdf, 4))
    End Sub

    <Fact>
    Public Sub ProtectPutsTheOpenPassword()
        Dim strPdf As String = objPdfs.CopyOf("Sample.pdf")
        RunAction("OpenProtectPdf", strPdf, SetText("cboTemplates", "Private"), SetText("tbOpenPassword", "open123"), Click("cmdSave"))

        Assert.DoesNotContain("chapter One", PageText(strPdf, 1))
        Assert.Contains("chapter One", PageText(strPdf, 1, "open123"))
    End Sub

    <Fact>
    Public Sub ProtectWithTheOpenPasswordOffPutsOnlyThePermissionsPassword()
        Dim strPdf As String = objPdfs.CopyOf("Sample.pdf")
        RunAction("OpenProtectPdf", strPdf, SetText("cboTemplates", "Private"), SetText("tbOpenPassword", "open123"), Check("chkRestrictPDF"), SetText("tbPermissionsPassword", "owner123"),
                  Function(f)
                      CType(f.Controls.Find("chkRequireOpenPassword", True).First(), CheckBox).Checked = False
                      Return True
                  End Function, Click("cmdSave"))

        Assert.Contains("chapter One", PageText(strPdf, 1))
    End Sub

    <Fact>
    Public Sub UnlockRemovesThePassword()
        Dim strPdf As String = objPdfs.CopyOf("Locked.pdf")
        RunAction("OpenUnlockPdf", strPdf, Type("secret"))

        Assert.Contains("chapter Two", PageText(strPdf, 2))
    End Sub

    <Fact>
    Public Sub PdfToImagesWritesAPictureOfEachPage()
        Dim strPdf As String = objPdfs.CopyOf("Sample.pdf")
        Dim strFolder As String = NewTempDir()
        objUISettings.PdfToImage_Folder = strFolder
        objUISettings.SaveUIPdfToImage()
        RunAction("OpenPdfToImage", strPdf, Click("cmdSave"), Accept(), Click("cmdExit"))

        Assert.Equal(4, Directory.GetFiles(strFolder, "Sample - *.jpg").Length)
        Using objPage As New Bitmap(Path.Combine(strFolder, "Sample - 1.jpg"))
            Assert.Contains(Enumerable.Range(0, objPage.Height \ 2).Select(Function(y) objPage.GetPixel(objPage.Width \ 5, y)), Function(c) c.R > 200 And c.G < 60)
        End Using
    End Sub

    <Fact>
    Public Sub PdfToImagesOfAllPagesAfterACustomRangeWritesEveryPage()
        Dim strPdf As String = objPdfs.CopyOf("Sample.pdf")
        Dim strFolder As String = NewTempDir()
        objUISettings.PdfToImage_Folder = strFolder
        objUISettings.SaveUIPdfToImage()
        RunAction("OpenPdfToImage", strPdf, Check("optCustom"), SetText("cboStartPage", "2"), SetText("cboEndPage", "3"), Check("optAllPages"), Click("cmdSave"), Accept(), Click("cmdExit"))

        Assert.Equal(4, Directory.GetFiles(strFolder, "Sample - *.jpg").Length)
    End Sub

    <Fact>
    Public Sub PdfToTextSavesOneTextFilePerPage()
        Dim strPdf As String = objPdfs.CopyOf("Locked.pdf")
        RunAction("OpenPdfToText", strPdf, Type("secret"), Check("optFilePerPage"), Click("cmdConvert"), Click("cmdExit"))

        Dim strFolder As String = Path.GetDirectoryName(strPdf)
        Assert.Equal(4, Directory.GetFiles(strFolder, "Locked - *.txt").Length)
        Assert.Contains("chapter Three", File.ReadAllText(Path.Combine(strFolder, "Locked - 3.txt")))
    End Sub

    ''' <summary>
    ''' The attachment is saved out, alone under its own name and with all, removed, and a new file
    ''' is attached with a description.
    ''' </summary>
    <Fact>
    Public Sub AttachmentsAreExtractedRemovedAddedAndDescribed()
        Dim strPdf As String = objPdfs.CopyOf("Attached.pdf")
        Dim strFolder As String = NewTempDir()
        objUISettings.PdfFileInsertion_LastSaveFolderUsed = strFolder
        objUISettings.SaveUIFileInsertion()
        Dim strPicture As String = Path.Combine(objPdfs.Folder, "red.png")
        RunAction("OpenEmbedPdf", strPdf, Pick("lvExistingFiles", 0), Click("cbSave"), Accept(), Click("cbSaveAll"), Accept(), Pick("lvExistingFiles", 0), Click("cbDelete"), Accept(),
                  Click("cbChooseFiles"), Type(strPicture), Pick("lvNewFiles", 0), Click("cbAddDescription"), Type("Red picture"), Click("cmdSave"))

        Assert.Equal({"note (1).txt", "note.txt"}, Directory.GetFiles(strFolder).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n, StringComparer.Ordinal))
        Assert.Equal("Note inside", File.ReadAllText(Path.Combine(strFolder, "note.txt")))
        Dim strAttachments As String = Tool("qpdf", "--list-attachments --verbose """ & strPdf & """")
        Assert.DoesNotContain("note.txt", strAttachments)
        Assert.Contains("red.png", strAttachments)
        Assert.Contains("description: Red picture", strAttachments)
    End Sub

    <Fact>
    Public Sub BatesNumbersCountThePagesAtTheChosenPlace()
        Dim strPdf As String = objPdfs.CopyOf("Sample.pdf")
        RunAction("OpenInsertBatesToPdf", strPdf, SetText("cboTemplates", "Court"), Check("optBottomRight"), Click("cmdSave"))

        ' The text of the lower right part of page 3 (in points from its top left corner).
        Assert.Contains("COMPANY_0003_FILE", Tool("pdftotext", "-f 3 -l 3 -x 300 -y 400 -W 400 -H 500 """ & strPdf & """ -"))
    End Sub

    <Fact>
    Public Sub SignUsesTheCertificateOfTheSettings()
        Dim strFolder As String = NewTempDir()
        Tool("openssl", "req -x509 -newkey rsa:2048 -nodes -days 2 -subj /CN=Test_Signer -keyout """ & Path.Combine(strFolder, "key.pem") & """ -out """ & Path.Combine(strFolder, "cert.pem") & """")
        Tool("openssl", "pkcs12 -export -passout pass:pfx123 -inkey """ & Path.Combine(strFolder, "key.pem") & """ -in """ & Path.Combine(strFolder, "cert.pem") & """ -out """ & Path.Combine(strFolder, "sign.pfx") & """")
        objGlobalSettings.intAddSignature = 1
        objGlobalSettings.strSignaturePath = Path.Combine(strFolder, "sign.pfx")
        objGlobalSettings.strSignaturePassword = "pfx123"
        Dim strPdf As String = objPdfs.CopyOf("Sample.pdf")
        RunAction("OpenSignPdf", strPdf)

        Dim strSignatures As String = Tool("pdfsig", """" & strPdf & """")
        Assert.Contains("Test_Signer", strSignatures)
        Assert.Contains("Signature is Valid", strSignatures)
    End Sub

    <Fact>
    Public Sub ExtractImagesSavesThePicturesOfThePages()
        Dim strPdf As String = objPdfs.CopyOf("Sample.pdf")
        Dim strFolder As String = NewTempDir()
        objUISettings.ExtractImagesFromPdf_Folder = strFolder
        objUISettings.SaveUIExtractImagesFromPdf()
        RunAction("OpenExtractImagesFromPdf", strPdf, Click("cmdSave"))

        Using objPicture As New Bitmap(Path.Combine(strFolder, "Sample_Page 2 image 1.jpg"))
            Assert.Equal(New Size(200, 120), objPicture.Size)
            Assert.True(objPicture.GetPixel(100, 60).G > 100 And objPicture.GetPixel(100, 60).R < 60)
        End Using
    End Sub

    ''' <summary>
    ''' Prints pages 2 and 3 on the file printer of this machine: a CUPS queue whose device is a
    ''' file (set up by .ci/run), in PostScript.
    ''' </summary>
    <Fact>
    Public Sub PrintSendsTheChosenPagesToThePrinter()
        Dim strDevice As String = Split(Tool("lpstat", "-v"), vbLf).First(Function(l) l.Contains("///"))
        Dim strPrinter As String = Split(Mid(strDevice, Len("device for ") + 1), ":")(0)
        Dim strOutput As String = Mid(strDevice, InStr(strDevice, "///") + 2)
        File.Delete(strOutput)
        Dim strPdf As String = objPdfs.CopyOf("Sample.pdf")
        RunAction("PrintPdfFile", strPdf, Click("cmdPrint"), SetText("cboPrinters", strPrinter), Check("optCustomPages"), SetText("tbPages", "2-3"), Click("cmdPrint"))

        For intWait As Integer = 1 To 60
            If File.Exists(strOutput) AndAlso File.ReadAllText(strOutput).Contains("%%EOF") Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Assert.Equal(2, Split(File.ReadAllText(strOutput), vbLf).Count(Function(l) l.StartsWith("%%Page:")))
    End Sub

    <Fact>
    Public Sub OcrSavesTheRecognisedText()
        Dim strText As String = Path.Combine(NewTempDir(), "Scan.txt")
        RunAction("OcrToPdfWord", Path.Combine(objPdfs.Folder, "Scan.pdf"), Click("cmdSaveAsTxt"), Type(strText), Click("cmdExit"))

        Assert.Contains("invoice 4711", File.ReadAllText(strText))
    End Sub
End Class
