Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports PeldeNor.EmailToPDFHelper
Imports PeldeNor.EmailToPDFProcess

Namespace EmailToPDFProcess
    ''' <summary>
    ''' Two mails made through the Office stand-in: an HTML .eml with a Word document, a picture, a
    ''' PDF and a zip attached, and a plain-text .msg with the picture.
    ''' </summary>
    Public Class MailFiles
        Public ReadOnly Folder As String = TestEnv.NewTempDir()
        Public ReadOnly HtmlMail As String = Path.Combine(Folder, "html.eml")
        Public ReadOnly PlainMail As String = Path.Combine(Folder, "plain.msg")

        Public Sub New()
            File.WriteAllText(Path.Combine(Folder, "report.htm"), "<html><body><h1>Quarterly Report</h1><p>Revenue grew by twelve percent.</p></body></html>")
            File.WriteAllText(Path.Combine(Folder, "terms.txt"), "Terms and conditions: pay within 30 days.")
            File.WriteAllText(Path.Combine(Folder, "notes.txt"), "zip notes inside")
            Dim objWord As Object = CreateObject("Word.Application")
            objWord.Documents.Open(Path.Combine(Folder, "report.htm")).SaveAs(Path.Combine(Folder, "report.docx"), 16)
            objWord.Documents.Open(Path.Combine(Folder, "terms.txt")).SaveAs(Path.Combine(Folder, "terms.pdf"), 17)
            Using objPicture As New Drawing.Bitmap(400, 300), objGraphics As Drawing.Graphics = Drawing.Graphics.FromImage(objPicture)
                objGraphics.Clear(Drawing.Color.SkyBlue)
                objGraphics.FillEllipse(Drawing.Brushes.Red, 130, 80, 140, 140)
                objPicture.Save(Path.Combine(Folder, "photo.png"))
            End Using
            Using objZip = IO.Compression.ZipFile.Open(Path.Combine(Folder, "bundle.zip"), IO.Compression.ZipArchiveMode.Create)
                IO.Compression.ZipFileExtensions.CreateEntryFromFile(objZip, Path.Combine(Folder, "notes.txt"), "notes.txt")
            End Using
            Dim objOutlook As Object = CreateObject("Outlook.Application")
            Dim objMail As Object = objOutlook.CreateItem(0)
            objMail.Subject = "Quarterly figures"
            objMail.HTMLBody = "<html><body><h2>Hello Bob</h2><p>Please find the <b>quarterly figures</b> attached.</p></body></html>"
            For Each strFile As String In {"report.docx", "photo.png", "terms.pdf", "bundle.zip"}
                objMail.Attachments.Add(Path.Combine(Folder, strFile))
            Next
            objMail.SaveAs(HtmlMail, 1024)
            objMail = objOutlook.CreateItem(0)
            objMail.Subject = "Plain note"
            objMail.Body = "This is a plain text mail." & vbLf & "Second line of the note."
            objMail.Attachments.Add(Path.Combine(Folder, "photo.png"))
            objMail.SaveAs(PlainMail, 3)
        End Sub
    End Class

    ''' <summary>
    ''' Each job through examples/EmailToPdf, which prepares the mails as the add-in does, starts
    ''' PeldeNor.EmailToPDFProcess with the add-in's command and prints the messages it sends back.
    ''' Every test starts from empty settings.
    ''' </summary>
    Public Class EmailToPDFProcessTests
        Implements IClassFixture(Of MailFiles), IDisposable

        Private Const SETTINGS_KEY As String = "Software\PeldeNor\EmailToPDFHelper"
        Private ReadOnly objMails As MailFiles
        Private ReadOnly strOut As String = TestEnv.NewTempDir()

        Public Sub New(ByVal objMailFiles As MailFiles)
            objMails = objMailFiles
            Registry.CurrentUser.DeleteSubKeyTree(SETTINGS_KEY, False)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Registry.CurrentUser.DeleteSubKeyTree(SETTINGS_KEY, False)
        End Sub

        Private Function EmailToPdf(ByVal strArguments As String) As String
            Dim objResult = TestEnv.Run("EmailToPdf.exe", strArguments, 300000)
            Assert.True(objResult.Item1 = 0, objResult.Item2)
            Return objResult.Item2
        End Function

        ''' <summary>
        ''' The index file that the message names, as the add-in reads it.
        ''' </summary>
        Private Shared Function MessageIndex(ByVal strOutput As String, ByVal strMessage As String) As String
            Return File.ReadAllText(Text.RegularExpressions.Regex.Match(strOutput, "message: " & strMessage & "\|([^|]+)\|").Groups(1).Value.Replace("\", "/"))
        End Function

        Private Shared Function Tool(ByVal strProgram As String, ByVal strArguments As String) As String
            Using objProcess = Process.Start(New ProcessStartInfo(strProgram, strArguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
                Dim strOutput As String = objProcess.StandardOutput.ReadToEnd() & objProcess.StandardError.ReadToEnd()
                objProcess.WaitForExit()
                Return strOutput
            End Using
        End Function

        Private Shared Function PdfText(ByVal strPdf As String, Optional ByVal strPassword As String = "") As String
            Return Tool("pdftotext", If(strPassword = "", "", "-upw " & strPassword & " ") & """" & strPdf & """ -")
        End Function

        Private Shared Function EmbeddedFiles(ByVal strPdf As String) As String
            Return Tool("pdfdetach", "-list """ & strPdf & """")
        End Function

        ''' <summary>
        ''' The share of red or pink pixels on a page, from its image.
        ''' </summary>
        Private Function RedShare(ByVal strPdf As String, ByVal intPage As Integer, Optional ByVal strPassword As String = "") As Double
            Dim strImage As String = Path.Combine(strOut, "page")
            Tool("pdftoppm", If(strPassword = "", "", "-upw " & strPassword & " ") & "-r 20 -png -singlefile -f " & intPage & " -l " & intPage & " """ & strPdf & """ """ & strImage & """")
            Using objPage As New Drawing.Bitmap(strImage & ".png")
                Dim intRed As Integer = 0
                For intX As Integer = 0 To objPage.Width - 1
                    For intY As Integer = 0 To objPage.Height - 1
                        Dim objColor As Drawing.Color = objPage.GetPixel(intX, intY)
                        If objColor.R > 200 And objColor.G < 200 And objColor.B < 200 Then intRed += 1
                    Next
                Next
                Return intRed / (objPage.Width * objPage.Height)
            End Using
        End Function

        <Fact>
        Public Sub SavesAnHtmlMailAndItsAttachmentsAsOnePdf()
            Dim strOutput As String = EmailToPdf("save 2 " & objMails.HtmlMail & " " & Path.Combine(strOut, "mail"))

            Dim strPdf As String = Path.Combine(strOut, "mail.pdf")
            Assert.Contains("message: DOC_GENERATED|PDF|", strOutput)
            Assert.Equal(5, PageCount(strPdf))
            Dim strText As String = PdfText(strPdf)
            Assert.True(strText.IndexOf("Hello Bob") < strText.IndexOf("Quarterly Report") And strText.IndexOf("Quarterly Report") < strText.IndexOf("Terms and conditions"), strText)
            Assert.Contains("zip notes inside", strText)
            Assert.True(RedShare(strPdf, 3) > 0.01)
        End Sub

        <Fact>
        Public Sub SavesAPlainMsgMailAndEachAttachmentAsItsOwnPdf()
            EmailToPdf("save 0 " & objMails.PlainMail & " " & Path.Combine(strOut, "plain"))

            Dim strFolder As String = Path.Combine(strOut, "plain_PDFs")
            Assert.Contains("Second line of the note.", PdfText(Path.Combine(strFolder, "plain.pdf")))
            Assert.Equal(1, PageCount(Path.Combine(strFolder, "photo.png.pdf")))
            Assert.True(RedShare(Path.Combine(strFolder, "photo.png.pdf"), 1) > 0.01)
        End Sub

        <Fact>
        Public Sub MergesAListOfMailsIntoOnePdf()
            Dim strOutput As String = EmailToPdf("merge -1 " & Path.Combine(strOut, "merged.pdf") & " 0 " & objMails.HtmlMail & " " & objMails.PlainMail)

            Dim strPdf As String = Path.Combine(strOut, "merged.pdf")
            Assert.Contains("message: PDF_GENERATED|", strOutput)
            Assert.Equal(7, PageCount(strPdf))
            Dim strText As String = PdfText(strPdf)
            Assert.True(strText.IndexOf("Hello Bob") < strText.IndexOf("zip notes inside") And strText.IndexOf("zip notes inside") < strText.IndexOf("Plain note"), strText)
        End Sub

        <Fact>
        Public Sub CancelInTheProgressWindowStopsTheBatchAndRemovesItsFiles()
            objGlobalSettings = New cSettings
            objGlobalSettings.ReadSettings()
            Dim strList As String = Path.Combine(strOut, "list.xml")
            Dim strItems As String = ""
            For intMail As Integer = 1 To 3
                Dim strPage As String = Path.Combine(strOut, "mail" & intMail & ".htm")
                File.WriteAllText(strPage, "<html><body>Mail " & intMail & "</body></html>")
                strItems &= "<ConvertFile><Format>17</Format><SourceFile>" & strPage & "</SourceFile><DestinationFile>" & Path.Combine(strOut, "out" & intMail) & "</DestinationFile><AttachmentTempFolder/><Subject>Email " & intMail & "</Subject></ConvertFile>"
            Next
            File.WriteAllText(strList, "<DocumentProcess>" & strItems & "<PDFFilePath/></DocumentProcess>")
            mMain.SourceFile = strList
            mMain.WorkMode = mMain.eBatchMode.eBatchPDF

            Using frm As New fOutlookAlert
                AddHandler frm.BackgroundWorker1.ProgressChanged, Sub() frm.cmdCancel.PerformClick()
                frm.ShowDialog()
                ' The window closes, and removes the job's files, only once the worker has stopped using them.
                Assert.False(frm.BackgroundWorker1.IsBusy)
            End Using

            Assert.False(File.Exists(strList))
            Assert.True(Directory.GetFiles(strOut, "out*.pdf").Length < 3)
            Assert.Empty(Directory.GetFiles(strOut, "mail*.htm"))
        End Sub

        <Fact>
        Public Sub AppendsMailPagesAndAttachmentsToAnExistingPdf()
            Dim strPdf As String = Path.Combine(strOut, "existing.pdf")
            File.Copy(Path.Combine(objMails.Folder, "terms.pdf"), strPdf)

            EmailToPdf("append " & CInt(enPDFExportMode.enPDF_AddOrReorderPdfPage) & " " & strPdf & " 0 " & objMails.HtmlMail & " " & objMails.PlainMail)

            Assert.Equal(3, PageCount(strPdf))
            Dim strText As String = PdfText(strPdf)
            Assert.True(strText.IndexOf("Terms and conditions") < strText.IndexOf("Hello Bob") And strText.IndexOf("Hello Bob") < strText.IndexOf("Second line of the note."), strText)
            Assert.Contains("5 embedded files", EmbeddedFiles(strPdf))
        End Sub

        <Fact>
        Public Sub EmbedsTheOriginalAttachmentsInsteadOfConvertingThem()
            EmailToPdf("save " & CInt(enPDFExportMode.FilesToPDFsWithAttachments) & " " & objMails.HtmlMail & " " & Path.Combine(strOut, "embedded"))

            Dim strPdf As String = Path.Combine(strOut, "embedded.pdf")
            Assert.Equal(1, PageCount(strPdf))
            Dim strEmbedded As String = EmbeddedFiles(strPdf)
            Assert.Contains("report.docx", strEmbedded)
            Assert.Contains("bundle.zip", strEmbedded)
        End Sub

        <Fact>
        Public Sub SavingWithTheOriginalAttachmentsNamesThePdfWhereItLies()
            Dim strOutput As String = EmailToPdf("save " & CInt(enPDFExportMode.EmbedAttachmentsIntoEMailPdf) & " " & objMails.PlainMail & " " & Path.Combine(strOut, "beta"))

            Dim strPdf As String = Text.RegularExpressions.Regex.Match(strOutput, "message: DOC_GENERATED\|PDF\|([^|]+)\|").Groups(1).Value.Replace("\", "/")
            Assert.Contains("Second line of the note.", PdfText(strPdf))
        End Sub

        <Fact>
        Public Sub CombinesMailsIntoAPortfolio()
            EmailToPdf("merge " & CInt(enPDFExportMode.MergedAttachments) & " " & Path.Combine(strOut, "portfolio") & " 0 " & objMails.HtmlMail & " " & objMails.PlainMail)

            Dim strPdf As String = Path.Combine(strOut, "portfolio.pdf")
            Assert.StartsWith("Created on", PdfText(strPdf).Trim())
            Dim strEmbedded As String = EmbeddedFiles(strPdf)
            Assert.Contains("2 embedded files", strEmbedded)
            Assert.Contains("Quarterly figures.pdf", strEmbedded)
        End Sub

        <Fact>
        Public Sub AppliesTheWatermarkSecurityAndBatesProfiles()
            Dim strProfiles As String = GetTemplatesFolder()
            SaveTemplate(strProfiles & "Test draft.wprofile", New sPDFWatermark With {.WatermarkType = enWatermarkType.Text, .watermarkText = {"DRAFT"}, .watermarkFontSize = 120, .watermarkFontColor = Drawing.Color.Red, .watermarkFontOpacity = 40})
            SaveTemplate(strProfiles & "Test locked.sprofile", New sPDFSecurity With {.blnOpenPassword = True, .strOpenPassword = "open123"})
            SaveTemplate(strProfiles & "Test case.bprofile", New sPDFBates With {.FontName = "COURIER", .batesFontSize = 10, .batesPrefix = "CASE-", .batesDigits = 5, .batesStartAt = 7})
            For Each strSetting As String() In {({"DefaultTemplateWatermark1", "Test draft"}), ({"DefaultTemplateSecurity1", "Test locked"}), ({"DefaultTemplateBates1", "Test case"}),
                                               ({"intWatermarkPdfFileSystem", "-1"}), ({"intSecurityPdfFileSystem", "-1"}), ({"intBatesPdfFileSystem", "-1"})}
                WriteSettingToRegistry("", strSetting(0), strSetting(1))
            Next
            ' Mono writes the registry to disk a moment later; the process must find the values.
            Registry.CurrentUser.OpenSubKey(SETTINGS_KEY).Flush()

            Try
                EmailToPdf("save 2 " & objMails.PlainMail & " " & Path.Combine(strOut, "stamped"))
            Finally
                For Each strProfile As String In Directory.GetFiles(strProfiles, "Test *")
                    File.Delete(strProfile)
                Next
            End Try

            Dim strPdf As String = Path.Combine(strOut, "stamped.pdf")
            Assert.Contains("Incorrect password", PdfText(strPdf))
            Dim strText As String = PdfText(strPdf, "open123")
            Assert.Contains("DRAFT", strText)
            Assert.Contains("CASE-00007", strText)
            Assert.Contains("CASE-00008", strText)
            Assert.True(RedShare(strPdf, 1, "open123") > 0.01)
        End Sub

        <Fact>
        Public Sub ForwardHandsThePdfsToTheAddinForAForwardMail()
            Dim strOutput As String = EmailToPdf("forward 0 " & objMails.PlainMail)

            Dim strFields As String() = Split(MessageIndex(strOutput, "ATTACH_PDFS_TO_FORWARD_MAIL"), "|")
            Assert.Contains("Second line of the note.", PdfText(strFields(0).Replace("\", "/")))
            Assert.Equal(1, PageCount(strFields(1).Trim().Replace("\", "/")))
            Assert.Equal("Plain note", strFields(2))
        End Sub

        <Fact>
        Public Sub ForwardInSeparatePdfsHandsOnThePdfAttachments()
            Dim strOutput As String = EmailToPdf("forward 0 " & objMails.HtmlMail)

            Dim strPdfs As String() = Split(Split(MessageIndex(strOutput, "ATTACH_PDFS_TO_FORWARD_MAIL"), "|")(1), vbCrLf)
            Assert.Contains("Terms and conditions", PdfText(strPdfs.Single(Function(strPdf) strPdf.EndsWith("terms.pdf")).Replace("\", "/")))
        End Sub

        <Fact>
        Public Sub BatchForwardHandsThePdfsToTheAddinForANewMail()
            Dim strOutput As String = EmailToPdf("batch -1 " & strOut & " 1 " & objMails.HtmlMail & " " & objMails.PlainMail)

            Dim strPdfs As String() = Split(MessageIndex(strOutput, "ATTACH_FILES_TO_NEW_MAIL"), vbCrLf).Where(Function(strPdf) strPdf <> "").ToArray()
            Assert.Equal(4, strPdfs.Length)
            Assert.Contains("Plain note", PdfText(strPdfs.First(Function(strPdf) strPdf.EndsWith("Plain note.pdf")).Replace("\", "/")))
        End Sub

        <Fact>
        Public Sub StickyPdfHandsThePdfToTheAddinForTheOriginalMail()
            Dim strOutput As String = EmailToPdf("sticky " & CInt(enPDFExportMode.WholeEmailAndAttachmentsPDF) & " " & objMails.HtmlMail)

            Dim strFields As String() = Split(MessageIndex(strOutput, "ATTACH_FILES_TO_ORIGINAL_MAIL"), "|")
            Dim strPdf As String = strFields(0).Replace("\", "/")
            Assert.Contains("All_Attachments_and_Email(", strPdf)
            Dim strText As String = PdfText(strPdf)
            Assert.True(strText.IndexOf("Hello Bob") < strText.IndexOf("Quarterly Report"), strText)
            Assert.Contains("report.docx", strFields(3))
        End Sub

        ''' <summary>
        ''' The add-in marks the trial at its first start; what the settings window, a process of its
        ''' own, saves after that is what it reads.
        ''' </summary>
        <Fact>
        Public Sub SettingSavedByAnotherProgramAfterTheTrialWasMarkedIsRead()
            objGlobalSettings = New cSettings
            objGlobalSettings.WriteRegLicense("<License FirstRun=""" & Today.ToString("yyyy-MM-dd") & """ />")
            SaveFromAnotherProcess(SETTINGS_KEY, "intAttachmentsPDF", "0")
            objGlobalSettings.ReadSettings()
            Assert.Equal(enPDFExportMode.SeparatePDF, objGlobalSettings.intAttachmentsPDF)
        End Sub

        <Fact>
        Public Sub SettingsWindowSavesAndShowsAgainEveryOption()
            InitializeLanguagePhrases()
            objGlobalSettings = New cSettings
            objGlobalSettings.ReadSettings()
            Dim strBof As String = Path.Combine(objMails.Folder, "terms.pdf")
            Dim strChanged As String

            Using frm As New fSettings
                frm.Show()
                For Each objControl As Control In AllControls(frm)
                    If TypeOf objControl Is CheckBox Then
                        CType(objControl, CheckBox).Checked = Not CType(objControl, CheckBox).Checked
                    ElseIf TypeOf objControl Is RadioButton AndAlso Not CType(objControl, RadioButton).Checked AndAlso Not objControl.Parent.Controls.OfType(Of RadioButton).Any(Function(opt) opt.Tag IsNot Nothing) Then
                        CType(objControl, RadioButton).Checked = True
                        objControl.Tag = "chosen"
                    ElseIf TypeOf objControl Is ComboBox AndAlso CType(objControl, ComboBox).Items.Count > 1 Then
                        CType(objControl, ComboBox).SelectedIndex = 1
                    ElseIf TypeOf objControl Is TextBox AndAlso Not objControl.Name.StartsWith("txtNew") AndAlso Not objControl.Name.StartsWith("tbSignature") Then
                        objControl.Text = "x" & objControl.Name
                    End If
                Next
                CType(frm.Controls.Find("lbExtensions", True)(0), ListBox).Items.Add("xyz")
                CType(frm.Controls.Find("lbBOF", True)(0), ListView).Items.Add(strBof, "terms.pdf", "pdf")
                CType(frm.Controls.Find("tbImageCompression", True)(0), TrackBar).Value = 37
                strChanged = Snapshot(frm)
                CType(frm.Controls.Find("cmdSave", True)(0), Button).PerformClick()
            End Using

            objGlobalSettings = New cSettings
            objGlobalSettings.ReadSettings()
            Using frm As New fSettings
                frm.Show()
                Assert.Equal(strChanged, Snapshot(frm))
            End Using
        End Sub

        ''' <summary>
        ''' Every option's value, one "name=value" line each.
        ''' </summary>
        Private Shared Function Snapshot(ByVal frm As Form) As String
            Return String.Join(vbLf, AllControls(frm).Where(Function(objControl) objControl.Name <> "").Select(Function(objControl)
                Select Case True
                    Case TypeOf objControl Is CheckBox : Return objControl.Name & "=" & CType(objControl, CheckBox).Checked
                    Case TypeOf objControl Is RadioButton : Return objControl.Name & "=" & CType(objControl, RadioButton).Checked
                    Case TypeOf objControl Is ComboBox, TypeOf objControl Is TextBox : Return objControl.Name & "=" & objControl.Text
                    Case TypeOf objControl Is TrackBar : Return objControl.Name & "=" & CType(objControl, TrackBar).Value
                    Case TypeOf objControl Is ListBox : Return objControl.Name & "=" & String.Join(",", CType(objControl, ListBox).Items.Cast(Of Object))
                    Case TypeOf objControl Is ListView : Return objControl.Name & "=" & String.Join(",", CType(objControl, ListView).Items.Cast(Of ListViewItem).Select(Function(lvi) lvi.Name))
                    Case Else : Return ""
                End Select
            End Function).Where(Function(strLine) strLine <> ""))
        End Function
    End Class
End Namespace
