' Runs the Outlook add-in's start and shutdown and tracks the event sinks attached to mail items.
' On initialize, shared globals are filled from the host Outlook session, the language phrases and
' the settings read from the registry. When startup completes, the item-sink dictionary is created
' and the silent form's startup timer is started. Activating an explorer attaches an
' OutlookItemEventsClass sink to the active inline response, keyed by its EntryID or by one GUID
' while it is unsaved. At shutdown the sinks are disconnected and the dictionary is released
' before subEnd runs, and the ribbon helpers refresh captions from language constants and license
' flags before invalidating the controls.
Imports PeldeNor.EmailToPDFHelper
Imports PeldeNor.EmailToPDFHelper.mLanguages
Imports PeldeNor.EmailToPDFHelper.mOutlookCode
Imports PeldeNor.EmailToPDFHelper.mGlobal
Imports PeldeNor.EmailToPDFHelper.mGenericLang
Imports PeldeNor.EmailToPDFHelper.mFileHandling

Partial Public Class DEOAddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    Friend canConnect As Boolean = True
    Dim strInlineEntryID As String = ""
    Dim strInlineStoreID As String = ""
    ''' <summary>
    ''' Holds one GUID that stands in for the EntryID of any inline response that has none yet. It
    ''' is created on first need and reused after that, so at most one unsaved inline item has a
    ''' sink at a time.
    ''' </summary>
    Private strUnsavedInlineKey As String = ""
    Private blnRibbonLoaded As Boolean = False

    ''' <summary>
    ''' Visual styles are enabled before InitializeComponent creates the designer components, so the
    ''' forms and controls built after this use themed rendering.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the Component Designer.
        System.Windows.Forms.Application.EnableVisualStyles()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Shadows the base shared property and casts the running module instance to this type. The
    ''' cast throws if the instance is of some other type.
    ''' </summary>
    Public Shared Shadows ReadOnly Property CurrentInstance() As DEOAddinModule
        Get
            Return CType(AddinExpress.MSO.ADXAddinModule.CurrentInstance, DEOAddinModule)
        End Get
    End Property

    ''' <summary>
    ''' Casts the Add-in Express HostApplication to Outlook's _Application interface.
    ''' AddinInitialize uses it to fill the shared Outlook globals.
    ''' </summary>
    Public ReadOnly Property OutlookApp() As Microsoft.Office.Interop.Outlook._Application
        Get
            Return CType(HostApplication, Microsoft.Office.Interop.Outlook._Application)
        End Get
    End Property

