''' <summary>
''' The PDF automation: while it runs, each active automation folder of the settings is watched, and
''' every new file with one of its extensions (any file when it has none) is handed to the PDF
''' process with the automation action, which writes the PDF into the folder's output folder.
''' </summary>
Public Module mMain
    Private lstWatchers As New List(Of FileSystemWatcher)
    Private blnRunning As Boolean

    Public Enum enumStartApps
        startExplorer
        startSetOutputOptions
        startLicense
        startAbout
    End Enum

    ''' <summary>
    ''' Reads the settings and the licence and starts watching the automation folders. When the
    ''' trial is over and no key is activated in the licence dialog, nothing is watched.
    ''' </summary>
    Public Sub subMain()
        SubPauseAutomation()
        ' The Help Manual is that of the edition, which the PDF process takes from the plug-in DLL
        ' beside the programs: the Converter's first, then the Editor's, the Studio's; with none the
        ' Converter.
        HELPCHM = "PDFConverterManual.pdf"
        For Each strEdition As String In {"Converter", "Editor", "Studio"}
            If File.Exists(Path.Combine(GetAppFolderPath(), "PeldeNor.Pdf" & strEdition & "Plugin.dll")) Then HELPCHM = "PDF" & strEdition & "Manual.pdf" : Exit For
        Next
        objGlobalSettings = New cSettings
        objGlobalSettings.ReadSettings()
        If Not subGetLicense(True) Then Exit Sub
        blnRunning = True

        For Each objAutomation As cAutomation In objGlobalSettings.objAutomationList.dicList.Values
            If objAutomation.IsActive AndAlso Directory.Exists(objAutomation.SourceFolder) Then
                Dim objWatcher As New FileSystemWatcher(objAutomation.SourceFolder)
                AddHandler objWatcher.Created, Sub(sender, e) ConvertNewFile(e.FullPath, objAutomation)
                objWatcher.EnableRaisingEvents = True
                lstWatchers.Add(objWatcher)
            End If
        Next
    End Sub

    Public Sub SubPauseAutomation()
        For Each objWatcher As FileSystemWatcher In lstWatchers
            objWatcher.EnableRaisingEvents = False
            objWatcher.Dispose()
        Next
        lstWatchers.Clear()
        blnRunning = False
    End Sub

    ''' <summary>
    ''' True from a start behind the licence to the next pause, also while no folder is watched.
    ''' </summary>
    Public Function IsAutomationRunning() As Boolean
        Return blnRunning
    End Function

    ''' <summary>
    ''' Waits until the file is written completely, then starts the PDF process on it.
    ''' </summary>
    Private Sub ConvertNewFile(ByVal strFile As String, ByVal objAutomation As cAutomation)
        On Error GoTo L0
        If Not File.Exists(strFile) Then Exit Sub
        If objAutomation.Extensions.dicList.Count > 0 AndAlso Not objAutomation.Extensions.dicList.ContainsKey(LCase(GetExtensionNameWithoutDotFromFileName(strFile))) Then Exit Sub
        Do While IsFileInUse(strFile)
            Threading.Thread.Sleep(500)
        Loop
        subExecute("PeldeNor.PdfProcess", """" & strFile & """ " & CInt(enActionType.PdfAutomation), "")
        Exit Sub
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "mMain.ConvertNewFile")
    End Sub

    ''' <summary>
    ''' Starts the PDF process on the screen the menu item names.
    ''' </summary>
    Public Sub startApp(ByVal enStartApp As enumStartApps)
        Select Case enStartApp
            Case enumStartApps.startExplorer
                subExecute("PeldeNor.PdfProcess", "", "")
            Case enumStartApps.startSetOutputOptions
                subExecute("PeldeNor.PdfProcess", "Settings", "")
            Case enumStartApps.startLicense
                subExecute("PeldeNor.PdfProcess", CInt(enActionType.LicenseMode), "")
            Case enumStartApps.startAbout
                subExecute("PeldeNor.PdfProcess", CInt(enActionType.AboutMode), "")
        End Select
    End Sub

    Public Sub subShutdown()
        SubPauseAutomation()
        Application.Exit()
    End Sub
End Module
