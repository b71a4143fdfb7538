Public Class frmSilentClient
    ''' <summary>
    ''' The form is placed in the bottom-right corner of the screen's working area. Width and Height
    ''' are read after InitializeComponent, so the designer size is already set. For example, a
    ''' working area ending at 1920 by 1040 and a 300 by 200 form put the top-left corner at 1620,
    ''' 840.
    ''' </summary>
    Public Sub New()
        MyBase.New
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        SetDesktopLocation(My.Computer.Screen.WorkingArea.Right - Me.Width, My.Computer.Screen.WorkingArea.Bottom - Me.Height)
    End Sub

    ''' <summary>
    ''' The numeric labels in this method let Erl tell the error handler which step failed.
    ''' </summary>
    Private Sub frmSilentClient_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
10:
        On Error GoTo L0
20:
        Dim strInfo As String = ""
30:
        strInfo = String.Format("Version {0}", My.Application.Info.Version.ToString)
40:
        strInfo = strInfo & vbCrLf & My.Application.Info.ProductName
50:
        strInfo = strInfo & vbCrLf & My.Application.Info.Copyright
60:
        Me.lblInfo.Text = strInfo
70:
        ' Both shared values are assigned before the thread starts, so they are in place before
        ' createPipeServer begins running.
        PipeServer.pipeName = "PeldeNor.FPW"
80:
        PipeServer.owner = Me
90:
        Dim startProc As Threading.ThreadStart = New Threading.ThreadStart(AddressOf PipeServer.createPipeServer)
100:
        Dim th As Threading.Thread = New Threading.Thread(startProc)
110:
        ' The apartment state has to be set before Start, because SetApartmentState throws once
        ' the thread is running.
        th.SetApartmentState(Threading.ApartmentState.STA)
120:
        ' Because it is a background thread, the pipe server does not keep the process alive after
        ' the main thread ends.
        th.IsBackground = True
130:
        'start it
        th.Start()
140:
        Me.cmsIcon.ImageList = Me.il16
150:
        Me.cmdStartAutomation.ImageKey = "start"
160:
        Me.cmdPauseAutomation.ImageKey = "pause"
170:
        Me.cmdShutdownAutomation.ImageKey = "stop"
180:
        Me.cmdExplorerMode.ImageKey = "explorermode"
190:
        Me.cmdOutputSettings.ImageKey = "outputsettings"
200:
        Me.cmdHelpManual.ImageKey = "help"
210:
        Me.cmdHowTo.ImageKey = "hint"
220:
        Me.cmdHowTo1.ImageKey = "hint"
230:
        Me.cmdHowTo2.ImageKey = "hint"
240:
        Me.cmdHowTo3.ImageKey = "hint"
250:
        Me.cmdHowTo4.ImageKey = "hint"
260:
        Me.cmdHowTo5.ImageKey = "hint"
270:
        Me.cmdHowTo6.ImageKey = "hint"
280:
        Me.cmdHowTo7.ImageKey = "hint"
290:
        Me.cmdHowTo8.ImageKey = "hint"
300:
        Me.cmdHowTo9.ImageKey = "hint"
310:
        Me.cmdHowTo10.ImageKey = "hint"
320:
        Me.cmdHowTo11.ImageKey = "hint"
330:
        Me.cmdHowTo12.ImageKey = "hint"
340:
        Me.cmdHowTo13.ImageKey = "hint"
350:
        ' Unlike the other hint buttons, this one picks its image by position in the image list
        ' rather than by key.
        Me.cmdHowTo14.ImageIndex = 6
360:
        ' Automation is started as part of loading the form. Disabling Start afterwards leaves the
        ' buttons in the same state that cmdStartAutomation_Click produces.
        subMain()
370:
        Me.cmdLicense.Visible = Not IsEnterpriseLicense
380:
        Me.cmdStartAutomation.Enabled = False
390:
        Exit Sub
L0:
400:
        ' Any failure during loading stops the rest of the setup at the failing step and is
        ' reported under this method's name.
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSilentClient.frmSilentClient_Load")
    End Sub

    ''' <summary>
    ''' Only numbers 1 to 14 select an article. Any other number leaves strKBUrl empty, and that
    ''' empty value is still passed to ExecuteShell, which discards any resulting error.
    ''' </summary>
    Public Sub OpenKbArticle(ByVal intID As Integer)
10:
        On Error GoTo L0
20:
        Dim strKBUrl As String = ""
30:
        Select Case intID
            Case 1
40:
                strKBUrl = "https://www.peldenor.com/kb/how-to-save-file-to-pdf-document/"
50:
            Case 2
60:
                strKBUrl = "https://www.peldenor.com/kb/how-to-convert-multiple-files-to-pdf/"
70:
            Case 3
80:
                strKBUrl = "https://www.peldenor.com/kb/how-to-combine-multiple-files-into-one-pdf-document/"
90:
            Case 4
100:
                strKBUrl = "https://www.peldenor.com/kb/how-to-combine-pdf-files-into-one-document/"
110:
            Case 5
120:
                strKBUrl = "https://www.peldenor.com/kb/how-to-convert-zip-to-pdf-files/"
130:
            Case 6
140:
                strKBUrl = "https://www.peldenor.com/kb/how-to-convert-tiff-to-pdf/"
150:
            Case 7
160:
                strKBUrl = "https://www.peldenor.com/kb/how-to-convert-eml-to-pdf-or-msg-to-pdf/"
170:
            Case 8
180:
                strKBUrl = "https://www.peldenor.com/kb/how-to-convert-folder-to-pdf-documents/"
190:
            Case 9
200:
                strKBUrl = "https://www.peldenor.com/kb/how-to-add-or-append-files-to-an-existing-pdf-document/"
210:
            Case 10
220:
                strKBUrl = "https://www.peldenor.com/kb/how-to-create-a-pdf-portfolio-from-an-email-or-files/"
230:
            Case 11
240:
                strKBUrl = "https://www.peldenor.com/kb/how-to-add-my-company-logo-as-watermark-in-my-pdf-documents/"
250:
            Case 12
260:
                strKBUrl = "https://www.peldenor.com/kb/how-to-add-my-name-or-brand-as-watermark-in-my-pdf-documents-2/"
270:
            Case 13
280:
                strKBUrl = "https://www.peldenor.com/kb/how-to-create-a-pdf-document-that-requires-a-password-to-open-2/"
290:
            Case 14
300:
                strKBUrl = "https://www.peldenor.com/kb/how-to-apply-security-restrictions-to-my-pdf-documents/"
310:
        End Select
320:
        ' Errors from opening the article are swallowed inside ExecuteShell, so the L0 handler
        ' only sees failures that happen before this call.
        ExecuteShell(strKBUrl)
330:
        Exit Sub
L0:
340:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "AddinModule.OpenKbArticle")
    End Sub

    ''' <summary>
    ''' The timer switches itself off before hiding the form, so the form is hidden only once, on
    ''' the first tick.
    ''' </summary>
    Private Sub timerSplash_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerStartup.Tick
        Me.timerStartup.Enabled = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Shows a message of the PDF tools in a balloon of the tray icon.
    ''' </summary>
    Public Sub ShowMessage(ByVal strMessage As String)
        ' The balloon reuses the tray icon's tooltip text as its title, and the timeout is given
        ' in milliseconds.
        Me.objNI.BalloonTipTitle = Me.objNI.Text
        Me.objNI.BalloonTipText = strMessage
        Me.objNI.ShowBalloonTip(10000)
    End Sub

    ''' <summary>
    ''' Resume Next together with the Nothing check makes repeated calls harmless, and Err.Clear
    ''' keeps a stale error from reaching the caller.
    ''' </summary>
    Public Sub DisposeIcon()
        On Error Resume Next