#Region " AddinExpress Controls Container "

    ''' <summary>
    ''' Creates the components container on the first call and returns that same container on every
    ''' later call, so designer components always have somewhere to register.
    ''' </summary>
    Public Overrides Function GetContainer() As System.ComponentModel.IContainer
        If components Is Nothing Then
            components = New System.ComponentModel.Container
        End If
        Return components
    End Function

    ''' <summary>
    ''' Called through COM registration of the assembly with the type being registered. It hands
    ''' that type to Add-in Express to write the add-in's registration.
    ''' </summary>
    <System.Runtime.InteropServices.ComRegisterFunction()> _
    Public Shared Sub AddinRegister(ByVal t As Type)
        AddinExpress.MSO.ADXAddinModule.ADXRegister(t)
    End Sub

    ''' <summary>
    ''' The matching COM unregistration hook, which passes the type to Add-in Express so its
    ''' registration entries are removed.
    ''' </summary>
    <System.Runtime.InteropServices.ComUnregisterFunction()> _
    Public Shared Sub AddinUnregister(ByVal t As Type)
        AddinExpress.MSO.ADXAddinModule.ADXUnregister(t)
    End Sub

    ''' <summary>
    ''' Adds nothing to the base behaviour and only delegates to it.
    ''' </summary>
    Public Overrides Sub UninstallControls()
        MyBase.UninstallControls()
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Fills the shared globals in a fixed order: eval flag, Outlook application, MAPI namespace,
    ''' module instance, Outlook version, language phrases, then a new settings object that reads
    ''' its values from the registry. Language phrases are loaded before the settings, so any later
    ''' caption code can use the LANG_ values.
    ''' </summary>
    Private Sub DEOAddinModule_AddinInitialize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.AddinInitialize
10:     On Error GoTo ERROR_HANDLER

20:     blnEval = True

        '---------------------------------
        'Set globals
30:     oua = Me.OutlookApp
40:     ounCurrNameSpace = Me.OutlookApp.GetNamespace("MAPI")

        '---------------------------------
        'Set current add-in instance to pass to form
50:     objAddinInstance = Me.CurrentInstance
        ' Computed from OutlookApp right after the instance is stored. A failure here goes to the
        ' same handler and stops the steps that follow.
        intOutlookVersion = mOutlookCode.OutlookVersion2(OutlookApp)
        '---------------------------------
        'Initialize language
60:     InitializeLanguagePhrases()

        '---------------------------------
        'Initialize global settings class
70:     objGlobalSettings = New cSettings

        '---------------------------------
        'Read the add-in out of the Windows Registry
80:     objGlobalSettings.ReadSettings()
120:    Exit Sub
' Any failure is passed to the global error handler with its description, number and Erl, and the
' remaining steps are skipped. If it happens before the settings are created, objGlobalSettings is
' not set by this routine.
ERROR_HANDLER:
130:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Toolbar.AddinModule_OnRibbonBeforeLoad")
    End Sub


    ''' <summary>
    ''' Errors are ignored for the whole routine, so a failing step does not stop the steps after
    ''' it.
    ''' </summary>
    Private Sub AddinModule_AddinStartupComplete(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.AddinStartupComplete
10:     On Error Resume Next
        ' The dictionary is created only here. ExplorerActivate adds to it, and
        ' subKillAddinObjects exits early while it is still Nothing.
        dicOutlookItemEvents = New Dictionary(Of String, OutlookItemEventsClass)

30:     fSilent.TopMost = True
40:     fSilent.Show()
        ' Sets the tick interval to 200 ms before the timer is enabled at the end, so the first
        ' tick comes about 200 ms after enabling. The form is shown first and then hidden again
        ' when IsEnterpriseSetup is True, while its timer still runs.
        fSilent.timerStartup.Interval = 200

50:     If IsEnterpriseSetup = True Then
70:         fSilent.Hide()
        End If
90:     fSilent.timerStartup.Enabled = True
100:    Err.Clear()
        ' Any error that was ignored has already been cleared above, so none is left pending for
        ' the caller.
        Exit Sub
    End Sub

    ''' <summary>
    ''' Outlook closes: the item connections are dropped and the add-in's work ends (subEnd).
    ''' </summary>
    Private Sub DEOAddinModule_AddinBeginShutdown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.AddinBeginShutdown
        ' The item sinks are disconnected before subEnd runs, so shutdown work does not happen
        ' while items can still raise events into them.
        subKillAddinObjects()
        subEnd()
    End Sub

#End Region

#Region "Helper functions"

    ''' <summary>
    ''' Disconnects each stored sink, then clears the dictionary and releases it, and releases the
    ''' inline response's COM object. Errors are ignored throughout, so a sink that fails to
    ''' disconnect does not stop the rest. A Nothing inline item makes ReleaseComObject throw, and
    ''' that error is swallowed too.
    ''' </summary>
    Private Sub subKillAddinObjects()
10:     On Error Resume Next
        ' Before AddinStartupComplete has run, or after an earlier cleanup, there is nothing to
        ' release.
        If dicOutlookItemEvents Is Nothing Then Exit Sub
20:     For Each outlookItemEvents In dicOutlookItemEvents.Values
30:         If Not outlookItemEvents Is Nothing Then outlookItemEvents.RemoveConnection()
40:         outlookItemEvents = Nothing
        Next
