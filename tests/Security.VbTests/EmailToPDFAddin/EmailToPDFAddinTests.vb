Imports System.Drawing
Imports System.Xml.Linq
Imports System.IO

Namespace EmailToPDFAddin
    ''' <summary>
    ''' The add-in (014) in the Outlook host (OutlookHost.exe), each test on a mail store of its own
    ''' (two mails with an attachment each in Inbox) with its own home (Mono's registry: the store's
    ''' place and the add-in's settings), temp folder (the process's files and pipe) and web opener.
    ''' </summary>
    Public Class EmailToPDFAddinTests
        Private ReadOnly Dir As String = TestEnv.NewTempDir()
        Private ReadOnly Store As String = Path.Combine(Dir, "store")
        Private ReadOnly Out As String = Path.Combine(Dir, "out")
        Private ReadOnly Outbox As String = Path.Combine(Dir, "outbox")

        Public Sub New()
            Directory.CreateDirectory(Path.Combine(Store, "Inbox"))
            Directory.CreateDirectory(Out)
            WriteMail(Path.Combine(Store, "Inbox", "01 Quarterly report.eml"), "Quarterly report", 1)
            WriteMail(Path.Combine(Store, "Inbox", "02 Meeting notes.eml"), "Meeting notes", 2)
            Settings("officestandin", "MailStore", Store, "Outbox", Outbox)
            Directory.CreateDirectory(Path.Combine(Dir, "bin"))
            File.WriteAllText(Path.Combine(Dir, "bin", "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$@"" >> " & Path.Combine(Dir, "opened.txt") & vbLf)
            Process.Start("chmod", "+x " & Path.Combine(Dir, "bin", "xdg-open")).WaitForExit()
        End Sub

        Private Shared Sub WriteMail(strFile As String, strSubject As String, intNumber As Integer, Optional intAttachments As Integer = 1)
            File.WriteAllText(strFile, "From: Alice <alice@example.org>" & vbLf & "To: Bob <bob@example.org>" & vbLf & "Subject: " & strSubject & vbLf &
                "Date: Mon, 01 Dec 2025 10:0" & intNumber & ":00 +0000" & vbLf & "MIME-Version: 1.0" & vbLf & "Content-Type: multipart/mixed; boundary=b" & vbLf & vbLf &
                "--b" & vbLf & "Content-Type: text/html; charset=utf-8" & vbLf & vbLf & "<html><body><p>The " & strSubject & " of the week.</p></body></html>" & vbLf &
                String.Concat(Enumerable.Range(intNumber, intAttachments).Select(Function(i) "--b" & vbLf & "Content-Type: text/plain; name=figures" & i & ".txt" & vbLf &
                "Content-Disposition: attachment; filename=figures" & i & ".txt" & vbLf & vbLf & "Figures of the " & strSubject & vbLf)) & "--b--" & vbLf)
        End Sub

        ''' <summary>Values of a key under HKEY_CURRENT_USER\Software, in Mono's registry of the home.</summary>
        Private Sub Settings(strKey As String, ParamArray arrNamesAndValues As String())
            Dim strFolder = Path.Combine(Dir, "home", ".mono", "registry", "CurrentUser", "software", strKey)
            Directory.CreateDirectory(strFolder)
            Dim objValues As New XElement("values")
            For intIndex = 0 To arrNamesAndValues.Length - 1 Step 2
                objValues.Add(New XElement("value", New XAttribute("name", arrNamesAndValues(intIndex)), New XAttribute("type", "string"), arrNamesAndValues(intIndex + 1)))
            Next
            objValues.Save(Path.Combine(strFolder, "values.xml"))
        End Sub

        ''' <summary>A path as it is typed into the add-in's dialogs.</summary>
        Private Shared Function WindowsPath(strPath As String) As String
            Return strPath.Replace("/", "\")
        End Function

        ''' <summary>Runs the host with the add-in and the commands; returns what it printed.</summary>
        Private Function Host(ParamArray arrCommands As String()) As String
            Dim objStart As New ProcessStartInfo("mono", """" & Path.Combine(TestEnv.Bin, "OutlookHost.exe") & """ PeldeNor.EmailToPDFAddin.dll " &
                String.Join(" ", arrCommands.Select(Function(c) """" & c.Replace("\", "\\").Replace("""", "\""") & """"))) With {
                .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = TestEnv.Bin}
            objStart.EnvironmentVariables("HOME") = Path.Combine(Dir, "home")
            objStart.EnvironmentVariables("TMPDIR") = Path.Combine(Dir, "tmp")
            objStart.EnvironmentVariables("PATH") = Path.Combine(Dir, "bin") & ":" & Environment.GetEnvironmentVariable("PATH")
            objStart.EnvironmentVariables("MONO_IOMAP") = "all"
            Directory.CreateDirectory(Path.Combine(Dir, "tmp"))
            ' The output is read as it comes: the programs the add-in starts hold it open as well.
            Dim objLines As New Concurrent.ConcurrentQueue(Of String)
            Using objHost = Process.Start(objStart)
                AddHandler objHost.OutputDataReceived, Sub(sender, e) objLines.Enqueue(e.Data)
                objHost.BeginOutputReadLine()
                Assert.True(objHost.WaitForExit(900000))
                Threading.Thread.Sleep(500)
                Assert.True(objHost.ExitCode = 0, String.Join(vbLf, objLines))
                Return String.Join(vbLf, objLines)
            End Using
        End Function

        ''' <summary>The PDF's text; its first page, drawn by pdftoppm, must show something.</summary>
        Private Function PdfText(strPdf As String) As String
            Dim strPage = Path.Combine(Dir, "page")
            Process.Start("pdftoppm", "-r 30 -png -f 1 -l 1 """ & strPdf & """ """ & strPage & """").WaitForExit()
            Using objPage As New Bitmap(Directory.GetFiles(Dir, "page*.png").Single())
                Assert.True(Enumerable.Range(0, objPage.Width * objPage.Height).Any(Function(i) objPage.GetPixel(i Mod objPage.Width, i \ objPage.Width).GetBrightness() < 0.5))
            End Using
            Array.ForEach(Directory.GetFiles(Dir, "page*.png"), AddressOf File.Delete)
            Dim objText As New ProcessStartInfo("pdftotext", """" & strPdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
            Using objProcess = Process.Start(objText)
                Return objProcess.StandardOutput.ReadToEnd()
            End Using
        End Function

        ''' <summary>The PDFs attached to a mail file, saved beside it.</summary>
        Private Function AttachedPdfs(strMail As String) As String()
            Return MimeKit.MimeMessage.Load(strMail).Attachments.OfType(Of MimeKit.MimePart).Where(Function(p) p.FileName.EndsWith(".pdf")).Select(
                Function(p)
                    Dim strPdf = Path.Combine(Dir, p.FileName)
                    Using objFile = File.Create(strPdf)
                        p.Content.DecodeTo(objFile)
                    End Using
                    Return strPdf
                End Function).ToArray()
        End Function

        <Fact>
        Public Sub SaveAsPdfWritesTheSelectedMailAndItsAttachmentsInTheSavedMode()
            ' The saved mode combines the two attachments into a PDF of their own; the add-in tells of it
            ' in two messages, the second over the first, which the host closes as the user does.
            WriteMail(Path.Combine(Store, "Inbox", "01 Quarterly report.eml"), "Quarterly report", 1, 2)
            Host("folder Inbox", "select 1", "answer Save file=" & WindowsPath(Out & "/report.pdf"), "click cmdSaveAsPDF", "wait " & Out & "/report_PDFs/report_AttachmentsMerged.pdf 240")
            Dim strText = PdfText(Path.Combine(Out, "report_PDFs", "report.pdf"))
            Assert.Contains("Subject: Quarterly report", strText)
            Assert.Contains("The Quarterly report of the week.", strText)
            Assert.Contains("Figures of the Quarterly report", PdfText(Path.Combine(Out, "report_PDFs", "report_AttachmentsMerged.pdf")))
        End Sub

        <Fact>
        Public Sub ForwardAsPdfPutsTheMailsPdfInANewMail()
            Dim strOutput = Host("folder Inbox", "select 2", "click cmdForwardAsPDF", "wait " & Outbox & "/*.eml 240")
            Dim strMail = Directory.GetFiles(Outbox, "*.eml").Single()
            Assert.Equal("FW: Meeting notes", MimeKit.MimeMessage.Load(strMail).Subject)
            Assert.Contains("The Meeting notes of the week.", PdfText(AttachedPdfs(strMail).Single(Function(f) f.EndsWith("Meeting notes.pdf"))))
        End Sub

        <Fact>
        Public Sub ForwardingMailAndAttachmentsInOnePdfAttachesThatPdfOnce()
            Host("folder Inbox", "select 2", "click cmdForwardCombineAllIntoOnePDF", "wait " & Outbox & "/*.eml 240")
            Assert.Contains("Figures of the Meeting notes", PdfText(AttachedPdfs(Directory.GetFiles(Outbox, "*.eml").Single()).Single()))
        End Sub

        <Fact>
        Public Sub ForwardingSeveralMailsAttachesTheirPdfsToOneNewMail()
            Host("folder Inbox", "select 1,2", "answer Batch optNamingGeneric=true txtGenericName=Mail press=cmdProcess", "click cmdForwardAsPDF", "wait " & Outbox & "/*.eml 300")
            Dim arrPdfs = AttachedPdfs(Directory.GetFiles(Outbox, "*.eml").Single())
            Assert.Contains("Subject: Quarterly report", PdfText(arrPdfs.Single(Function(f) f.EndsWith("Mail1.pdf"))))
            Assert.Contains("Subject: Meeting notes", PdfText(arrPdfs.Single(Function(f) f.EndsWith("Mail2.pdf"))))
        End Sub

        <Fact>
        Public Sub EmbedAsPdfAttachesThePdfToTheMailItself()
            Dim strMail = Path.Combine(Store, "Inbox", "01 Quarterly report.eml")
            Host("folder Inbox", "select 1", "click cmdStickyPDFRibbon_MergedEmailAttachments", "wait """ & strMail & """ 240 application/pdf")
            Dim strText = PdfText(AttachedPdfs(strMail).Single())
            Assert.Contains("The Quarterly report of the week.", strText)
            Assert.Contains("Figures of the Quarterly report", strText)
        End Sub

        <Fact>
        Public Sub EmbeddingSeveralMailsAttachesThePdfOfAnAttachmentWithAPipeInItsName()
            Dim strMail = Path.Combine(Store, "Inbox", "01 Quarterly report.eml")
            File.WriteAllText(strMail, File.ReadAllText(strMail).Replace("figures1.txt", "figures|1.txt"))
            Host("folder Inbox", "select 1,2", "answer fBatchStickyPDF press=cmdProcess", "click cmdStickyPDFRibbon_Individual", "wait """ & Path.Combine(Store, "Inbox", "02 Meeting notes.eml") & """ 240 application/pdf")
            Assert.Contains("Figures of the Quarterly report", PdfText(AttachedPdfs(strMail).Single()))
        End Sub

        <Fact>
        Public Sub BatchExportOfAFolderSavesEachMail()
            Host("folder Inbox", "answer Batch txtDestinationFolder=" & WindowsPath(Out) & " optNamingMetadata=true press=cmdProcess", "click cmdSaveAsSeparatePDFs_F",
                 "wait """ & Out & "/Quarterly report_PDFs/Quarterly report.pdf"" 300", "wait """ & Out & "/Meeting notes_PDFs/Meeting notes.pdf"" 300")
            Assert.Contains("Subject: Quarterly report", PdfText(Path.Combine(Out, "Quarterly report_PDFs", "Quarterly report.pdf")))
            Assert.Contains("Subject: Meeting notes", PdfText(Path.Combine(Out, "Meeting notes_PDFs", "Meeting notes.pdf")))
        End Sub

        <Fact>
        Public Sub CombiningTheSelectionMakesOnePdfOfBothMails()
            Host("folder Inbox", "select 1,2", "answer Save file=" & WindowsPath(Out & "/merged.pdf"), "click cmdCombineSelectedItemsIntoOnePDF", "wait " & Out & "/merged.pdf 300")
            Dim strText = PdfText(Path.Combine(Out, "merged.pdf"))
            Assert.True(strText.IndexOf("Subject: Quarterly report") < strText.IndexOf("Subject: Meeting notes"), strText)
        End Sub

        <Fact>
        Public Sub AutomaticExportOfANewFolderProcessesItsMailsOnRequest()
            Host("folder Inbox", "answer Browse node=" & Store & "/Inbox press=OK", "answer What optNew1=true press=cmdProceed",
                 "answer Automatic press=cmdPickFolder txtDestinationFolder=" & WindowsPath(Out) & " cboMail1=Subject press=cmdAddFolder press=cmdSave",
                 "click cmdAutomaticExport", "wait """ & Out & "/Meeting notes_PDFs/Meeting notes.pdf"" 300")
            Assert.Contains("Subject: Meeting notes", PdfText(Path.Combine(Out, "Meeting notes_PDFs", "Meeting notes.pdf")))
        End Sub

        <Fact>
        Public Sub AMailArrivingInAMonitoredFolderIsSavedAndMarked()
            Settings("peldenor/emailtopdfhelper", "AutoMonitoredFolders", "\\store\Inbox|" & WindowsPath(Out) & "|0|0|0|Subject|||||None|None|None|None")
            WriteMail(Path.Combine(Dir, "invoice.eml"), "Invoice 42", 3)
            Host("deliver " & Dir & "/invoice.eml Inbox", "wait """ & Out & "/Invoice 42_PDFs/Invoice 42.pdf"" 240", "wait " & Store & "/Inbox/invoice.eml 30 SavedAsPDF")
            Assert.Contains("The Invoice 42 of the week.", PdfText(Path.Combine(Out, "Invoice 42_PDFs", "Invoice 42.pdf")))
        End Sub

        <Fact>
        Public Sub AnArrivingMailThatCannotBeSavedIsNotDeleted()
            ' An encrypted mail gives no page without its key, so no PDF is made; the other mail is deleted once saved.
            Settings("peldenor/emailtopdfhelper", "AutoMonitoredFolders", "\\store\Inbox|" & WindowsPath(Out) & "|0|0|0|Subject|||||None|None|None|None", "intDeleteAutoProcessedItems", "1")
            File.WriteAllText(Path.Combine(Dir, "secret.eml"), "From: Alice <alice@example.org>" & vbLf & "To: Bob <bob@example.org>" & vbLf & "Subject: Secret" & vbLf & "MIME-Version: 1.0" & vbLf &
                "Content-Type: application/pkcs7-mime; smime-type=enveloped-data; name=smime.p7m" & vbLf & "Content-Transfer-Encoding: base64" & vbLf & vbLf & "MIAGCSqGSIb3DQEHA6CAMIACAQA=" & vbLf)
            WriteMail(Path.Combine(Dir, "invoice.eml"), "Invoice 42", 3)
            Host("deliver " & Dir & "/secret.eml Inbox", "sleep 3000", "deliver " & Dir & "/invoice.eml Inbox", "wait """ & Store & "/Deleted Items/invoice.eml"" 240")
            Assert.True(File.Exists(Path.Combine(Store, "Inbox", "secret.eml")))
        End Sub

        <Fact>
        Public Sub SettingsStartsTheProcessesSettingsWindow()
            Host("click cmdSettings", "sleep 5000")
            ' The settings window of this test's home waits for the user.
            Dim strSettings = Directory.GetDirectories("/proc").Where(Function(d) Path.GetFileName(d).All(AddressOf Char.IsDigit)).SingleOrDefault(
                Function(d)
                    Try
                        Return File.ReadAllText(d & "/cmdline").Contains("PeldeNor.EmailToPDFProcess.exe" & vbNullChar & "Settings|0|") And File.ReadAllText(d & "/environ").Contains(Dir)
                    Catch ex As Exception When TypeOf ex Is IOException Or TypeOf ex Is UnauthorizedAccessException
                        Return False
                    End Try
                End Function)
            Assert.NotNull(strSettings)
            Process.GetProcessById(CInt(Path.GetFileName(strSettings))).Kill()
        End Sub

        <Fact>
        Public Sub AboutShowsTheEvaluation()
            Assert.Contains("window: About: [Evaluation]", Host("answer About press=cmdOK", "click cmdAboutRibbon"))
        End Sub

        <Fact>
        Public Sub HelpOpensTheHelpTopicsAndTheArticles()
            Host("click cmdHelpPDF", "click kb14", "sleep 1000")
            Assert.Equal({Path.Combine(TestEnv.Bin, "EmailToPDF.pdf"), "https://www.pdfexporter.example/kb/convert-outlook-folder-to-pdf/"}, File.ReadAllLines(Path.Combine(Dir, "opened.txt")))
        End Sub

        <Fact>
        Public Sub ActivationIsRefusedAndTheTrialStays()
            Dim intPort = FreePort()
            Settings("peldenor/emailtopdfhelper", "LicenseServerUrl", "http://127.0.0.1:" & intPort & "/RegisterProduct2.php")
            Using objServer = StartServer("license.py", "--port " & intPort, intPort)
                Dim strOutput = Host("answer Register txtRegisteredEmail=me@example.org txtCode=ABCD-1234 press=cmdActivate press=cmdExit", "click cmdRegisterRibbon",
                                     "answer About press=cmdOK", "click cmdAboutRibbon")
                objServer.Kill()
                Assert.Contains("30 days are left of the trial", strOutput)
                Assert.Contains("Registration-Failed", strOutput)
                Assert.Contains("window: About: [Evaluation]", strOutput)
            End Using
        End Sub

        <Fact>
        Public Sub PurchaseAndSupportOpenTheirPages()
            Host("click cmdPurchaseNowRibbon", "click cmdSupportSubscription", "sleep 1000")
            Assert.Equal({"https://www.pdfexporter.example/purchase/", "https://www.vendor.example/help/AppSupportSubscription.php?App=EPO"}, File.ReadAllLines(Path.Combine(Dir, "opened.txt")))
        End Sub
    End Class
End Namespace
