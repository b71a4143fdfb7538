Imports System.Drawing
Imports System.IO
Imports Microsoft.Win32
Imports PeldeNor.PdfHelper

''' <summary>
''' 013's jobs, each started as the Explorer menus start it: PeldeNor.PdfProcess.exe with the files
''' and the action number, on files made here, from empty settings in the trial. Its windows are
''' clicked and typed into with xdotool, at places relative to the window; the PDFs are checked by
''' their text and their page images.
''' </summary>
Public Class PdfProcessTests
    Implements IDisposable

    Private ReadOnly strDir As String = NewTempDir()
    ''' <summary>The programs this test started; one still open when it ends is closed, so its window can't take the next test's clicks.</summary>
    Private Shared ReadOnly lstStarted As New List(Of Process)

    Public Sub New()
        Registry.CurrentUser.DeleteSubKeyTree("Software\PeldeNor\PdfHelper", False)
        objGlobalSettings = New cSettings
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In lstStarted.Where(Function(objProcess) Not objProcess.HasExited)
            Try
                p.Kill()
            Catch ex As ComponentModel.Win32Exception
                ' It ended on its own after HasExited was read.
            End Try
            p.WaitForExit(10000)
        Next
        lstStarted.Clear()
        Registry.CurrentUser.DeleteSubKeyTree("Software\PeldeNor\PdfHelper", False)
        Registry.CurrentUser.DeleteSubKeyTree("Software\OfficeStandIn", False)
    End Sub

    ''' <summary>
    ''' Stores the settings and writes them to disk at once, for the program started next (Mono's
    ''' registry writes its files a few seconds after a change).
    ''' </summary>
    Private Shared Sub SaveSettings()
        objGlobalSettings.WriteSettings()
        Registry.CurrentUser.OpenSubKey("Software\PeldeNor\PdfHelper").Flush()
    End Sub

    Private Function TextFile(strName As String, strText As String) As String
        Dim strFile As String = Path.Combine(strDir, strName)
        File.WriteAllText(strFile, strText)
        Return strFile
    End Function

    ''' <summary>
    ''' A picture of one colour, 300 x 200 pixels; with more colours a TIFF of one page each.
    ''' </summary>
    Private Function ImageFile(strName As String, ParamArray objColors() As Color) As String
        Dim strFile As String = Path.Combine(strDir, strName)
        Dim lstPages As New List(Of String)
        For Each objColor As Color In objColors
            Using objPage As New Bitmap(300, 200), g As Graphics = Graphics.FromImage(objPage)
                g.Clear(objColor)
                lstPages.Add(strFile & lstPages.Count & ".tif")
                objPage.Save(If(objColors.Length = 1, strFile, lstPages.Last), If(objColors.Length = 1, Imaging.ImageFormat.Png, Imaging.ImageFormat.Tiff))
            End Using
        Next
        If objColors.Length > 1 Then Tool("tiffcp", String.Join(" ", lstPages) & " """ & strFile & """")
        Return strFile
    End Function

    ''' <summary>A zip holding the files under their names.</summary>
    Private Function ZipOf(strName As String, ParamArray strFiles() As String) As String
        Dim strZip As String = Path.Combine(strDir, strName)
        Using objZip As IO.Compression.ZipArchive = IO.Compression.ZipFile.Open(strZip, IO.Compression.ZipArchiveMode.Create)
            For Each strFile As String In strFiles
                IO.Compression.ZipFileExtensions.CreateEntryFromFile(objZip, strFile, Path.GetFileName(strFile))
            Next
        End Using
        Return strZip
    End Function

    ''' <summary>The pages of the PDF as images, 20 dpi.</summary>
    Private Function PageImages(strPdf As String) As List(Of Bitmap)
        Dim strPrefix As String = Path.Combine(NewTempDir(), "page")
        Tool("pdftoppm", "-r 20 -png """ & strPdf & """ """ & strPrefix & """")
        Return Directory.GetFiles(Path.GetDirectoryName(strPrefix)).OrderBy(Function(f) f).Select(Function(f) New Bitmap(f)).ToList()
    End Function

    Private Shared Function HasColor(objPage As Bitmap, objColor As Color) As Boolean
        For x As Integer = 0 To objPage.Width - 1 Step 2
            For y As Integer = 0 To objPage.Height - 1 Step 2
                Dim objPixel As Color = objPage.GetPixel(x, y)
                If Math.Abs(CInt(objPixel.R) - objColor.R) + Math.Abs(CInt(objPixel.G) - objColor.G) + Math.Abs(CInt(objPixel.B) - objColor.B) < 30 Then Return True
            Next
        Next
        Return False
    End Function

    Private Shared Function Start(strArguments As String, Optional strExe As String = Nothing) As Process
        Dim psi As New ProcessStartInfo("mono", """" & If(strExe, Path.Combine(Bin, "PeldeNor.PdfProcess.exe")) & """ " & strArguments) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .WorkingDirectory = Bin}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        lstStarted.Add(Process.Start(psi))
        Return lstStarted.Last
    End Function

    ''' <summary>
    ''' The program started last. On a busy machine Mono's WinForms now and then can't open the X
    ''' display and the program ends at once ("Could not open display"); it is then started again and
    ''' the new one is given.
    ''' </summary>
    Private Shared Function Restarted() As Process
        Dim p As Process = lstStarted.Last
        If p.HasExited AndAlso p.ExitCode <> 0 AndAlso p.StandardError.ReadToEnd().Contains("Could not open display") Then lstStarted.Add(Process.Start(p.StartInfo))
        Return lstStarted.Last
    End Function

    Private Shared Sub Finish(p As Process, Optional intTimeout As Integer = 240000)
        Dim blnExited As Boolean = p.WaitForExit(intTimeout)
        Do While blnExited AndAlso Restarted() IsNot p
            p = lstStarted.Last
            blnExited = p.WaitForExit(intTimeout)
        Loop
        If Not blnExited Then p.Kill()
        Assert.True(blnExited, "The program didn't end")
    End Sub

    ''' <summary>A new folder, where the Office stand-in writes the new mails.</summary>
    Private Shared Function NewOutbox() As String
        Dim strOutbox As String = NewTempDir()
        Registry.SetValue("HKEY_CURRENT_USER\Software\OfficeStandIn", "Outbox", strOutbox)
        Registry.CurrentUser.OpenSubKey("Software\OfficeStandIn").Flush()
        Return strOutbox
    End Function

    Private Shared Function Xdotool(strArguments As String) As String
        Return Tool("xdotool", strArguments).Trim()
    End Function

    ''' <summary>The first shown window whose title starts with strTitle, once there is one.</summary>
    Private Shared Function WaitWindow(strTitle As String, Optional intTries As Integer = 240) As String
        For intTry As Integer = 1 To intTries
            Dim strId As String = Xdotool("search --onlyvisible --name ""^" & strTitle & """").Split(CChar(vbLf)).First()
            If strId <> "" Then Threading.Thread.Sleep(1500) : Return strId
            If lstStarted.Count > 0 Then Restarted()
            Threading.Thread.Sleep(500)
        Next
        Throw New TimeoutException(strTitle)
    End Function

    Private Shared Sub Click(strTitle As String, x As Integer, y As Integer)
        Xdotool("mousemove --window " & WaitWindow(strTitle) & " " & x & " " & y & " click 1")
    End Sub

    ''' <summary>
    ''' Clicks the button at x, y of the window strTitle, again while its file dialog strDialog has not
    ''' opened (a click before the window takes input is lost), then types the file name and presses Enter.
    ''' </summary>
    Private Shared Sub ChooseFile(strTitle As String, x As Integer, y As Integer, strDialog As String, strFile As String)
        For intTry As Integer = 1 To 5
            Click(strTitle, x, y)
            Try
                WaitWindow(strDialog, 60)
                Exit For
            Catch ex As TimeoutException When intTry < 5
            End Try
        Next
        Xdotool("type --delay 10 """ & strFile & """")
        Xdotool("key Return")
    End Sub

    ''' <summary>notes.txt and notes.png share a name without extension: their PDFs keep the extension.</summary>
    <Fact>
    Public Sub QuickPdfPutsOnePdfBesideEachFile()
        Dim strText As String = TextFile("notes.txt", "Quarterly report")
        Dim strPhoto As String = ImageFile("photo.png", Color.LightBlue)
        Dim strScan As String = ImageFile("scan.tif", Color.Yellow, Color.Pink)

        Finish(Start("""" & strText & """ """ & ImageFile("notes.png", Color.LightGreen) & """ """ & strPhoto & """ """ & strScan & """ 1"))

        Assert.Contains("Quarterly report", PdfText(Path.Combine(strDir, "notes.txt.pdf")))
        Assert.True(HasColor(PageImages(Path.Combine(strDir, "notes.png.pdf")).Single(), Color.LightGreen))
        Assert.True(HasColor(PageImages(Path.Combine(strDir, "photo.pdf")).Single(), Color.LightBlue))
        Assert.True(HasColor(PageImages(Path.Combine(strDir, "scan_001.pdf")).Single(), Color.Yellow))
        Assert.True(HasColor(PageImages(Path.Combine(strDir, "scan_002.pdf")).Single(), Color.Pink))
    End Sub

    ''' <summary>
    ''' The zip holds a text and a picture of the same name; the PDF beside it has a page of each.
    ''' </summary>
    <Fact>
    Public Sub QuickPdfOfAZipConvertsEachEntry()
        Dim strZip As String = ZipOf("pack.zip", TextFile("inzip.txt", "Quarterly report"), ImageFile("inzip.png", Color.LightBlue))

        Finish(Start("""" & strZip & """ 1"))

        Dim strPdf As String = Path.Combine(strDir, "pack.pdf")
        Assert.Equal(1, Enumerable.Count(Split(PdfText(strPdf), "Quarterly report")) - 1)
        Assert.Contains(PageImages(strPdf), Function(p) HasColor(p, Color.LightBlue))
    End Sub

    ''' <summary>Action 3 on a zip whose text and picture share a name: the chosen PDF has a page of each.</summary>
    <Fact>
    Public Sub CombineOfAZipConvertsEachEntry()
        Dim strZip As String = ZipOf("pack.zip", TextFile("inzip.txt", "Quarterly report"), ImageFile("inzip.png", Color.LightBlue))
        Dim strCombined As String = Path.Combine(strDir, "Combined.pdf")

        Dim p As Process = Start("""" & strZip & """ 3")
        ChooseFile("Combine into One PDF", 418, 172, "Save As", strCombined)
        Finish(p)

        Assert.Contains("Quarterly report", PdfText(strCombined))
        Assert.Contains(PageImages(strCombined), Function(objPage) HasColor(objPage, Color.LightBlue))
    End Sub

    ''' <summary>
    ''' A watermark chosen with the Watermark button, at the dialog's -45 degrees: its grey letters
    ''' climb down over a band much taller than one line.
    ''' </summary>
    <Fact>
    Public Sub ShellOptionsWatermarkIsTurnedAsTheDialogSays()
        Dim strText As String = TextFile("notes.txt", "Quarterly report")

        Dim p As Process = Start("""" & strText & """ """ & TextFile("other.txt", "Other") & """ 2")
        ' Watermark..., a profile name, Confirm; Subfolder 'Converted', Continue.
        Click("PeldeNor PDF Converter", 200, 277)
        Click("PDF Watermark", 296, 46)
        Xdotool("type --delay 10 Stamp")
        Click("PDF Watermark", 513, 560)
        Click("PeldeNor PDF Converter", 41, 89)
        Click("PeldeNor PDF Converter", 276, 330)
        Finish(p)

        Dim objPage As Bitmap = PageImages(Path.Combine(strDir, "Converted", "notes.pdf")).Single()
        Dim lstRows As List(Of Integer) = Enumerable.Range(objPage.Height \ 4, objPage.Height \ 2).Where(Function(y) Enumerable.Range(0, objPage.Width).Any(Function(x) objPage.GetPixel(x, y).R < 230)).ToList()
        Assert.True(lstRows.Last - lstRows.First > objPage.Height \ 5, lstRows.First & "-" & lstRows.Last)
    End Sub

    ''' <summary>The text and the picture share a name without extension: each gives its page.</summary>
    <Fact>
    Public Sub ShellOptionsConvertAddedFilesIntoOnePdfWithTheDefaultWatermark()
        Dim objWatermark As New cWatermark With {.TemplateName = "Draft", .WatermarkType = enWatermarkType.Text, .watermarkText = {"DRAFT"}, .watermarkFontOpacity = 50, .FontName = "Helvetica"}
        objGlobalSettings.Watermarks.dicList.Add("Draft", objWatermark)
        objGlobalSettings.DefaultTemplateWatermark = "Draft"
        SaveSettings()
        Dim strText As String = TextFile("notes.txt", "Quarterly report")
        Dim strPhoto As String = ImageFile("notes.png", Color.LightBlue)

        Dim p As Process = Start("")
        ChooseFile("PeldeNor PDF Converter", 440, 41, "Open", strText)
        ChooseFile("PeldeNor PDF Converter", 440, 41, "Open", strPhoto)
        Click("PeldeNor PDF Converter", 41, 192)
        Click("PeldeNor PDF Converter", 276, 330)
        Finish(p)

        Dim strMerged As String = Directory.GetFiles(strDir, "MergedDocuments*.pdf").Single()
        Assert.Equal(2, Enumerable.Count(Split(PdfText(strMerged), "DRAFT")) - 1)
        Assert.Contains("Quarterly report", PdfText(strMerged))
        Assert.True(HasColor(PageImages(strMerged)(1), Color.LightBlue))
    End Sub

    <Fact>
    Public Sub ShellOptionsWithFilesSaveProtectedPdfsInTheConvertedFolder()
        Dim objSecurity As New cSecurity With {.TemplateName = "Locked", .blnOpenPassword = True, .strOpenPassword = "open123"}
        objGlobalSettings.Securitys.dicList.Add("Locked", objSecurity)
        objGlobalSettings.DefaultTemplateSecurity = "Locked"
        SaveSettings()
        Dim strText As String = TextFile("notes.txt", "Quarterly report")
        Dim strPhoto As String = ImageFile("notes.png", Color.LightBlue)

        Dim p As Process = Start("""" & strText & """ """ & strPhoto & """ 2")
        Click("PeldeNor PDF Converter", 41, 89)
        Click("PeldeNor PDF Converter", 276, 330)
        Finish(p)

        Dim strPdf As String = Path.Combine(strDir, "Converted", "notes.txt.pdf")
        Assert.DoesNotContain("Quarterly report", PdfText(strPdf))
        Assert.Contains("Quarterly report", PdfText(strPdf, "open123"))
        Assert.True(File.Exists(Path.Combine(strDir, "Converted", "notes.png.pdf")))
    End Sub

    ''' <summary>Explorer's action 2 on one file: Continue with the default Source Folder, Show Output Folder left unchecked opens no folder.</summary>
    <Fact>
    Public Sub ShellOptionsWithOneFileSaveItsPdfBesideIt()
        Dim strOpened As String = RecordOpened()
        Dim p As Process = Start("""" & TextFile("notes.txt", "Quarterly report") & """ 2")
        Click("PeldeNor PDF Converter", 276, 330)
        Finish(p)
        Threading.Thread.Sleep(5000)

        Assert.Contains("Quarterly report", PdfText(Path.Combine(strDir, "notes.pdf")))
        Assert.False(File.Exists(strOpened))
    End Sub

    ''' <summary>Action 2 on one zip, Combine All to One PDF in Source Folder: a page for each entry, once.</summary>
    <Fact>
    Public Sub ShellOptionsWithOneZipCombineEachEntryOnce()
        Dim strZip As String = ZipOf("pack.zip", TextFile("memo.txt", "Quarterly report"), ImageFile("blue.png", Color.LightBlue))

        Dim p As Process = Start("""" & strZip & """ 2")
        Click("PeldeNor PDF Converter", 40, 188)
        Click("PeldeNor PDF Converter", 276, 330)
        Finish(p)

        Assert.Equal(2, PageImages(Path.Combine(strDir, "MergedDocuments.pdf")).Count)
    End Sub

    ''' <summary>Action 2 on a zip of two folders, Combine All to One PDF in Source Folder: a page for each file, once.</summary>
    <Fact>
    Public Sub ShellOptionsWithAZipOfFoldersCombineEachFileOnce()
        Dim strZip As String = Path.Combine(strDir, "pack.zip")
        Using objZip As IO.Compression.ZipArchive = IO.Compression.ZipFile.Open(strZip, IO.Compression.ZipArchiveMode.Create)
            objZip.CreateEntry("docs/")
            IO.Compression.ZipFileExtensions.CreateEntryFromFile(objZip, TextFile("memo.txt", "Quarterly report"), "docs/memo.txt")
            objZip.CreateEntry("pictures/")
            IO.Compression.ZipFileExtensions.CreateEntryFromFile(objZip, ImageFile("blue.png", Color.LightBlue), "pictures/blue.png")
        End Using

        Dim p As Process = Start("""" & strZip & """ 2")
        Click("PeldeNor PDF Converter", 40, 188)
        Click("PeldeNor PDF Converter", 276, 330)
        Finish(p)

        Assert.Equal(2, PageImages(Path.Combine(strDir, "MergedDocuments.pdf")).Count)
    End Sub

    ''' <summary>Action 2 on one multi-page TIFF, Combine All to One PDF in Source Folder: the pages in their order.</summary>
    <Fact>
    Public Sub ShellOptionsWithOneTiffCombineThePagesInOrder()
        Dim p As Process = Start("""" & ImageFile("scan.tif", Color.Yellow, Color.Pink) & """ 2")
        Click("PeldeNor PDF Converter", 40, 186)
        Click("PeldeNor PDF Converter", 276, 330)
        Finish(p)

        Dim lstPages As List(Of Bitmap) = PageImages(Path.Combine(strDir, "MergedDocuments.pdf"))
        Assert.True(HasColor(lstPages(0), Color.Yellow))
        Assert.True(HasColor(lstPages(1), Color.Pink))
    End Sub

    <Fact>
    Public Sub CombineMergesTheFilesIntoTheChosenPdf()
        Dim strText As String = TextFile("notes.txt", "Quarterly report")
        Dim strPhoto As String = ImageFile("photo.png", Color.LightBlue)
        Dim strCombined As String = Path.Combine(strDir, "Combined.pdf")

        Dim p As Process = Start("""" & strText & """ """ & strPhoto & """ 3")
        ChooseFile("Combine into One PDF", 418, 172, "Save As", strCombined)
        Finish(p)

        Dim lstPages As List(Of Bitmap) = PageImages(strCombined)
        Assert.Equal(2, lstPages.Count)
        Assert.Contains("Quarterly report", PdfText(strCombined))
        Assert.True(HasColor(lstPages(1), Color.LightBlue))
    End Sub

    <Fact>
    Public Sub AppendAddsThePagesToTheChosenPdf()
        Dim strExisting As String = Path.Combine(strDir, "existing.pdf")
        Dim p As Process = Start("""" & ImageFile("photo.png", Color.LightBlue) & """ 1")
        Finish(p)
        File.Move(Path.Combine(strDir, "photo.pdf"), strExisting)
        Dim strText As String = TextFile("notes.txt", "Quarterly report")

        p = Start("""" & strText & """ 4")
        ChooseFile("Append to PDF", 398, 197, "Open", strExisting)
        Finish(p)

        Dim lstPages As List(Of Bitmap) = PageImages(strExisting)
        Assert.Equal(2, lstPages.Count)
        Assert.True(HasColor(lstPages(0), Color.LightBlue))
        Assert.Contains("Quarterly report", PdfText(strExisting))
    End Sub

    ''' <summary>Action 4 on one zip, As PDF Pages: the existing page, then a page for each entry, once.</summary>
    <Fact>
    Public Sub AppendOfAZipAddsEachEntryOnce()
        Dim strExisting As String = Path.Combine(strDir, "existing.pdf")
        Finish(Start("""" & ImageFile("photo.png", Color.Yellow) & """ 1"))
        File.Move(Path.Combine(strDir, "photo.pdf"), strExisting)
        Dim strZip As String = ZipOf("pack.zip", TextFile("memo.txt", "Quarterly report"), ImageFile("blue.png", Color.LightBlue))

        Dim p As Process = Start("""" & strZip & """ 4")
        ChooseFile("Append to PDF", 398, 197, "Open", strExisting)
        Finish(p)

        Assert.Equal(3, PageCount(strExisting))
        Assert.True(HasColor(PageImages(strExisting)(0), Color.Yellow))
        Assert.Contains("Quarterly report", PdfText(strExisting))
    End Sub

    ''' <summary>notes.txt and notes.png share a name without extension: their PDFs keep the extension.</summary>
    <Fact>
    Public Sub EmailAttachesThePdfsToANewMail()
        Dim strOutbox As String = NewOutbox()
        Dim strText As String = TextFile("notes.txt", "Quarterly report")

        Finish(Start("""" & strText & """ """ & ImageFile("notes.png", Color.LightBlue) & """ """ & ImageFile("photo.png", Color.LightBlue) & """ 5"))

        Dim strMail As String = File.ReadAllText(Directory.GetFiles(strOutbox, "*.eml").Single())
        Assert.Contains("filename=notes.txt.pdf", strMail)
        Assert.Contains("filename=notes.png.pdf", strMail)
        Assert.Contains("filename=photo.pdf", strMail)
        Assert.False(File.Exists(Path.Combine(strDir, "notes.txt.pdf")))
    End Sub

    ''' <summary>
    ''' Action 5 on a zip and a text with the email setting's one PDF: one attachment, named by the
    ''' setting's default, with the zip's entries (each once) and the text.
    ''' </summary>
    <Fact>
    Public Sub EmailOfAZipAttachesThePdfOfItsEntries()
        Dim strOutbox As String = NewOutbox()
        objGlobalSettings.intEmailChoice = 1
        SaveSettings()
        Dim strZip As String = ZipOf("pack.zip", TextFile("memo.txt", "Quarterly report"), ImageFile("blue.png", Color.LightBlue))

        Finish(Start("""" & strZip & """ """ & TextFile("notes.txt", "Meeting notes") & """ 5"))

        Dim objMail As MimeKit.MimeMessage = MimeKit.MimeMessage.Load(Directory.GetFiles(strOutbox, "*.eml").Single())
        Dim objPdf As MimeKit.MimePart = objMail.Attachments.OfType(Of MimeKit.MimePart).Single()
        Assert.Equal("MergedDocuments.pdf", objPdf.FileName)
        Using objFile As FileStream = File.Create(Path.Combine(strDir, "attached.pdf"))
            objPdf.Content.DecodeTo(objFile)
        End Using
        Assert.Equal(3, PageCount(Path.Combine(strDir, "attached.pdf")))
    End Sub

    ''' <summary>A two-page TIFF with the TIFF setting's one PDF: its pages in their order.</summary>
    <Fact>
    Public Sub AutomationModeConvertsIntoTheOutputFolderOfTheWatchedFolder()
        Dim strOutput As String = NewTempDir()
        Dim objAutomation As New cAutomation With {.SourceFolder = strDir, .OutputFolder = strOutput}
        objGlobalSettings.objAutomationList.dicList.Add(strDir, objAutomation)
        objGlobalSettings.intTiFFChoice = 1
        SaveSettings()

        Finish(Start("""" & ImageFile("new.tif", Color.Yellow, Color.Pink) & """ 7"))

        Dim lstPages As List(Of Bitmap) = PageImages(Path.Combine(strOutput, "new.pdf"))
        Assert.True(HasColor(lstPages(0), Color.Yellow))
        Assert.True(HasColor(lstPages(1), Color.Pink))
    End Sub

    ''' <summary>
    ''' The Editor's plug-in beside the program (a copy of bin/ made of links) makes it the Editor,
    ''' whose settings dialog differs from the Converter's.
    ''' </summary>
    <Fact>
    Public Sub SettingsOpenTheDialogOfTheEdition()
        Dim p As Process = Start("Settings")
        WaitWindow("PDF Output Settings")
        p.Kill()

        Dim strInstall As String = NewTempDir()
        For Each strFile As String In Directory.GetFiles(Bin).Where(Function(f) Not f.EndsWith("Plugin.dll"))
            Tool("ln", """" & strFile & """ """ & Path.Combine(strInstall, Path.GetFileName(strFile)) & """")
        Next
        File.WriteAllText(Path.Combine(strInstall, ShellAppNameEditor), "")
        p = Start("Settings", Path.Combine(strInstall, "PeldeNor.PdfProcess.exe"))
        WaitWindow("PDF Editor Settings")
        p.Kill()
    End Sub

    <Fact>
    Public Sub HelpOfTheSettingsOpensTheConvertersManualBesideTheProgram()
        Dim strOpened As String = RecordOpened()
        Dim p As Process = Start("Settings")
        For intTry As Integer = 1 To 5
            Click("PDF Output Settings", 320, 534)
            Threading.Thread.Sleep(2000)
            If File.Exists(strOpened) Then Exit For
        Next
        p.Kill()

        Dim strManual As String = File.ReadAllText(strOpened).Trim()
        Assert.Equal(Path.Combine(Bin, "PDFConverterManual.pdf"), strManual)
        Assert.Contains("Combine to One Pdf", PdfText(strManual))
    End Sub

    <Fact>
    Public Sub AfterTheTrialTheLicenceDialogOpensAndNothingIsConverted()
        WriteSettingToRegistry("", "linfo", fncEncrypt("<License FirstRun=""" & Today.AddDays(-CONST_TRIAL_DAYS - 1).ToString("yyyy-MM-dd") & """ />"))
        Registry.CurrentUser.OpenSubKey("Software\PeldeNor\PdfHelper").Flush()
        Dim strText As String = TextFile("notes.txt", "Quarterly report")

        Dim p As Process = Start("""" & strText & """ 1")
        WaitWindow("PeldeNor PDF Converter")
        p.Kill()

        Assert.False(File.Exists(Path.Combine(strDir, "notes.pdf")))
    End Sub

    <Fact>
    Public Sub CancelStopsTheConversionAfterTheCurrentFile()
        Dim lstFiles As New List(Of String)
        For intFile As Integer = 1 To 20
            lstFiles.Add("""" & TextFile("notes" & intFile & ".txt", "Quarterly report") & """")
        Next

        Dim p As Process = Start(String.Join(" ", lstFiles) & " 1")
        Click("Progress Status", 482, 68)
        Finish(p)

        Dim intPdfs As Integer = Directory.GetFiles(strDir, "*.pdf").Length
        Assert.InRange(intPdfs, 1, 19)
    End Sub
End Class