60:     dicOutlookItemEvents.Clear()
70:     dicOutlookItemEvents = Nothing
80:     outlookItemEvents = Nothing
90:     System.Runtime.InteropServices.Marshal.ReleaseComObject(ouiInlineComposeItem)
100:    Err.Clear()

    End Sub

    ''' <summary>
    ''' Runs on every explorer activation. It first lets ConnectToSelectedItem handle the selection,
    ''' then looks for an active inline response. A saved item whose EntryID is already a key is
    ''' left alone, so the same item never gets a second sink. For example, an unsaved draft is
    ''' keyed by GUID G; activating it again drops G's sink and connects a new one. Once saved with
    ''' EntryID "ABC", a separate "ABC" entry is added and G's entry stays.
    ''' </summary>
    Private Sub adxOutlookEvents_ExplorerActivate(ByVal sender As Object, ByVal explorer As Object) Handles adxOutlookEvents.ExplorerActivate
10:     On Error GoTo ERROR_HANDLER
        'This event runs when the Mail Item inline reponse activated (clicked inside or TAB to) and when the Mail Item is displayed in the reading pane. 
20:     Dim strTempEntryID As String = ""
30:     ConnectToSelectedItem(explorer)

        'Check that this mail item is displayed in inline response
40:     ouiInlineComposeItem = explorer.ActiveInlineResponse
50:     If ouiInlineComposeItem IsNot Nothing Then
            'Get the EntryID of the current activated inline mail item
            On Error Resume Next
60:         strTempEntryID = ouiInlineComposeItem.EntryID
            ' A zero error number means the EntryID could be read, possibly as an empty string. If
            ' reading it failed, no sink is attached for this activation.
            If Err.Number = 0 Then
                ' The error handler is restored, so later failures jump to ERROR_HANDLER instead
                ' of being skipped.
                On Error GoTo ERROR_HANDLER
70:             If strTempEntryID = "" Then
                    ' Without an EntryID one shared key is used, and its earlier sink is
                    ' disconnected before the active item is connected again.
                    If strUnsavedInlineKey = "" Then strUnsavedInlineKey = GenerateGUID()
                    ' The shared GUID key is used because an empty EntryID cannot tell unsaved
                    ' items apart.
                    strTempEntryID = strUnsavedInlineKey
                    ' Removing the old entry first lets the Add below always run for an unsaved
                    ' item, which moves the single GUID slot to the item that is active now.
                    If dicOutlookItemEvents.ContainsKey(strTempEntryID) Then
                        ' The old sink is disconnected before it is dropped, so it stops receiving
                        ' events from the earlier item.
                        dicOutlookItemEvents(strTempEntryID).RemoveConnection()
                        dicOutlookItemEvents.Remove(strTempEntryID)
                    End If
                End If
80:             If dicOutlookItemEvents.ContainsKey(strTempEntryID) = False Then
90:                 outlookItemEvents = New OutlookItemEventsClass(Me)
100:                outlookItemEvents.ConnectTo(ouiInlineComposeItem, True) 'Connect to the selected item.
110:                dicOutlookItemEvents.Add(strTempEntryID, outlookItemEvents) 'To raise PropertyChange events.
                End If
            End If
            ' Clears any error left from the EntryID read, so the routine ends with no pending
            ' error.
            Err.Clear()
        End If 'If ouiInlineComposeItem IsNot Nothing

150:    Exit Sub
' Activation failures are dropped silently rather than reported.
ERROR_HANDLER:
160:    Err.Clear()
    End Sub

    ''' <summary>
    ''' Runs each time an item is opened in its own window. Connecting is handed to
    ''' ConnectToInspectorItem, and any error it raises is cleared without a report.
    ''' </summary>
    Private Sub adxOutlookEvents_NewInspector(ByVal sender As Object, ByVal inspector As Object, ByVal folderName As String) Handles adxOutlookEvents.NewInspector
10:     On Error GoTo ERROR_HANDLER
        'This event runs when an item is opened.
20:     ConnectToInspectorItem(inspector)
90:     Exit Sub
ERROR_HANDLER:
100:    Err.Clear()
    End Sub

    ''' <summary>
    ''' Makes Outlook ask again for the state of the explorer tab, its group, several buttons and
    ''' both context menus. The inspector tab is invalidated only when it exists. A failure stops
    ''' the rest of the list and is reported to the global handler.
    ''' </summary>
    Public Sub InvalidateRibbon()