10:
        If (Not (Me.objNI) Is Nothing) Then
20:
            Me.objNI.Dispose()
            ' The form is redrawn after the icon is released.
            Me.Refresh()
30:
        End If
        Err.Clear()
    End Sub

    Private Sub LinkLabelWwwpeldenorcom_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelWwwpeldenorcom.LinkClicked
        ExecuteShell("http://www.peldenor.com")
    End Sub

    ''' <summary>
    ''' Every failure from Process.Start is discarded, so the caller gets no indication that the
    ''' file or URL did not open.
    ''' </summary>
    Public Sub ExecuteShell(ByVal strFileorURL As String)
10:
        On Error Resume Next
20:
        System.Diagnostics.Process.Start(strFileorURL)
30:
        Err.Clear()
    End Sub

    Private Sub cmdShutdown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdShutdownAutomation.Click
10:
        On Error GoTo L0
20:
        ' The tray icon is disposed before subShutdown runs, so the icon is gone before shutdown
        ' continues.
        Me.objNI.Dispose()
30:
        subShutdown()
40:
        Exit Sub
L0:
50:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSilentClient.cmdShutdown_Click")
    End Sub

    Private Sub cmdStartAutomation_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdStartAutomation.Click
10:
        On Error GoTo L0
20:
        ' The buttons change only after subMain returns. If subMain raises an error, the jump to
        ' L0 leaves both button states unchanged.
        subMain()
