Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports PeldeNor.PdfAutomation
Imports PeldeNor.PdfHelper

''' <summary>
''' The PDF automation's jobs from empty settings in the trial: watched folders handed to 013, the
''' tools' messages in the tray balloon, the menu's programs.
''' </summary>
Public Class PdfAutomationTests
    Implements IDisposable

    Private ReadOnly strDir As String = NewTempDir()
    Private ReadOnly strWatched As String = Path.Combine(strDir, "in")
    Private ReadOnly strOutput As String = Path.Combine(strDir, "out")

    Public Sub New()
        Registry.CurrentUser.DeleteSubKeyTree("Software\PeldeNor\PdfHelper", False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SubPauseAutomation()
        Registry.CurrentUser.DeleteSubKeyTree("Software\PeldeNor\PdfHelper", False)
    End Sub

    ''' <summary>
    ''' Waits for the file, at most intSeconds.
    ''' </summary>
    Private Shared Function Appears(strFile As String, intSeconds As Integer) As Boolean
        Dim dteEnd As Date = Now.AddSeconds(intSeconds)
        Do Until File.Exists(strFile) OrElse Now > dteEnd
            Wait(250)
        Loop
        Return File.Exists(strFile)
    End Function

    ''' <summary>
    ''' The tray icon of the running program's window.
    ''' </summary>
    Private Shared Function TrayIcon(frm As frmSilentClient) As NotifyIcon
        Return DirectCast(GetType(frmSilentClient).GetField("_objNI", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), NotifyIcon)
    End Function

    ''' <summary>
    ''' The programs this test process started, with their command lines.
    ''' </summary>
    Private Shared Function StartedPrograms() As Dictionary(Of Integer, String)
        Dim intSelf As Integer = Process.GetCurrentProcess().Id
        Dim dicPrograms As New Dictionary(Of Integer, String)
        For Each objProcess As Process In Process.GetProcesses()
            Try
                Dim strStat As String = File.ReadAllText("/proc/" & objProcess.Id & "/stat")
                If CInt(strStat.Substring(strStat.LastIndexOf(")"c) + 2).Split(" "c)(1)) = intSelf Then
                    dicPrograms.Add(objProcess.Id, File.ReadAllText("/proc/" & objProcess.Id & "/cmdline").Replace(ChrW(0), " "))
                End If
            Catch ex As IOException
            End Try
        Next
        Return dicPrograms
    End Function

    ''' <summary>
    ''' Saves strWatched, its .txt files into strOutput, as an automation folder of the settings.
    ''' </summary>
    Private Sub SaveWatchedFolder()
        Directory.CreateDirectory(strWatched)
        Directory.CreateDirectory(strOutput)
        Dim objAutomation As New cAutomation With {.SourceFolder = strWatched, .OutputFolder = strOutput}
        objAutomation.Extensions.FromString("txt", ",")
        objGlobalSettings.objAutomationList.dicList.Add(strWatched, objAutomation)
        objGlobalSettings.WriteSettings()
    End Sub

    <Fact>
    Public Sub FileDroppedIntoAWatchedFolderBecomesAPdfUntilPaused()
        objGlobalSettings = New cSettings
        SaveWatchedFolder()

        subMain()
        File.WriteAllText(Path.Combine(strWatched, "minutes.txt"), "Minutes of the meeting")
        File.WriteAllText(Path.Combine(strWatched, "photo.png"), "")
        Assert.True(Appears(Path.Combine(strOutput, "minutes.pdf"), 120))

        SubPauseAutomation()
        File.WriteAllText(Path.Combine(strWatched, "later.txt"), "Written while paused")
        Assert.False(Appears(Path.Combine(strOutput, "later.pdf"), 20))
        Assert.False(File.Exists(Path.Combine(strOutput, "photo.pdf")))
    End Sub

    <Fact>
    Public Sub MessageSentThroughThePipeIsShownInTheTrayBalloon()
        Using frm As New frmSilentClient
            frm.Show()
            Dim objIcon As NotifyIcon = TrayIcon(frm)

            subSendMessage("report.pdf is successfully Encrypted/Protected")
            Dim dteEnd As Date = Now.AddSeconds(10)
            Do Until objIcon.BalloonTipText <> "" OrElse Now > dteEnd
                Wait(100)
            Loop

            Assert.Equal("report.pdf is successfully Encrypted/Protected", objIcon.BalloonTipText)
            ' The tray icon goes first, as Shutdown takes it away.
            objIcon.Dispose()
        End Using
    End Sub

    ''' <summary>
    ''' A first start watches nothing; the folder saved in the settings after it is watched once
    ''' UPDATE_SETTINGS arrives.
    ''' </summary>
    <Fact>
    Public Sub FolderSavedInTheSettingsAfterAStartWithNoneIsWatched()
        Using frm As New frmSilentClient
            frm.Show()
            SaveWatchedFolder()

            subSendMessage("UPDATE_SETTINGS")
            Dim objWatchers = DirectCast(GetType(mMain).GetField("lstWatchers", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), List(Of FileSystemWatcher))
            Dim dteEnd As Date = Now.AddSeconds(30)
            Do Until objWatchers.Count > 0 OrElse Now > dteEnd
                Wait(100)
            Loop
            File.WriteAllText(Path.Combine(strWatched, "agenda.txt"), "Agenda of the meeting")
            Assert.True(Appears(Path.Combine(strOutput, "agenda.pdf"), 120))
            TrayIcon(frm).Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub HelpManualOpensTheManualOfTheEditionBesideIt()
        Dim strOpened As String = RecordOpened()
        ' The Editor's plug-in alone beside the programs, as the Editor's installer places it.
        Dim strPlugin As String = Path.Combine(GetAppFolderPath(), "PeldeNor.PdfEditorPlugin.dll")
        File.WriteAllText(strPlugin, "")
        Try
            Using frm As New frmSilentClient
                frm.Show()
                DirectCast(GetType(frmSilentClient).GetField("_cmdHelpManual", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), ToolStripItem).PerformClick()
                Wait(1000)
                TrayIcon(frm).Dispose()
            End Using
        Finally
            File.Delete(strPlugin)
        End Try

        Dim strManual As String = File.ReadAllText(strOpened).Trim()
        Assert.Equal(Path.Combine(GetAppFolderPath(), "PDFEditorManual.pdf"), strManual)
        Assert.Contains("Split into multiple Pdf files", PdfText(strManual))
    End Sub

    <Fact>
    Public Sub MenuItemsStartTheScreensOfThePdfProcess()
        startApp(enumStartApps.startExplorer)
        startApp(enumStartApps.startSetOutputOptions)
        startApp(enumStartApps.startLicense)
        startApp(enumStartApps.startAbout)
        Wait(1000)

        Dim dicStarted As Dictionary(Of Integer, String) = StartedPrograms()
        For Each intId As Integer In dicStarted.Keys
            Process.GetProcessById(intId).Kill()
        Next
        Dim lstArguments As List(Of String) = dicStarted.Values.Where(Function(c) c.Contains("PeldeNor.PdfProcess.exe")).Select(Function(c) Mid(c, InStr(c, ".exe") + 5).Trim()).ToList()
        Assert.Equal({"", "8", "9", "Settings"}, lstArguments.OrderBy(Function(a) a, StringComparer.Ordinal))
    End Sub
End Class