10:     On Error GoTo ERROR_HANDLER

20:     objExplorerRibbonTab.Invalidate()
30:     objExplorerRibbonTabGroup.Invalidate()
40:     cmdSaveAsPDF.Invalidate()
50:     cmdForwardAsPDF.Invalidate()
60:     cmdAppendToPDF.Invalidate()

100:    cmdSettings.Invalidate()

150:    objExplorerAttachmentsContext.Invalidate()
160:    objExplorerContext.Invalidate()
170:    If DEORibbonInspectorTab IsNot Nothing Then
180:        DEORibbonInspectorTab.Invalidate()
        End If

260:    Exit Sub
ERROR_HANDLER:
270:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Addin.InvalidateRibbon")
    End Sub

    ''' <summary>
    ''' Sets the purchase button's visibility, then resets every caption from the current language
    ''' constants and applies the license rules before invalidating the ribbon. Comparisons bind
    ''' tighter than And, so the purchase button is visible only when blnEval is True and
    ''' blnRegistered is False: eval True with registered False shows it, and registered True hides
    ''' it. With an enterprise license and enterprise setup, the register and support buttons are
    ''' hidden. Otherwise support is shown, and outside eval the help popup and register button
    ''' captions are replaced with LANG_REGISTER. That replacement works only because it comes after
    ''' the captions set earlier.
    ''' </summary>
    Friend Sub SetExplorerButtonsLicenseVisibility()
10:     On Error GoTo ERROR_HANDLER
20:     cmdPurchaseNowRibbon.Visible = blnEval = True And blnRegistered = False

30:     cmdSaveAsPDF.Invalidate()
40:     cmdForwardAsPDF.Invalidate()
50:     cmdAppendToPDF.Invalidate()
60:     cmdEmbedPDF.Invalidate()
70:     cmdAutomaticExport.Invalidate()
80:     cmdSettings.Invalidate()
90:     cmbDefaultWatermark.Invalidate()
100:    cmbDefaultSecurity.Invalidate()
110:    cmbDefaultBates.Invalidate()

120:    cmdSaveAsPDF.Caption = LANG_EXPORT_AS
130:    cmdCombineSelectedItemsIntoOnePDF.Caption = LANG_MERGE_TO_SINGLE
140:    cmdForwardCombineSelectedItemsIntoOnePDF_C.Caption = LANG_MERGE_TO_SINGLE
150:    cmdForwardCombineSelectedItemsIntoOnePDF_CA.Caption = LANG_MERGE_TO_SINGLE & " (Advanced...)"
160:    cmdCombineSelectedItemsIntoOnePDF_C.Caption = LANG_MERGE_TO_SINGLE
170:    cmdCombineSelectedItemsIntoOnePDF_CA.Caption = LANG_MERGE_TO_SINGLE & " (Advanced...)"
180:    cmdForwardAsPDF.Caption = LANG_FORWARD_AS
190:    cmdAppendToPDF.Caption = LANG_APPEND_TO_EXISTING_PDF

200:    cmdAutomaticExport.Caption = LANG_AUTOMATION
210:    cmdSettings.Caption = LANG_OUTPUT_SETTINGS


220:    dnHelpPopup.Caption = LANG_HELP
230:    cmdHelpPDF.Caption = LANG_HELP_TOPICS
240:    cmdRegisterRibbon.Caption = LANG_LICENSE_INFORMATION
250:    cmdVideoTourRibbon.Caption = LANG_VIDEO_TOUR
260:    cmdProductPageRibbon.Caption = LANG_HOME_PAGE
270:    cmdAboutRibbon.Caption = LANG_ABOUT
280:    cmdPurchaseNowRibbon.Caption = LANG_PURCHASE_NOW
290:    cmdCheckNewVersion.Caption = CONST_CHECK_FOR_NEW_VERSION