30:
        Me.cmdStartAutomation.Enabled = False
40:
        Me.cmdPauseAutomation.Enabled = True
50:
        Exit Sub
L0:
60:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSilentClient.cmdStartAutomation_Click")
    End Sub

    Private Sub cmdPauseAutomation_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPauseAutomation.Click
10:
        On Error GoTo L0
20:
        ' As with Start, the buttons change only if SubPauseAutomation returns without an error.
        SubPauseAutomation()
30:
        Me.cmdPauseAutomation.Enabled = False
40:
        Me.cmdStartAutomation.Enabled = True
50:
        Exit Sub
L0:
60:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSilentClient.cmdPauseAutomation_Click")
    End Sub

    Private Sub cmdExplorerMode_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExplorerMode.Click
        On Error GoTo L0
        ' The Explorer mode, output settings, license and about buttons all pass a different
        ' enumStartApps value to startApp.
        startApp(enumStartApps.startExplorer)
50:
        Exit Sub
L0:
60:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSilentClient.cmdExplorerMode_Click")
    End Sub

    Private Sub cmdOutputSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOutputSettings.Click
        On Error GoTo L0
        startApp(enumStartApps.startSetOutputOptions)
50:
        Exit Sub
L0:
60:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSilentClient.cmdOutputSettings_Click")
    End Sub

    Private Sub cmdLicense_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdLicense.Click
        On Error GoTo L0
        startApp(enumStartApps.startLicense)
50:
        Exit Sub
L0:
60:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSilentClient.cmdLicense_Click")
    End Sub

    Private Sub cmdAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAbout.Click
        On Error GoTo L0
        startApp(enumStartApps.startAbout)
50:
        Exit Sub
L0:
60:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "frmSilentClient.cmdAbout_Click")
    End Sub

    Private Sub cmdHelpManual_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHelpManual.Click
        ' This handler has no error trap of its own, so any error handling is left to
        ' OpenHelpPDFFile.
        OpenHelpPDFFile()
    End Sub

    ''' <summary>
    ''' Each numbered how-to button passes its own number to OpenKbArticle, so button N opens
    ''' article N.
    ''' </summary>
    Private Sub cmdHowTo1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHowTo1.Click
        OpenKbArticle(1)
    End Sub

    Private Sub cmdHowTo2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHowTo2.Click
        OpenKbArticle(2)
    End Sub

    Private Sub cmdHowTo3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHowTo3.Click
        OpenKbArticle(3)
    End Sub

    Private Sub cmdHowTo4_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHowTo4.Click
        OpenKbArticle(4)
    End Sub

    Private Sub cmdHowTo5_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHowTo5.Click
        OpenKbArticle(5)
    End Sub

    Private Sub cmdHowTo6_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHowTo6.Click
        OpenKbArticle(6)
    End Sub

    Private Sub cmdHowTo7_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHowTo7.Click
        OpenKbArticle(7)
    End Sub

    Private Sub cmdHowTo8_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHowTo8.Click
        OpenKbArticle(8)
    End Sub

    Private Sub cmdHowTo9_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHowTo9.Click
        OpenKbArticle(9)
    End Sub

    Private Sub cmdHowTo10_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHowTo10.Click
        OpenKbArticle(10)
    End Sub

    Private Sub cmdHowTo11_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHowTo11.Click
        OpenKbArticle(11)
    End Sub

    Private Sub cmdHowTo12_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHowTo12.Click
        OpenKbArticle(12)
    End Sub

    Private Sub cmdHowTo13_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHowTo13.Click
        OpenKbArticle(13)
    End Sub

    Private Sub cmdHowTo14_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHowTo14.Click
        ' This is the highest topic number that OpenKbArticle maps to an article.
        OpenKbArticle(14)
    End Sub

End Class
