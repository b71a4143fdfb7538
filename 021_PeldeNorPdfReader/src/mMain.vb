' Entry point for a PDF viewer. Main sets the global application names and the GemBox.Pdf license,
' then either opens the file named by the first command-line argument in frmWebView or, with no
' argument, shows an empty frmWebView. The module also holds shared file-extension constants and
' UI settings. Its helpers show the About form, open the bundled help PDF, launch the product web
' page and flag executable or script file types by extension.
Imports GemBox.Pdf

Public Module mMain
    Public Const CONST_PASSWORD_EXTENSION As String = ".PASSWORD"
    Public Const CONST_PDF_EXTENSION As String = ".pdf"
    Public Const CONST_TMP_EXTENSION As String = ".tmp"
    Public Const CONST_PDF_TMP_EXTENSION As String = ".pdf.tmp"
    Public objUiSettings As New cUISettings

    Public originalPdfDoc As PdfDocument = Nothing

    <STAThread>
    Public Sub Main()
        On Error GoTo ErrorHandler

        System.Windows.Forms.Application.EnableVisualStyles()
        APP_TITLE = "PeldeNor PDF Reader"
        APP_CODE = "APR"
        HELPCHM = "PdfReaderManual.pdf"
        TOOLBARNAME = "PeldeNor PDF Reader"
        ' This runs before any form opens, because GemBox.Pdf expects its license to be set before
        ' its document API is used.
        ComponentInfo.SetLicense("YOUR-GEMBOX-LICENSE-KEY")

        Dim args() As String = System.Environment.GetCommandLineArgs()

        Dim PdfFile As String = ""
        ' GetCommandLineArgs puts the executable path at index 0, so index 1 is the first user
        ' argument; a path to a missing file shows nothing and the program ends.
        If args.Count > 1 Then
            PdfFile = args(1)
            If My.Computer.FileSystem.FileExists(PdfFile) Then
                Call ViewPdfFile(PdfFile)
            End If
            Call subEnd()
        Else
            Dim frm As New frmWebView
            ' ShowDialog blocks until the form closes, after which Main returns and the program
            ' exits.
            frm.ShowDialog()
        End If

        Exit Sub
ErrorHandler:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mMain.Main")
    End Sub

    Private Sub ViewPdfFile(ByVal PdfFile As String)
        On Error GoTo ErrorHandler

        Dim frm As New frmWebView
        ' The form is shown only if OpenPdfFile reports success, but Close runs either way, so a
        ' failed open still releases the form.
        If frm.OpenPdfFile(PdfFile) Then
            frm.ShowDialog()
        End If
        frm.Close()
        frm = Nothing

        Exit Sub
ErrorHandler:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mMain.ViewPdfFile")
    End Sub

    Public Sub subEnd()
        On Error Resume Next
        Call Err.Clear()

        Exit Sub
ErrorHandler:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mMain.FreeUpResources")
    End Sub

    Public Function IsBannedFileFormat(ByVal strFile As String) As Boolean
        On Error GoTo ErrorHandler

        Dim ExtNameWithoutDot As String = ""
        Dim bCheck As Boolean = False
        ExtNameWithoutDot = GetExtensionNameWithoutDotFromFileName(strFile)

        ' LCase makes the match case-insensitive, so an extension of "EXE" becomes "exe" and
        ' returns True, while "pdf" reaches Case Else and returns False; on an error the function
        ' returns its default of False.
        Select Case LCase(ExtNameWithoutDot)
            Case "exe", "dll", "vbs", "application", "pif", "gadget", "msi", "msp", "com", "scr", "hta", "cpl", "msc", "jar"
                'Dangerous Executable
                bCheck = True
            Case "bat", "cmd", "vb", "vbe", "js", "jse", "ws", "wsf", "wsc", "wsh"
                'Scripts
                bCheck = True
            Case "ps1", "ps1xml", "ps2", "ps2xml", "psc1", "psc2", "msh", "msh1", "msh2"
                'Power Shell
                bCheck = True
            Case "scf", "lnk", "inf", "reg"
                'Windows
                bCheck = True
            Case Else
                'Acceptable file running
                bCheck = False
        End Select

        IsBannedFileFormat = bCheck
        Exit Function
ErrorHandler:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mMain.IsBannedFileFormat")
    End Function

    Public Sub ShowAboutForm()

        ''Show the About Form
        Dim frm As New frmAbout
        frm.ShowDialog()

        On Error Resume Next
        Call frm.Close()
        frm = Nothing
        Call Err.Clear()

        Exit Sub
ErrorHandler:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mMain.ShowAboutForm")
    End Sub

    Public Sub OpenHelpPDFFile()
        On Error GoTo ErrorHandler

        Dim hfFile As String = ""        'Help File

        ''Get the path of the Help File
        hfFile = fncClearEndSlash(GetAppFolderPath)
        ' The help file is expected in the application folder; ExecuteShell is called only when it
        ' exists, otherwise nothing happens.
        hfFile = hfFile & "\" & HELPCHM

        'Open the help file
        If My.Computer.FileSystem.FileExists(hfFile) Then
            Call ExecuteShell(hfFile, "")
        End If

        Exit Sub
ErrorHandler:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mMain.cmdHelpTopics.Click")
    End Sub

    Public Sub ProductUrl()
        Call ExecuteShell("https://www.peldenor.com/pdf-reader/", "")
    End Sub
End Module
