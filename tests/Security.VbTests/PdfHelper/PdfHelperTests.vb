Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports PeldeNor.PdfHelper

''' <summary>
''' The shared dialogs and state of 024: each test starts from empty settings, as on a first run,
''' and opens the dialogs the way 013 does.
''' </summary>
Public Class PdfHelperTests
    Implements IDisposable

    Public Sub New()
        Registry.CurrentUser.DeleteSubKeyTree("Software\PeldeNor\PdfHelper", False)
        TOOLBARNAME = "PeldeNor PDF Converter"
        objGlobalSettings = New cSettings
        objGlobalSettings.ReadSettings()
        subGetLicense()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.CurrentUser.DeleteSubKeyTree("Software\PeldeNor\PdfHelper", False)
    End Sub

    Private Shared Function ReadSavedSettings() As cSettings
        Dim objSettings As New cSettings
        objSettings.ReadSettings()
        Return objSettings
    End Function

    <Fact>
    Public Sub SettingsDialogSavesItsValuesAndShowsThemAgain()
        Using frm As New frmSettings
            frm.Show()
            Find(Of TextBox)(frm, "tbTitleCaption").Text = "Draft"
            Find(Of RadioButton)(frm, "optBottomLeft").Checked = True
            Find(Of RadioButton)(frm, "optZipPortfolio").Checked = True
            Find(Of CheckBox)(frm, "chkShowContextMenuEmailPDF").Checked = False
            Find(Of ComboBox)(frm, "cboPDFNamingScheme").SelectedIndex = 3
            Find(Of Button)(frm, "cmdSave").PerformClick()
        End Using

        Dim objSaved As cSettings = ReadSavedSettings()
        Assert.Equal("Draft", objSaved.strTitleCaption)
        Assert.Equal(enBatesPlacement.BottomLeft, CType(objSaved.intPageNumberLocation, enBatesPlacement))
        Assert.Equal(2, objSaved.intZIPChoice)
        Assert.Equal(0, objSaved.intShowContextMenuEmailPDF)
        Assert.Equal(3, objSaved.intNamingScheme)

        objGlobalSettings = objSaved
        Using frm As New frmSettings
            frm.Show()
            Assert.Equal("Draft", Find(Of TextBox)(frm, "tbTitleCaption").Text)
            Assert.True(Find(Of RadioButton)(frm, "optBottomLeft").Checked)
            Assert.True(Find(Of RadioButton)(frm, "optZipPortfolio").Checked)
            Assert.False(Find(Of GroupBox)(frm, "panelConvertToPDFAndEmail").Enabled)
            Assert.Equal(3, Find(Of ComboBox)(frm, "cboPDFNamingScheme").SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub EditorSettingsDialogSavesItsValuesAndShowsThemAgain()
        Using frm As New frmSettingsEditor
            frm.Show()
            Find(Of CheckBox)(frm, "chkOverwritePageSetup").Checked = True
            Find(Of ComboBox)(frm, "cboPaperSize").SelectedIndex = 4
            Find(Of RadioButton)(frm, "optOrientationLandscape").Checked = True
            Find(Of RadioButton)(frm, "optRC4_128").Checked = True
            Find(Of Button)(frm, "cmdSave").PerformClick()
        End Using

        Dim objSaved As cSettings = ReadSavedSettings()
        Assert.Equal(-1, objSaved.intOverwritePageSetup)
        Assert.Equal(4, objSaved.intPaperSize)
        Assert.Equal(1, objSaved.intPaperOrientation)
        Assert.Equal(1, objSaved.intEncryptionAlgorithm)

        objGlobalSettings = objSaved
        Using frm As New frmSettingsEditor
            frm.Show()
            Assert.Equal("A4", Find(Of ComboBox)(frm, "cboPaperSize").Text)
            Assert.True(Find(Of ComboBox)(frm, "cboPaperSize").Enabled)
            Assert.True(Find(Of RadioButton)(frm, "optOrientationLandscape").Checked)
            Assert.True(Find(Of RadioButton)(frm, "optRC4_128").Checked)
        End Using
    End Sub

    <Fact>
    Public Sub SecurityTemplateIsSavedAndLoadedForEditing()
        Using frm As New frmSecurity With {.blnSettingsMode = True}
            frm.Show()
            Find(Of TextBox)(frm, "tbTemplateName").Text = "Confidential"
            Find(Of CheckBox)(frm, "chkRequireOpenPassword").Checked = True
            Find(Of TextBox)(frm, "tbOpenPassword").Text = "open-secret"
            Find(Of CheckBox)(frm, "chkRestrictPDF").Checked = True
            Find(Of TextBox)(frm, "tbPermissionsPassword").Text = "owner-secret"
            Find(Of CheckBox)(frm, "chkAllowPrinting").Checked = True
            Find(Of CheckBox)(frm, "chkAllowCopy").Checked = False
            Find(Of Button)(frm, "cmdSave").PerformClick()
            Assert.Equal(DialogResult.OK, frm.DialogResult)
        End Using

        Assert.DoesNotContain("open-secret", CStr(Registry.CurrentUser.OpenSubKey("Software\PeldeNor\PdfHelper").GetValue("SecurityTemplates")))
        objGlobalSettings = ReadSavedSettings()
        Dim objTemplate As cSecurity = objGlobalSettings.Securitys.dicList("Confidential")
        Assert.Equal("owner-secret", objTemplate.strPermissionsPassword)
        Assert.True(objTemplate.blnAllowPrinting)
        Assert.False(objTemplate.blnAllowCopy)

        Using frm As New frmSecurity With {.blnSettingsMode = True, .TemplateNameToEdit = "Confidential"}
            frm.Show()
            Assert.Equal("open-secret", Find(Of TextBox)(frm, "tbOpenPassword").Text)
            Assert.True(Find(Of CheckBox)(frm, "chkRestrictPDF").Checked)
            Assert.False(Find(Of CheckBox)(frm, "chkAllowCopy").Checked)
        End Using
    End Sub

    <Fact>
    Public Sub SharedSecurityPasswordIsKeptButNotStoredAsPlainText()
        Dim objUI As New cUISettings
        objUI.ReadUISingleFile()
        objUI.PDFSecurity.strOpenPassword = "open-secret"
        objUI.SaveUISingleFile()
        Assert.NotEqual("open-secret", CStr(Registry.CurrentUser.OpenSubKey("Software\PeldeNor\PdfHelper\Security").GetValue("strOpenPassword")))
        objUI.ReadUISingleFile()
        Assert.Equal("open-secret", objUI.PDFSecurity.strOpenPassword)
    End Sub

    <Fact>
    Public Sub BatesTemplateIsSavedAndLoadedForEditing()
        Using frm As New frmBates With {.blnSettingsMode = True}
            frm.Show()
            Find(Of TextBox)(frm, "tbTemplateName").Text = "Case 42"
            Find(Of TextBox)(frm, "tbPrefix").Text = "CASE42-"
            Find(Of TextBox)(frm, "tbDigits").Text = "6"
            Find(Of TextBox)(frm, "tbStart").Text = "100"
            Find(Of RadioButton)(frm, "optBottomRight").Checked = True
            Find(Of RadioButton)(frm, "optRED").Checked = True
            Find(Of Button)(frm, "cmdSave").PerformClick()
            Assert.Equal(DialogResult.OK, frm.DialogResult)
        End Using

        objGlobalSettings = ReadSavedSettings()
        Dim objTemplate As cBate = objGlobalSettings.Bates.dicList("Case 42")
        Assert.Equal("CASE42-", objTemplate.batesPrefix)
        Assert.Equal(6, objTemplate.batesDigits)
        Assert.Equal(100, objTemplate.batesStartAt)
        Assert.Equal(enBatesPlacement.BottomRight, objTemplate.batesPlacement)
        Assert.Equal(CInt(enColors.RED), objTemplate.intFontColor)

        Using frm As New frmBates With {.blnSettingsMode = True, .TemplateNameToEdit = "Case 42"}
            frm.Show()
            Assert.Equal("CASE42-", Find(Of TextBox)(frm, "tbPrefix").Text)
            Assert.True(Find(Of RadioButton)(frm, "optBottomRight").Checked)
        End Using
    End Sub

    <Fact>
    Public Sub WatermarkTemplateIsSavedAndLoadedForEditing()
        Using frm As New frmWatermark With {.blnSettingsMode = True}
            frm.Show()
            Find(Of TextBox)(frm, "tbTemplateName").Text = "Draft stamp"
            Find(Of RadioButton)(frm, "optText").Checked = True
            Find(Of TextBox)(frm, "tbTexts").Text = "DRAFT" & vbCrLf & "do not copy"
            Find(Of Button)(frm, "cmdSave").PerformClick()
            Assert.Equal(DialogResult.OK, frm.DialogResult)
        End Using

        objGlobalSettings = ReadSavedSettings()
        Dim objTemplate As cWatermark = objGlobalSettings.Watermarks.dicList("Draft stamp")
        Assert.Equal(mSettings.enWatermarkType.Text, objTemplate.WatermarkType)
        Assert.Equal({"DRAFT", "do not copy"}, objTemplate.watermarkText)

        Using frm As New frmWatermark With {.blnSettingsMode = True, .TemplateNameToEdit = "Draft stamp"}
            frm.Show()
            Assert.Equal("DRAFT" & vbCrLf & "do not copy", Find(Of TextBox)(frm, "tbTexts").Text)
        End Using
    End Sub

    ''' <summary>
    ''' Stores a trial that began intDaysAgo days before today.
    ''' </summary>
    Private Shared Sub StartTrial(intDaysAgo As Integer)
        WriteSettingToRegistry("", "linfo", fncEncrypt("<License FirstRun=""" & Today.AddDays(-intDaysAgo).ToString("yyyy-MM-dd") & """ />"))
    End Sub

    <Fact>
    Public Sub TrialRunsThirtyDaysFromTheFirstRun()
        Assert.True(subGetLicense())
        Assert.Equal(30, intRemainingdays)
        Assert.False(blnRegistered)

        StartTrial(10)
        Assert.True(subGetLicense())
        Assert.Equal(20, intRemainingdays)

        StartTrial(30)
        Assert.False(subGetLicense())
        Assert.Equal(0, intRemainingdays)

        ' A clock set back before the first run gives no more than the trial's days.
        StartTrial(-5)
        Assert.True(subGetLicense())
        Assert.Equal(30, intRemainingdays)
    End Sub

    ''' <summary>
    ''' New marked the trial, as a first run does; a setting another program saves after that is read.
    ''' </summary>
    <Fact>
    Public Sub SettingSavedByAnotherProgramAfterTheTrialWasMarkedIsRead()
        SaveFromAnotherProcess("Software\PeldeNor\PdfHelper", "strTitleCaption", "Draft")
        Assert.Equal("Draft", ReadSavedSettings().strTitleCaption)
    End Sub

    <Fact>
    Public Sub LicenseDialogShowsTheDaysLeft()
        StartTrial(12)
        subGetLicense()
        Using frm As New fLicense
            frm.Show()
            Assert.Equal("18 days left in your trial", Find(Of Label)(frm, "lblTrialDays").Text)
            Assert.True(Find(Of Panel)(frm, "frameLicenseTrial").Visible)
        End Using
    End Sub

    Private Shared Function Activate(strServerUrl As String) As fLicense
        WriteSettingToRegistry("", "LicenseServerUrl", strServerUrl)
        Dim frm As New fLicense
        frm.Show()
        Find(Of TextBox)(frm, "txtRegisteredEmail").Text = "buyer@example.com"
        Find(Of TextBox)(frm, "txtCode").Text = "TESTKEY-0000PRO"
        Find(Of Button)(frm, "cmdActivate").PerformClick()
        Return frm
    End Function

    <Fact>
    Public Sub ActivationRefusedByTheLicenseServerKeepsTheTrial()
        Dim intPort As Integer = FreePort()
        Using objServer As Process = StartServer("license.py", "--port " & intPort, intPort)
            Try
                Using frm As fLicense = Activate("http://127.0.0.1:" & intPort & "/dbscripts/RegisterProduct2.php")
                    Assert.Equal(LANG_LICENSE_INVALID, Find(Of Label)(frm, "lblWarning").Text)
                    Assert.True(frm.Visible)
                End Using
                Assert.False(blnRegistered)
                subGetLicense()
                Assert.False(blnRegistered)
                Assert.Equal("", strLicensedKey)
                Assert.Equal(30, intRemainingdays)
            Finally
                objServer.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ActivationWithoutReachableServerSaysWhy()
        Using frm As fLicense = Activate("http://127.0.0.1:" & FreePort() & "/dbscripts/RegisterProduct2.php")
            Assert.Equal(LANG_LICENSE_FAILED_POSSIBLE_REASON, Find(Of Label)(frm, "lblFailedMessage").Text)
            Assert.Equal(LANG_LICENSE_INVALID, Find(Of Label)(frm, "lblWarning").Text)
        End Using
        Assert.False(blnRegistered)
    End Sub

    ''' <summary>
    ''' The link "Check for New Update" of the settings window of each edition is drawn, and a click
    ''' where it is drawn asks the update server, whose newer version is offered.
    ''' </summary>
    <Fact>
    Public Sub CheckForNewUpdateOfBothSettingsWindowsOffersTheUpdateServersNewerVersion()
        Dim intPort As Integer = FreePort()
        Using objServer As Process = StartServer("updates.py", "--port " & intPort & " --version 99.0 --date 2026-12-01", intPort)
            Try
                WriteSettingToRegistry("", "UpdateUrl", "http://127.0.0.1:" & intPort & "/")
                For Each frm As Form In {New frmSettings, New frmSettingsEditor}
                    Dim strOffer As String = ""
                    frm.Show()
                    frm.Location = Point.Empty
                    Wait(1000)
                    Dim objLink As LinkLabel = Find(Of LinkLabel)(frm, "chkNewUpdate")
                    Dim objArea As Rectangle = objLink.RectangleToScreen(objLink.ClientRectangle)
                    Dim x As Integer
                    Using objShot As New Bitmap(objArea.Width, objArea.Height), g As Graphics = Graphics.FromImage(objShot)
                        g.CopyFromScreen(objArea.Location, Point.Empty, objArea.Size)
                        ' The first column with a pixel of the link's blue.
                        x = Enumerable.Range(0, objArea.Width).ToList().FindIndex(Function(i) Enumerable.Range(0, objArea.Height).Any(Function(y) CInt(objShot.GetPixel(i, y).B) - objShot.GetPixel(i, y).R > 100))
                    End Using
                    Assert.True(x >= 0, frm.Name & ": the link is not drawn")
                    Answer(Sub(f)
                               strOffer = Find(Of Label)(f, "lblProceed").Text
                               Press(f, "No")
                           End Sub)
                    Tool("xdotool", "mousemove " & objArea.X + x + 3 & " " & objArea.Y + objArea.Height \ 2 & " click 1")
                    Wait(3000)
                    frm.Close()
                    Assert.Contains("(2026-12-01)", strOffer)
                Next
            Finally
                objServer.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>A PDF that the mail can't take (too large for an attachment) is kept, not deleted.</summary>
    <Fact>
    Public Sub PdfThatCannotBeAttachedToTheMailIsKept()
        Dim strPdf As String = IO.Path.Combine(NewTempDir(), "large.pdf")
        Using objFile As IO.FileStream = IO.File.Create(strPdf)
            objFile.SetLength(3L * 1024 * 1024 * 1024)
        End Using
        mAttachFilesToEmail.AttachPDFsToMail(strPdf)
        Assert.True(IO.File.Exists(strPdf))
        IO.File.Delete(strPdf)
    End Sub
End Class