300:    cmdSaveAsPDFPortfolio.Caption = LANG_SAVE_AS_PDF_PORTFOLIO
310:    cmdSaveAsPdfOriginalAttachments.Caption = LANG_SAVE_AS_PDF_WITH_ORIGINAL_ATTACHMENTS_AS_FILES
320:    cmdForwardAsPDFWithOriginalAttachments_C.Caption = LANG_FOWARD_AS_PDF_WITH_ORIGINAL_ATTACHMENTS_AS_FILES
330:    cmdForwardAsPDFWithOriginalAttachments.Caption = LANG_FOWARD_AS_PDF_WITH_ORIGINAL_ATTACHMENTS_AS_FILES
340:    cmdForwardAsPDFWithOriginalAttachments_I.Caption = LANG_FOWARD_AS_PDF_WITH_ORIGINAL_ATTACHMENTS_AS_FILES
350:    cmdForwardAsPDFPortfolio.Caption = LANG_FORWARD_AS_PDF_PORTFOLIO
360:    cmdForwardAsSeparatePDFs.Caption = LANG_FORWARD_AS_SEPARATE_PDFS

370:    cmdAddAsPdfPages.Caption = LANG_AS_PDF_PAGES
380:    cmdAddAsAttachmentPdfFile.Caption = LANG_AS_ATTACHMENT_PDF_FILE
390:    cmdAddAsAttachmentMsgFile.Caption = LANG_AS_ATTACHMENT_MSG_FILE
400:    cmdAddAsOriginalAttachments.Caption = LANG_AS_ORIGINAL_ATTACHMENTS

410:    cmdSaveAsPDFPortfolio_C.Caption = LANG_SAVE_AS_PDF_PORTFOLIO
420:    cmdForwardAsPDFPortfolio_C.Caption = LANG_FORWARD_AS_PDF_PORTFOLIO
430:    cmdForwardAsSeparatePDFs_C.Caption = LANG_FORWARD_AS_SEPARATE_PDFS
440:    cmdSaveAsPdfOriginalAttachments_C.Caption = LANG_SAVE_AS_PDF_WITH_ORIGINAL_ATTACHMENTS_AS_FILES
450:    cmdAddAsPdfPages_C.Caption = LANG_AS_PDF_PAGES
460:    cmdAddAsAttachmentPdfFile_C.Caption = LANG_AS_ATTACHMENT_PDF_FILE
470:    cmdAddAsAttachmentMsgFile_C.Caption = LANG_AS_ATTACHMENT_MSG_FILE
480:    cmdAddAsOriginalAttachments_C.Caption = LANG_AS_ORIGINAL_ATTACHMENTS

490:    cmdSaveAsPDFPortfolio_I.Caption = LANG_SAVE_AS_PDF_PORTFOLIO
500:    cmdForwardAsPDFPortfolio_I.Caption = LANG_FORWARD_AS_PDF_PORTFOLIO
510:    cmdForwardAsSeparatePDFs_I.Caption = LANG_FORWARD_AS_SEPARATE_PDFS
520:    cmdSaveAsPdfOriginalAttachments_I.Caption = LANG_SAVE_AS_PDF_WITH_ORIGINAL_ATTACHMENTS_AS_FILES
530:    cmdAddAsPdfPages_I.Caption = LANG_AS_PDF_PAGES
540:    cmdAddAsAttachmentPdfFile_I.Caption = LANG_AS_ATTACHMENT_PDF_FILE
550:    cmdAddAsAttachmentMsgFile_I.Caption = LANG_AS_ATTACHMENT_MSG_FILE
560:    cmdAddAsOriginalAttachments_I.Caption = LANG_AS_ORIGINAL_ATTACHMENTS

