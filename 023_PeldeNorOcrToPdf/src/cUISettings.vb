''' <summary>
''' The OCR tool's last-used window, list columns, sorting and folders, in the registry section
''' "OcrToPdf".
''' </summary>
Public Class cUISettings
    Public FolderSourceFolder As String = ""
    Public FolderDestinationFolder As String = ""
    Public Form_Width As Integer
    Public Form_Height As Integer
    Public WindowState As FormWindowState
    Public SortingColumnName As String = ""
    Public SortingColumnOrder As String = ""
    Public Col_File As Integer
    Public Col_Type As Integer
    Public Col_Size As Integer
    Public Col_Created As Integer
    Public Col_Modified As Integer
    Public Col_Folder As Integer

    Private Const SECTION As String = "OcrToPdf"

    Public Sub ReadUICommon()
10:     On Error GoTo Err_Handler
20:     FolderSourceFolder = ReadSettingFromRegistry(SECTION, "FolderSourceFolder", "")
30:     FolderDestinationFolder = ReadSettingFromRegistry(SECTION, "FolderDestinationFolder", "")
40:     Form_Width = ReadSettingFromRegistry(SECTION, "Form_Width", "0")
50:     Form_Height = ReadSettingFromRegistry(SECTION, "Form_Height", "0")
60:     WindowState = ReadSettingFromRegistry(SECTION, "WindowState", "0")
70:     SortingColumnName = ReadSettingFromRegistry(SECTION, "SortingColumnName", "")
80:     SortingColumnOrder = ReadSettingFromRegistry(SECTION, "SortingColumnOrder", "")
90:     Col_File = ReadSettingFromRegistry(SECTION, "Col_File", "0")
100:    Col_Type = ReadSettingFromRegistry(SECTION, "Col_Type", "0")
110:    Col_Size = ReadSettingFromRegistry(SECTION, "Col_Size", "0")
120:    Col_Created = ReadSettingFromRegistry(SECTION, "Col_Created", "0")
130:    Col_Modified = ReadSettingFromRegistry(SECTION, "Col_Modified", "0")
140:    Col_Folder = ReadSettingFromRegistry(SECTION, "Col_Folder", "0")
150:    Exit Sub
Err_Handler:
160:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "cUISettings.ReadUICommon")
    End Sub

    Public Sub SaveUICommon()
10:     On Error GoTo Err_Handler
20:     WriteSettingToRegistry(SECTION, "FolderSourceFolder", FolderSourceFolder)
30:     WriteSettingToRegistry(SECTION, "FolderDestinationFolder", FolderDestinationFolder)
40:     WriteSettingToRegistry(SECTION, "Form_Width", Form_Width)
50:     WriteSettingToRegistry(SECTION, "Form_Height", Form_Height)
60:     WriteSettingToRegistry(SECTION, "WindowState", CInt(WindowState))
70:     WriteSettingToRegistry(SECTION, "SortingColumnName", SortingColumnName)
80:     WriteSettingToRegistry(SECTION, "SortingColumnOrder", SortingColumnOrder)
90:     WriteSettingToRegistry(SECTION, "Col_File", Col_File)
100:    WriteSettingToRegistry(SECTION, "Col_Type", Col_Type)
110:    WriteSettingToRegistry(SECTION, "Col_Size", Col_Size)
120:    WriteSettingToRegistry(SECTION, "Col_Created", Col_Created)
130:    WriteSettingToRegistry(SECTION, "Col_Modified", Col_Modified)
140:    WriteSettingToRegistry(SECTION, "Col_Folder", Col_Folder)
150:    Exit Sub
Err_Handler:
160:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "cUISettings.SaveUICommon")
    End Sub
End Class
