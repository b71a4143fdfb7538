''' <summary>
''' The PDF tools' help manual and the start of the PDF automation with Windows.
''' </summary>
Partial Public Module mFunctions
    Private Const RUN_KEY As String = "Software\Microsoft\Windows\CurrentVersion\Run"
    Private Const AUTOMATION_RUN_VALUE As String = "PeldeNor PDF Automation"

    ''' <summary>
    ''' Opens the edition's manual (HELPCHM), which lies beside the programs.
    ''' </summary>
    Public Sub OpenHelpPDFFile()
        Dim strHelpFile As String = fncClearEndSlash(GetAppFolderPath()) & "\" & HELPCHM
        If My.Computer.FileSystem.FileExists(strHelpFile) Then ExecuteShell(strHelpFile)
    End Sub

    Public Sub SetPDFAutomationAtWindowsStartup()
        WriteToRegistry(Microsoft.Win32.RegistryHive.CurrentUser, RUN_KEY, AUTOMATION_RUN_VALUE, """" & fncClearEndSlash(GetAppFolderPath()) & "\PeldeNor.PdfAutomation.exe""")
    End Sub

    Public Sub RemovePDFAutomationFromWindowsStartup()
        On Error Resume Next
        Using objKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RUN_KEY, True)
            If objKey IsNot Nothing Then objKey.DeleteValue(AUTOMATION_RUN_VALUE, False)
        End Using
        Err.Clear()
    End Sub
End Module