570:    cmdCombineAllIntoOnePDF_F.Caption = "Combine item and attachments to one PDF"
580:    cmdSaveAsPDF_F.Caption = LANG_EXPORT_AS_PDF
590:    cmdSaveAsSeparatePDFs_F.Caption = LANG_OUTPUT_INDIVIDUAL_PDF
600:    cmdSaveAsPDFPortfolio_F.Caption = LANG_SAVE_AS_PDF_PORTFOLIO
610:    cmdSaveAsPdfOriginalAttachments_F.Caption = LANG_SAVE_AS_PDF_WITH_ORIGINAL_ATTACHMENTS_AS_FILES
620:    cmdCombineEmailsIntoPdfPortfolio_F.Caption = "Combine all items to one PDF (Portfolio)"
630:    cmdCombineSelectedItemsIntoOnePDF_FA.Caption = "Combine all items to one PDF (Advanced...)"
640:    cmdCombineSelectedItemsIntoOnePDF_F.Caption = "Combine all items to one PDF"
650:    cmdSaveAsSeparatePDFs_F.Caption = LANG_OUTPUT_INDIVIDUAL_PDF
660:    cmdCombineAttachmentsIntoOnePDF_F.Caption = LANG_MERGE_ALL_ATTACHMENTS_TO_SINGLE_PDF

670:    dnExportPopupAttachments1.Caption = LANG_EXPORT_AS
680:    cmdSaveAsSeparatePDFs_E.Caption = LANG_OUTPUT_INDIVIDUAL_PDF
690:    cmdSaveAsPDFPortfolio_E.Caption = LANG_SAVE_AS_PDF_PORTFOLIO
700:    cmdSaveAsPdfOriginalAttachments_E.Caption = LANG_SAVE_AS_PDF_WITH_ORIGINAL_ATTACHMENTS_AS_FILES
710:    cmdSaveAsSeparatePDFs.Caption = LANG_OUTPUT_INDIVIDUAL_PDF

720:    cmdCombineAttachmentsIntoOnePDF_E.Caption = LANG_CONVERT_MERGED_ATTACHMENTS_PDF_EMBED 'convert merged PDF to MSG/EMBED
730:    cmdCombineAllIntoOnePDF_E.Caption = LANG_CONVERT_MERGED_ALL_PDF_EMBED
740:    cmdCombineAttachmentsIntoOnePDF_EA.Caption = LANG_CONVERT_MERGED_ATTACHMENTS_PDF_EMBED & " (Advanced...)" 'convert merged PDF to MSG/EMBED
750:    cmdCombineAllIntoOnePDF_EA.Caption = LANG_CONVERT_MERGED_ALL_PDF_EMBED & " (Advanced...)"

760:    cmdSaveAsPDF_C.Caption = LANG_EXPORT_AS_PDF
770:    cmdSaveAsSeparatePDFs_C.Caption = LANG_OUTPUT_INDIVIDUAL_PDF
780:    cmdSaveAsSeparatePDFs_I.Caption = LANG_OUTPUT_INDIVIDUAL_PDF

790:    cmdSaveAsPDF_F.Caption = LANG_EXPORT_AS_PDF
800:    cmdSaveAsSeparatePDFs_F.Caption = LANG_OUTPUT_INDIVIDUAL_PDF
810:    cmdSaveAsPDFPortfolio_F.Caption = LANG_SAVE_AS_PDF_PORTFOLIO
820:    cmdSaveAsPdfOriginalAttachments_F.Caption = LANG_SAVE_AS_PDF_WITH_ORIGINAL_ATTACHMENTS_AS_FILES
830:    cmdCombineAttachmentsIntoOnePDF_C.Caption = LANG_CONVERT_MERGED_ATTACHMENTS_PDF_EMBED 'convert merged PDF to MSG/EMBED
840:    cmdCombineAllIntoOnePDF_C.Caption = LANG_CONVERT_MERGED_ALL_PDF_EMBED
850:    cmdCombineAttachmentsIntoOnePDF_CA.Caption = LANG_CONVERT_MERGED_ATTACHMENTS_PDF_EMBED & " (Advanced...)" 'convert merged PDF to MSG/EMBED
860:    cmdCombineAllIntoOnePDF_CA.Caption = LANG_CONVERT_MERGED_ALL_PDF_EMBED & " (Advanced...)"

