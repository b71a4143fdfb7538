' Entry point of the converter process: reads the "|"-separated command line, loads settings and
' the default watermark, security and Bates templates, then chooses among settings, XML batch,
' single-item and attachment-conversion runs from the first token and whether it names an existing
' file. Each run only sets shared module fields (PdfMode, WorkMode, export choices, Outlook entry
' and store IDs, template structures) and then opens fOutlookAlert modally, so the form reads
' those fields. For that reason every field must be set before ShowDialog. Normal runs finish in
' subEnd, and errors go to the global handler.
Imports PeldeNor.EmailToPDFHelper

Partial Module mMain

    Sub Main()
        On Error GoTo ErrorHandler

        ' Set at the start of Main, before any SelectPdf conversion can be started from the forms
        ' opened below.
        SelectPdf.GlobalProperties.LicenseKey = "YOUR_SELECTPDF_LICENSE_KEY"

        Dim strCommand As String = ""
        Dim vCommand
        Dim strFirstParam As String = ""

        'initialize Windows common controls 
        Application.EnableVisualStyles()

        'Get any arguments with which we might have been started
        strCommand = Command()

        ' An empty command line stops the process at once through End, so subEnd is not reached on
        ' this path.
        If strCommand = "" Then
            MsgBox("Invalid command!", MsgBoxStyle.Critical, TOOLBARNAME)
            End
        End If

        ' The stored value is read as a string, with "0" when the registry has no entry.
        intOutlookVersion = ReadSettingFromRegistry("", "intOutlookVersion", "0")

        'Initialize common resources like language and settings
        InitializeLanguagePhrases()

        'Load the global settings
        objGlobalSettings = New cSettings
        ' Settings must be read here, because the export mode and the template names used below
        ' all come from objGlobalSettings.
        objGlobalSettings.ReadSettings()

        vCommand = Split(strCommand, "|")

        'Check the required parameters are provided
        If vCommand(0) = "Settings" Then
            ' A bare "Settings" command with no second token fails on vCommand(1) and goes to
            ' ErrorHandler, since On Error GoTo is active here.
            IsEnterpriseSetup = vCommand(1)
            Dim frmSettings As New fSettings
            frmSettings.ShowDialog()
        Else

            ' Default export mode; later branches may override it with a command token.
            intChosenPDFExportFile = objGlobalSettings.intAttachmentsPDF

            ' Standard templates are loaded first. Advanced mode may replace them further down. A
            ' blank template name keeps whatever the PDFWatermark, PDFSecurity or PDFBates field
            ' already holds.
            Dim watermarkTemplatePath As String = ""
            'Load a watermark settings file
            If Trim(objGlobalSettings.DefaultTemplateWatermark1) <> "" Then
                watermarkTemplatePath = mPDFMerger.fncClearEndSlash(GetTemplatesFolder) & "\" & objGlobalSettings.DefaultTemplateWatermark1 & ".wprofile"
                PDFWatermark = LoadTemplateWatermark(watermarkTemplatePath)
            End If
            If Trim(objGlobalSettings.DefaultTemplateSecurity1) <> "" Then
                watermarkTemplatePath = mPDFMerger.fncClearEndSlash(GetTemplatesFolder) & "\" & objGlobalSettings.DefaultTemplateSecurity1 & ".sprofile"
                PDFSecurity = LoadTemplateSecurity(watermarkTemplatePath)
            End If
            If Trim(objGlobalSettings.DefaultTemplateBates1) <> "" Then
                watermarkTemplatePath = mPDFMerger.fncClearEndSlash(GetTemplatesFolder) & "\" & objGlobalSettings.DefaultTemplateBates1 & ".bprofile"
                PDFBates = LoadTemplateBates(watermarkTemplatePath)
            End If

            vCommand = Split(strCommand, "|")

            ' With no "|" in the command there is a single token, and it is the whole command
            ' line.
            If UBound(vCommand) = 0 Then
                vCommand(0) = strCommand
            End If

            'first param on the SourceFile
            On Error Resume Next
            ' Under Resume Next, a decode failure leaves SourceFile unchanged, and the FileExists
            ' test below decides the route.
            SourceFile = DecodeFriendlyCommandParameter(vCommand(0))
            Err.Clear()
            On Error GoTo ErrorHandler

            If My.Computer.FileSystem.FileExists(SourceFile) Then
                ' The extension is lowercased before comparing, so "LIST.XML" also takes the batch
                ' route.
                If LCase(GetExtensionNameWithoutDotFromFileName(SourceFile)) = "xml" Then
                    Dim strTask As String

                    ' Resume Next stays in effect while this XML branch reads its tokens, so a missing
                    ' trailing token skips its assignment and the field keeps its current value.
                    On Error Resume Next
                    ' Resume Next stays active from here to the Err.Clear in each sub-branch, so
                    ' any missing token simply leaves its variable at its prior value.
                    strTask = vCommand(1)
                    If strTask = "StickyPDF" Then
                        PdfMode = ePdfMode.eEmbed
                        intChosenPDFStickyFile = vCommand(2)
                        Err.Clear()
                        On Error GoTo ErrorHandler
                        WorkMode = eBatchMode.eBatchPDFEmbed

                        frmOutlookAlert = New fOutlookAlert
                        frmOutlookAlert.ShowDialog()
                    Else

                        ' Tokens 3 to 7 are read only when there are more than three tokens. For
                        ' example, "C:\t\list.xml|0|0|1|0|1|0|3" has an upper bound of 7 and sets
                        ' merge=1, append=0, auto=1, advanced=0 and child export=3.
                        If UBound(vCommand) > 2 Then
                            blnMergeItemsToPDF = fNZ(vCommand(3), VariantType.Integer)
                            blnAppendToExistingPDF = fNZ(vCommand(4), VariantType.Integer)
                            blnAutoMode = fNZ(vCommand(5), VariantType.Integer)
                            blnAdvancedMode = fNZ(vCommand(6), VariantType.Integer)
                            On Error Resume Next
                            intChosenPDFExportFileChild = fNZ(vCommand(7), VariantType.Integer)  'intAttachmentsPDF
                        End If

                        ' Tokens 1 and 2 are read after the optional flags because blnAutoMode
                        ' must already be known when the export mode is defaulted just below.
                        blnForward = fNZ(vCommand(1), VariantType.Integer)
                        intChosenPDFExportFile = fNZ(vCommand(2), VariantType.Integer)
                        ' In the example above, token 2 is 0 (None) and auto mode is on, so the
                        ' export becomes SeparatePDF. Without auto mode, the value comes from the
                        ' settings instead.
                        If intChosenPDFExportFile = mGlobal.enPDFExportMode.None Then
                            'the setting was not sent as a parameter so set it here
                            If blnAutoMode Then
                                intChosenPDFExportFile = mGlobal.enPDFExportMode.SeparatePDF
                            Else
                                intChosenPDFExportFile = objGlobalSettings.intAttachmentsPDF
                            End If
                        End If

                        ' Forward takes precedence over append, and save is used when neither is
                        ' set. The example gives eSave.
                        If blnForward Then
                            PdfMode = ePdfMode.eForward
                        Else
                            If blnAppendToExistingPDF Then
                                PdfMode = ePdfMode.eAppend
                            Else
                                PdfMode = ePdfMode.eSave
                            End If
                        End If

                        'header/footer settings
                        If blnAdvancedMode Then
                            Dim strPDFWatermarkTemplateName As String = ""
                            Dim strPDFSecurityTemplateName As String = ""
                            Dim strPDFBatesTemplateName As String = ""
                            'Load a watermark settings file
                            strPDFWatermarkTemplateName = Trim(objGlobalSettings.DefaultTemplateWatermarkAdvanced)
                            If Trim(strPDFWatermarkTemplateName) <> "" Then
                                watermarkTemplatePath = mPDFMerger.fncClearEndSlash(GetTemplatesFolder) & "\" & strPDFWatermarkTemplateName & ".wprofile"
                                PDFWatermark = LoadTemplateWatermark(watermarkTemplatePath)
                            Else
                                PDFWatermark = New mSecurityWatermark.sPDFWatermark
                                PDFWatermark.WatermarkImagePath = ""
                                PDFWatermark.watermarkText = Nothing
                            End If

                            strPDFSecurityTemplateName = Trim(objGlobalSettings.DefaultTemplateSecurityAdvanced)
                            If Trim(strPDFSecurityTemplateName) <> "" Then
                                watermarkTemplatePath = mPDFMerger.fncClearEndSlash(GetTemplatesFolder) & "\" & strPDFSecurityTemplateName & ".sprofile"
                                PDFSecurity = LoadTemplateSecurity(watermarkTemplatePath)
                            Else
                                PDFSecurity = New mSecurityWatermark.sPDFSecurity
                                PDFSecurity.blnOpenPassword = False
                                PDFSecurity.strOpenPassword = ""
                                PDFSecurity.blnPermissionsPassword = False
                                PDFSecurity.strPermissionsPassword = ""
                            End If

                            strPDFBatesTemplateName = Trim(objGlobalSettings.DefaultTemplateBatesAdvanced)
                            If Trim(strPDFBatesTemplateName) <> "" Then
                                watermarkTemplatePath = mPDFMerger.fncClearEndSlash(GetTemplatesFolder) & "\" & strPDFBatesTemplateName & ".bprofile"
                                PDFBates = LoadTemplateBates(watermarkTemplatePath)
                            Else
                                PDFBates = New mSecurityWatermark.sPDFBates
                                PDFBates.BatesTemplateName = ""
                            End If
                        End If


                        ' The error state left over from the Resume Next reads is cleared before
                        ' the error handler is restored.
                        Err.Clear()
                        On Error GoTo ErrorHandler
                        WorkMode = eBatchMode.eBatchPDF

                        frmOutlookAlert = New fOutlookAlert
                        frmOutlookAlert.ShowDialog()
                    End If

                Else
                    On Error Resume Next
                    ' For a non-XML file that exists, token 1 decides between embedding into a
                    ' StickyPDF and a save or forward of a single item.
                    strFirstParam = DecodeFriendlyCommandParameter(CStr(vCommand(1)))
                    If strFirstParam = "StickyPDF" Then
                        PdfMode = ePdfMode.eEmbed

                        EmailEntryID = vCommand(2)
                        EmailStoreID = vCommand(3)

                        ' Tokens 5 and 6 are optional: the attachments temp folder and the subject
                        ' passed in by the add-in.
                        intChosenPDFStickyFile = vCommand(4)

                        On Error Resume Next
                        strAttachmentsTempFolderPath = DecodeFriendlyCommandParameter(CStr(vCommand(5)))
                        strEmailSubjectFromAddin = DecodeFriendlyCommandParameter(vCommand(6))

                        Err.Clear()
                        On Error GoTo ErrorHandler

                        ' Unless both Outlook IDs are present, no window opens, and the run falls
                        ' through to subEnd.
                        If EmailEntryID <> "" And EmailStoreID <> "" Then
                            WorkMode = eBatchMode.eSinglePDFEmbed

                            frmOutlookAlert = New fOutlookAlert
                            frmOutlookAlert.ShowDialog()
                        End If
                    Else
                        ' Here token 1 is the destination path. Token order is: 2 origin format, 3
                        ' forward, 4 export mode, 5 temp folder, 6 advanced, 7 subject, 8 auto, 9
                        ' attachment prefix, 10 and 11 entry and store IDs.
                        OriginDestinationFile = GetTruncatedFullFilePath(strFirstParam)
                        intOriginFileFormat = fNZ(vCommand(2), VariantType.Integer)
                        blnForward = fNZ(vCommand(3), VariantType.Integer)
                        intChosenPDFExportFile = fNZ(vCommand(4), VariantType.Integer)

                        On Error Resume Next
                        strAttachmentsTempFolderPath = DecodeFriendlyCommandParameter(CStr(vCommand(5)))
                        blnAdvancedMode = fNZ(vCommand(6), VariantType.Integer)
                        strEmailSubjectFromAddin = DecodeFriendlyCommandParameter(vCommand(7))
                        blnAutoMode = fNZ(vCommand(8), VariantType.Integer)
                        strAttachmentPrefix = DecodeFriendlyCommandParameter(vCommand(9))
                        ' The entry and store IDs are optional trailing tokens and stay unchanged
                        ' when they are absent.
                        On Error Resume Next
                        EmailEntryID = vCommand(10)
                        EmailStoreID = vCommand(11)

                        ' This single-item path has no append mode, unlike the XML batch path.
                        If blnForward Then
                            PdfMode = ePdfMode.eForward
                        Else
                            PdfMode = ePdfMode.eSave
                        End If

                        'header/footer settings
                        If blnAdvancedMode Then
                            Dim strPDFWatermarkTemplateName As String = ""
                            Dim strPDFSecurityTemplateName As String = ""
                            Dim strPDFBatesTemplateName As String = ""
                            'Load a watermark settings file
                            strPDFWatermarkTemplateName = Trim(objGlobalSettings.DefaultTemplateWatermarkAdvanced)
                            If Trim(strPDFWatermarkTemplateName) <> "" Then
                                watermarkTemplatePath = mPDFMerger.fncClearEndSlash(GetTemplatesFolder) & "\" & strPDFWatermarkTemplateName & ".wprofile"
                                PDFWatermark = LoadTemplateWatermark(watermarkTemplatePath)
                            Else
                                PDFWatermark = New mSecurityWatermark.sPDFWatermark
                                PDFWatermark.WatermarkImagePath = ""
                                PDFWatermark.watermarkText = Nothing
                            End If

                            strPDFSecurityTemplateName = Trim(objGlobalSettings.DefaultTemplateSecurityAdvanced)
                            If Trim(strPDFSecurityTemplateName) <> "" Then
                                watermarkTemplatePath = mPDFMerger.fncClearEndSlash(GetTemplatesFolder) & "\" & strPDFSecurityTemplateName & ".sprofile"
                                PDFSecurity = LoadTemplateSecurity(watermarkTemplatePath)
                            Else
                                PDFSecurity = New mSecurityWatermark.sPDFSecurity
                                PDFSecurity.blnOpenPassword = False
                                PDFSecurity.strOpenPassword = ""
                                PDFSecurity.blnPermissionsPassword = False
                                PDFSecurity.strPermissionsPassword = ""
                            End If

                            strPDFBatesTemplateName = Trim(objGlobalSettings.DefaultTemplateBatesAdvanced)
                            If Trim(strPDFBatesTemplateName) <> "" Then
                                watermarkTemplatePath = mPDFMerger.fncClearEndSlash(GetTemplatesFolder) & "\" & strPDFBatesTemplateName & ".bprofile"
                                PDFBates = LoadTemplateBates(watermarkTemplatePath)
                            Else
                                PDFBates = New mSecurityWatermark.sPDFBates
                                PDFBates.BatesTemplateName = ""
                            End If
                        End If

                        ' Clears any error skipped while reading the optional tokens before the
                        ' form is shown with the normal handler active.
                        Err.Clear()
                        On Error GoTo ErrorHandler

                        WorkMode = eBatchMode.eSinglePDF

                        frmOutlookAlert = New fOutlookAlert
                        frmOutlookAlert.ShowDialog()
                    End If
                End If

            Else
                ' A first token that is not an existing file but reads "StickyPDF" marks a request
                ' to convert an attachment. In this branch errors go to ErrorHandler, so fewer
                ' than six tokens ends in the global handler.
                If SourceFile = "StickyPDF" Then
                    ' A file is dropped into the StickyPDF folder

                    SourceFile = DecodeFriendlyCommandParameter(CStr(fNZ(vCommand(1), VariantType.Char)))
                    EmailEntryID = fNZ(vCommand(2), VariantType.Char)
                    EmailStoreID = fNZ(vCommand(3), VariantType.Char)
                    intChosenPDFExportFile = fNZ(vCommand(4), VariantType.Integer)
                    AttachmentFileName = DecodeFriendlyCommandParameter(CStr(fNZ(vCommand(5), VariantType.Char)))
                    ' The extension is captured before the next line strips it from
                    ' AttachmentFileName. Reversing the two lines would lose the extension.
                    strSourceExtension = LCase(GetExtensionNameWithoutDotFromFileName(AttachmentFileName))
                    AttachmentFileName = mFileHandling.GetFileNameWithoutExtension(AttachmentFileName)

                    PdfMode = ePdfMode.eConverted

                    ' As with embedding, the conversion window opens only when both Outlook IDs
                    ' were given.
                    If EmailEntryID <> "" And EmailStoreID <> "" Then
                        WorkMode = eBatchMode.eConvertAttachmentToPdf

                        frmOutlookAlert = New fOutlookAlert
                        frmOutlookAlert.ShowDialog()
                    End If
                Else
                    ' Outside debug mode, an unrecognised missing source ends silently through
                    ' subEnd.
                    If blnDebugMode Then MsgBox("Error 102 - SourceFile does not exist '" & SourceFile & "'", vbOKOnly)
                End If

            End If

        End If


        ' Reached by every path that completes without error, including those where no window was
        ' opened.
        subEnd()
        Exit Sub

        'Error handling
ErrorHandler:
        ' Reports under the name "DocumentProcess.Initialize" and then leaves Main without calling
        ' subEnd.
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "DocumentProcess.Initialize")


    End Sub

End Module
