''' <summary>
''' The start of the OCR tool: its name for the shared dialogs, its help topics, the settings and the
''' licence state that the main window shows, then the main window.
''' </summary>
Public Module mMain
    <STAThread>
    Public Sub Main()
        Application.EnableVisualStyles()
        APP_TITLE = "PeldeNor OCR to PDF"
        TOOLBARNAME = APP_TITLE
        HELPCHM = "OcrToPdfManual.pdf"
        objGlobalSettings = New cSettings
        objGlobalSettings.ReadSettings()
        subGetLicense()
        Application.Run(New fMain)
    End Sub
End Module