870:    cmdForwardAsPDF_C.Caption = LANG_FORWARD_AS_PDF
880:    cmdForwardCombineAttachmentsIntoOnePDF_C.Caption = LANG_FORWARD_COMBINE_ATTACHMENTS_TO_ONE_PDF
890:    cmdForwardCombineAllIntoOnePDF_C.Caption = LANG_CONVERT_MERGED_ALL_PDF_EMBED
900:    cmdAppendToPDF_C.Caption = LANG_APPEND_TO_EXISTING_PDF
910:    cmdAppendToPDF_C.Caption = LANG_APPEND_TO_EXISTING_PDF

920:    cmdAutomaticExport.Caption = LANG_AUTOMATION
930:    cmdSaveAsPDF_I.Caption = LANG_EXPORT_AS
940:    cmdSaveAsSeparatePDFs_I.Caption = LANG_OUTPUT_INDIVIDUAL_PDF
950:    cmdCombineAttachmentsIntoOnePDF_I.Caption = LANG_MERGE_ALL_ATTACHMENTS_TO_SINGLE_PDF
960:    cmdCombineAllIntoOnePDF_I.Caption = LANG_CONVERT_MERGED_ALL_PDF_EMBED
970:    cmdCombineAttachmentsIntoOnePDF_IA.Caption = LANG_MERGE_ALL_ATTACHMENTS_TO_SINGLE_PDF & " (Advanced...)"
980:    cmdCombineAllIntoOnePDF_IA.Caption = LANG_CONVERT_MERGED_ALL_PDF_EMBED & " (Advanced...)"

990:    cmdForwardAsPDF_I.Caption = LANG_FORWARD_AS
1000:   cmdForwardCombineAttachmentsIntoOnePDF_I.Caption = LANG_FORWARD_COMBINE_ATTACHMENTS_TO_ONE_PDF
1010:   cmdForwardCombineAllIntoOnePDF_I.Caption = LANG_CONVERT_MERGED_ALL_PDF_EMBED
1020:   cmdForwardCombineAttachmentsIntoOnePDF_IA.Caption = LANG_FORWARD_COMBINE_ATTACHMENTS_TO_ONE_PDF & " (Advanced...)"
1030:   cmdForwardCombineAllIntoOnePDF_IA.Caption = LANG_CONVERT_MERGED_ALL_PDF_EMBED & " (Advanced...)"
1040:   cmdAppendToPDF_I.Caption = LANG_APPEND_TO_EXISTING_PDF


1050:   If IsEnterpriseLicense = True And IsEnterpriseSetup = True Then
1060:       cmdRegisterRibbon.Visible = False
1070:       cmdSupportSubscription.Visible = False
        Else
1090:       cmdSupportSubscription.Visible = True
1100:       If blnEval = False Then
1110:           dnHelpPopup.Caption = LANG_REGISTER
1120:           cmdRegisterRibbon.Caption = LANG_REGISTER
            End If
        End If

1150:   InvalidateRibbon()
1160:   Exit Sub
' A failure on any caption skips every assignment after it, including the license checks and the
' final InvalidateRibbon, and is passed to the global handler.
ERROR_HANDLER:
1170:   Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Toolbar.Explorer.SetExplorerButtonsLicenseVisibility")
    End Sub

#End Region

#Region "INLINE Responses for Editing (no send/reply/forwards)"

#End Region

#Region "Document Manager"

#End Region

#Region " Outlook Command Bar events... "


#End Region



#Region "Notes"

#End Region


#Region "Document Manager Selected Items"



#End Region
End Class
