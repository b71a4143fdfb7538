' Routes Outlook ribbon and context-menu button clicks to shared export, forward and add-to-PDF
' routines. Each handler fixes only the output format, an export mode and a final flag.
' Explorer-selection buttons go to the SingleMode or MergeMode selection routines, and some
' buttons go to subSaveToFile or subAttachAndForward, which take no item argument. Folder buttons
' check IsValidCall, then pass the clicked folder to SaveFolderItemsAsPdf or
' ConvertFolderToOnePdf. Three dropdowns write default template choices into the shared
' objGlobalSettings object and save it at once, while help buttons open articles by number through
' OpenKbArticle. Two Outlook event handlers maintain the shared canConnect flag and the
' outlookItemEvents connection.
Imports System.IO
Imports System.Net.Mail

Imports AddinExpress.MSO
Imports System.ComponentModel
Imports Outlook = Microsoft.Office.Interop.Outlook

Imports PeldeNor.EmailToPDFHelper
Imports PeldeNor.EmailToPDFAddin.mMain

Partial Public Class DEOAddinModule
    Inherits ADXAddinModule

#Region "Code for Debugging and validating"

    ''' <summary>
    ''' One handler serves both the _C control and its unsuffixed twin through a two-item Handles
    ''' clause, so changing the mode here changes both buttons at once.
    ''' </summary>
    Private Sub cmdForwardContextPDF_MergedAttachments_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdForwardCombineAttachmentsIntoOnePDF_C.OnClick, cmdForwardCombineAttachmentsIntoOnePDF.OnClick
        ' The export mode is the only difference from the next handler; the trailing False matches
        ' the other controls without an A suffix, while A-suffixed controls below pass True to the
        ' same routines.
        AttachAndForwardSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.MergedAttachments2, False)
    End Sub
    ''' <summary>
    ''' Same pairing as above, with MergedEmailAttachments2 instead of MergedAttachments2.
    ''' </summary>
    Private Sub cmdForwardContextPDF_MergedEmailAttachments_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdForwardCombineAllIntoOnePDF_C.OnClick, cmdForwardCombineAllIntoOnePDF.OnClick
        AttachAndForwardSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.MergedEmailAttachments2, False)
    End Sub

    ''' <summary>
    ''' AddToExistingPdfFile takes only a mode, so the mode alone decides what is appended; the
    ''' other add-to-existing buttons pass Collection, MsgAttachments or OriginalAttachments
    ''' instead.
    ''' </summary>
    Private Sub cmdAddToExistingPDFContext_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdAddAsPdfPages_C.OnClick, cmdAddAsPdfPages.OnClick
        AddToExistingPdfFile(enPDFExportMode.MergedEmailAttachments2)
    End Sub

    ''' <summary>
    ''' This is the only handler here that passes enPDFExportMode.NotSet, so it leaves the choice of
    ''' mode to subSaveToFile.
    ''' </summary>
    Private Sub dnExportPopupAttachments1_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles dnExportPopupAttachments1.OnClick
        subSaveToFile(wdFormatPDF, enPDFExportMode.NotSet, False)
    End Sub

    ''' <summary>
    ''' Passes False to subCheckUpgrade; what that flag changes is decided inside that routine.
    ''' </summary>
    Private Sub cmdCheckNewVersion_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdCheckNewVersion.OnClick
        subCheckUpgrade(False)
    End Sub

    ''' <summary>
    ''' The ribbon A pair calls the explorer-selection routine with True, unlike the forward pair at
    ''' the top, which passes False.
    ''' </summary>
    Private Sub cmdExportRibbonPDF_MergedAttachments2_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdCombineAttachmentsIntoOnePDFA.OnClick
        ExportSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.MergedAttachments2, True)
    End Sub

    Private Sub cmdExportRibbonPDF_MergedEmailAttachments2_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdCombineAllIntoOnePDFA.OnClick
        ExportSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.MergedEmailAttachments2, True)
    End Sub

    ''' <summary>
    ''' Same modes and True flag as the ribbon A pair, but routed to subSaveToFile rather than to
    ''' the explorer-selection routine.
    ''' </summary>
    Private Sub cmdExportInspectorPDF_MergedAttachments2_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdCombineAttachmentsIntoOnePDF_IA.OnClick
        subSaveToFile(wdFormatPDF, enPDFExportMode.MergedAttachments2, True)
    End Sub

    Private Sub cmdExportInspectorPDF_MergedEmailAttachments2_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdCombineAllIntoOnePDF_IA.OnClick
        subSaveToFile(wdFormatPDF, enPDFExportMode.MergedEmailAttachments2, True)
    End Sub

    ''' <summary>
    ''' The _CA pair makes exactly the same calls as the ribbon A pair, so both buttons give
    ''' identical output for the same selection.
    ''' </summary>
    Private Sub cmdExportContextPDF_MergedAttachments2_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean) Handles cmdCombineAttachmentsIntoOnePDF_CA.OnClick
        ExportSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.MergedAttachments2, True)
    End Sub
    Private Sub cmdExportContextPDF_MergedEmailAttachments2_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean) Handles cmdCombineAllIntoOnePDF_CA.OnClick
        ExportSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.MergedEmailAttachments2, True)
    End Sub

    ''' <summary>
    ''' The _EA pair repeats the calls of the _IA pair above, both going through subSaveToFile with
    ''' True.
    ''' </summary>
    Private Sub cmdExportAttachmentsPDF_MergedAttachments2_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean) Handles cmdCombineAttachmentsIntoOnePDF_EA.OnClick
        subSaveToFile(wdFormatPDF, enPDFExportMode.MergedAttachments2, True)
    End Sub


    Private Sub cmdExportAttachmentsPDF_MergedEmailAttachments2_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean) Handles cmdCombineAllIntoOnePDF_EA.OnClick
        subSaveToFile(wdFormatPDF, enPDFExportMode.MergedEmailAttachments2, True)
    End Sub

    ''' <summary>
    ''' Turns the dropdown index into stored text through GetIndexBatesText, puts it in
    ''' DefaultTemplateBates1 and writes the settings at once. The guard uses Or, so both sides are
    ''' evaluated, but neither can throw. A missing settings object or an index of -1 therefore
    ''' returns with the setting unchanged.
    ''' </summary>
    Private Sub cmbDefaultBates_OnAction(sender As Object, Control As AddinExpress.MSO.IRibbonControl, selectedId As String, selectedIndex As Integer) Handles cmbDefaultBates.OnAction
10:     On Error GoTo ErrorHandler

20:     If objGlobalSettings Is Nothing Or selectedIndex = -1 Then Exit Sub

        'need to find the index of where in the xml document is the text selected ...
30:     objGlobalSettings.DefaultTemplateBates1 = GetIndexBatesText(selectedIndex)
40:     objGlobalSettings.WriteSettings()
50:     Exit Sub

' Erl gives the last numbered label reached, so a failure while writing arrives as 40 and one in
' the lookup as 30, reported with the routine name.
ErrorHandler:
60:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.cmbDefaultBates_OnAction")
    End Sub

    ''' <summary>
    ''' Same flow as the default handler above, but the index is resolved through
    ''' GetIndexSecurityText and stored in DefaultTemplateSecurity1 before WriteSettings saves it.
    ''' </summary>
    Private Sub cmbDefaultSecurity_OnAction(sender As Object, Control As AddinExpress.MSO.IRibbonControl, selectedId As String, selectedIndex As Integer) Handles cmbDefaultSecurity.OnAction
10:     On Error GoTo ErrorHandler

20:     If objGlobalSettings Is Nothing Or selectedIndex = -1 Then Exit Sub

        'need to find the index of where in the xml document is the text selected ...
30:     objGlobalSettings.DefaultTemplateSecurity1 = GetIndexSecurityText(selectedIndex)
40:     objGlobalSettings.WriteSettings()
50:     Exit Sub

' A failure in GetIndexSecurityText reports label 30, and one in WriteSettings reports 40.
ErrorHandler:
60:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.cmbDefaultSecurity_OnAction")
    End Sub

    ''' <summary>
    ''' Resolves the index through GetIndexWatermarkText into DefaultTemplateWatermark1 and saves;
    ''' an index of -1 or no settings object leaves the stored default as it was.
    ''' </summary>
    Private Sub cmbDefaultWatermark_OnAction(sender As Object, Control As AddinExpress.MSO.IRibbonControl, selectedId As String, selectedIndex As Integer) Handles cmbDefaultWatermark.OnAction
10:     On Error GoTo ErrorHandler

20:     If objGlobalSettings Is Nothing Or selectedIndex = -1 Then Exit Sub

        'need to find the index of where in the xml document is the text selected ...
30:     objGlobalSettings.DefaultTemplateWatermark1 = GetIndexWatermarkText(selectedIndex)
40:     objGlobalSettings.WriteSettings()
50:     Exit Sub

' The routine name passed here is the text the global handler receives, so keep it in step if the
' method is renamed.
ErrorHandler:
60:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "Main.cmbDefaultWatermark_OnChange")
    End Sub


    ''' <summary>
    ''' Takes no arguments and returns nothing, so any result of the check is handled inside
    ''' subCheckSupportSubscription.
    ''' </summary>
    Private Sub cmdSupportSubscription_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdSupportSubscription.OnClick
        subCheckSupportSubscription()
    End Sub

    ''' <summary>
    ''' Uses enPDFExportMode.Collection, the same mode the other SaveAs and ForwardAs portfolio
    ''' buttons pass, with the flag False.
    ''' </summary>
    Private Sub cmdSaveAsPDFPortfolio_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdSaveAsPDFPortfolio.OnClick
        ExportSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.Collection, False)
    End Sub

    ''' <summary>
    ''' This is the forward counterpart of the previous handler: same format, mode and flag, but
    ''' through AttachAndForwardSelectedItemsSingleMode.
    ''' </summary>
    Private Sub cmdForwardAsPDFPortfolio_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdForwardAsPDFPortfolio.OnClick
        AttachAndForwardSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.Collection, False)
    End Sub

#End Region

#Region "Ribbon Option"

    ''' <summary>
    ''' The MergeMode routines take only the flag, with no format or mode, so any setup for merging
    ''' several selected items lives inside that routine.
    ''' </summary>
    Private Sub cmdForwardCombineSelectedItemsIntoOnePDF_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdForwardCombineSelectedItemsIntoOnePDF.OnClick
        AttachAndForwardSelectedItemsMergeMode(False)
    End Sub


    ''' <summary>
    ''' The three add-as-attachment handlers in this region differ only in mode: Collection here,
    ''' then MsgAttachments, then OriginalAttachments.
    ''' </summary>
    Private Sub cmdAddAsAttachmentPdfFile_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdAddAsAttachmentPdfFile.OnClick
        AddToExistingPdfFile(enPDFExportMode.Collection)
    End Sub

    Private Sub cmdAddAsAttachmentMsgFile_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdAddAsAttachmentMsgFile.OnClick
        AddToExistingPdfFile(enPDFExportMode.MsgAttachments)
    End Sub

    Private Sub cmdAddAsOriginalAttachments_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdAddAsOriginalAttachments.OnClick
        AddToExistingPdfFile(enPDFExportMode.OriginalAttachments)
    End Sub

#End Region

#Region "Inspector Code"

    ''' <summary>
    ''' Saves through subSaveToFile with Collection, while the _C variant below goes through the
    ''' explorer-selection routine with the same mode.
    ''' </summary>
    Private Sub cmdSaveAsPDFPortfolio_E_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdSaveAsPDFPortfolio_E.OnClick
        subSaveToFile(wdFormatPDF, enPDFExportMode.Collection, False)
    End Sub


    ''' <summary>
    ''' Unlike its one-line siblings, this wrapper has its own On Error handler, so an error raised
    ''' out of ExportSelectedItemsSingleMode is reported under this handler's name instead of
    ''' reaching the caller.
    ''' </summary>
    Private Sub cmdSaveAsPDFPortfolio_C_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdSaveAsPDFPortfolio_C.OnClick
10:     On Error GoTo ErrorHandler

20:     ExportSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.Collection, False)

30:     Exit Sub
' The reported name starts with OutlookCode, not with this class's name; searches for the message
' should use that text.
ErrorHandler:
40:     Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "OutlookCode.cmdSaveAsPDFPortfolio_C_OnClick")

    End Sub

    ''' <summary>
    ''' Uses the same selection forward call as cmdForwardAsPDFPortfolio.
    ''' </summary>
    Private Sub cmdForwardAsPDFPortfolio_C_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdForwardAsPDFPortfolio_C.OnClick
        AttachAndForwardSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.Collection, False)
    End Sub

    ''' <summary>
    ''' The _C add-as-attachment trio passes the same three modes as the unsuffixed trio, so both
    ''' sets of buttons append identical content.
    ''' </summary>
    Private Sub cmdAddAsAttachmentPdfFile_C_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdAddAsAttachmentPdfFile_C.OnClick
        AddToExistingPdfFile(enPDFExportMode.Collection)
    End Sub

    Private Sub cmdAddAsAttachmentMsgFile_C_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdAddAsAttachmentMsgFile_C.OnClick
        AddToExistingPdfFile(enPDFExportMode.MsgAttachments)
    End Sub

    Private Sub cmdAddAsOriginalAttachments_C_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdAddAsOriginalAttachments_C.OnClick
        AddToExistingPdfFile(enPDFExportMode.OriginalAttachments)
    End Sub

#End Region

#Region "Item and Attachment Save code"

    ''' <summary>
    ''' The _I save goes through subSaveToFile like the _E button, not through the
    ''' explorer-selection routine used by _C.
    ''' </summary>
    Private Sub cmdSaveAsPDFPortfolio_I_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdSaveAsPDFPortfolio_I.OnClick
        subSaveToFile(wdFormatPDF, enPDFExportMode.Collection, False)
    End Sub

    ''' <summary>
    ''' The _I forward uses subAttachAndForward, whereas the _C forward uses
    ''' AttachAndForwardSelectedItemsSingleMode; the format, mode and flag are the same.
    ''' </summary>
    Private Sub cmdForwardAsPDFPortfolio_I_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdForwardAsPDFPortfolio_I.OnClick
        subAttachAndForward(wdFormatPDF, enPDFExportMode.Collection, False)
    End Sub

    ''' <summary>
    ''' The _I trio again differs only in mode: Collection, MsgAttachments, OriginalAttachments.
    ''' </summary>
    Private Sub cmdAddAsAttachmentPdfFile_I_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdAddAsAttachmentPdfFile_I.OnClick
        AddToExistingPdfFile(enPDFExportMode.Collection)
    End Sub

    Private Sub cmdAddAsAttachmentMsgFile_I_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdAddAsAttachmentMsgFile_I.OnClick
        AddToExistingPdfFile(enPDFExportMode.MsgAttachments)
    End Sub

    Private Sub cmdAddAsOriginalAttachments_I_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdAddAsOriginalAttachments_I.OnClick
        AddToExistingPdfFile(enPDFExportMode.OriginalAttachments)
    End Sub


#End Region

#Region "Advance Selection Code"

    ''' <summary>
    ''' Advanced merge of the selected items: the same routine as the _C button below, but with
    ''' True.
    ''' </summary>
    Private Sub cmdCombineSelectedItemsIntoOnePDFAdvanced_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdCombineSelectedItemsIntoOnePDFA.OnClick
        ExportSelectedItemsMergeMode(True)
    End Sub

    ''' <summary>
    ''' From here on, each A, CA and IA forward button passes True; the mode alone separates the
    ''' attachments-only and all-content variants.
    ''' </summary>
    Private Sub cmdForwardCombineAttachmentsIntoOnePDFA_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdForwardCombineAttachmentsIntoOnePDFA.OnClick
        AttachAndForwardSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.MergedAttachments2, True)
    End Sub

    Private Sub cmdForwardCombineAllIntoOnePDFA_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdForwardCombineAllIntoOnePDFA.OnClick
        AttachAndForwardSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.MergedEmailAttachments2, True)
    End Sub

    ''' <summary>
    ''' Advanced merge forward, which is the same call as the _CA handler further down.
    ''' </summary>
    Private Sub cmdForwardCombineSelectedItemsIntoOnePDFA_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdForwardCombineSelectedItemsIntoOnePDFA.OnClick
        AttachAndForwardSelectedItemsMergeMode(True)
    End Sub

    Private Sub cmdForwardCombineAttachmentsIntoOnePDF_CA_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdForwardCombineAttachmentsIntoOnePDF_CA.OnClick
        AttachAndForwardSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.MergedAttachments2, True)
    End Sub

    Private Sub cmdForwardCombineAllIntoOnePDF_CA_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdForwardCombineAllIntoOnePDF_CA.OnClick
        AttachAndForwardSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.MergedEmailAttachments2, True)
    End Sub

    ''' <summary>
    ''' The IA forward pair uses subAttachAndForward rather than the selection routine, keeping True
    ''' and the same two modes.
    ''' </summary>
    Private Sub cmdForwardCombineAttachmentsIntoOnePDF_IA_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdForwardCombineAttachmentsIntoOnePDF_IA.OnClick
        subAttachAndForward(wdFormatPDF, enPDFExportMode.MergedAttachments2, True)
    End Sub

    Private Sub cmdForwardCombineAllIntoOnePDF_IA_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdForwardCombineAllIntoOnePDF_IA.OnClick
        subAttachAndForward(wdFormatPDF, enPDFExportMode.MergedEmailAttachments2, True)
    End Sub


    ''' <summary>
    ''' The _C and _CA merge buttons differ only in the flag, False or True.
    ''' </summary>
    Private Sub cmdCombineSelectedItemsIntoOnePDF_C_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdCombineSelectedItemsIntoOnePDF_C.OnClick
        ExportSelectedItemsMergeMode(False)
    End Sub

    Private Sub cmdCombineSelectedItemsIntoOnePDF_CA_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdCombineSelectedItemsIntoOnePDF_CA.OnClick
        ExportSelectedItemsMergeMode(True)
    End Sub

    ''' <summary>
    ''' The plain and _CA merge forward buttons likewise differ only in the flag.
    ''' </summary>
    Private Sub cmdForwardCombineSelectedItemsIntoOnePDF_C_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdForwardCombineSelectedItemsIntoOnePDF_C.OnClick
        AttachAndForwardSelectedItemsMergeMode(False)
    End Sub

    Private Sub cmdForwardCombineSelectedItemsIntoOnePDF_CA_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdForwardCombineSelectedItemsIntoOnePDF_CA.OnClick
        AttachAndForwardSelectedItemsMergeMode(True)
    End Sub

#End Region

#Region "KB Articles"

    ''' <summary>
    ''' Public, so any integer can be passed in from outside this class. Each Case only assigns an
    ''' address, and nothing is opened until ExecuteShell runs after End Select. For example, kb7
    ''' passes 7, which selects the seventh Case, and that address is then handed to ExecuteShell.
    ''' </summary>
    Public Sub OpenKbArticle(intID As Integer)
10:     On Error GoTo ErrorHandler

20:     Dim strKB As String = ""

30:     Select Case intID
            ' To add an article, add a Case here and a button handler that passes its number.
            Case 1
40:             strKB = "https://www.pdfexporter.example/kb/what-is-a-pdf-portfolio/"
50:         Case 2
60:             strKB = "https://www.pdfexporter.example/kb/how-to-create-a-pdf-portfolio-from-an-email-or-files/"
70:         Case 3
80:             strKB = "https://www.pdfexporter.example/kb/combine-multiple-emails-and-attachments-into-one-pdf/"
90:         Case 4
100:            strKB = "https://www.pdfexporter.example/kb/converting-attachments-to-pdf/"
110:        Case 5
120:            strKB = "https://www.pdfexporter.example/kb/what-are-the-types-of-attachment-i-can-produce-pdf-documents-from/"
130:        Case 6
140:            strKB = "https://www.pdfexporter.example/kb/how-can-i-add-selected-emails-to-an-existing-pdf-file/"
150:        Case 7
160:            strKB = "https://www.pdfexporter.example/kb/automate-the-export-of-pdfs-from-incoming-emails/"
170:        Case 8
180:            strKB = "https://www.pdfexporter.example/kb/how-to-create-a-pdf-document-that-requires-a-password-to-open/"
190:        Case 9
200:            strKB = "https://www.pdfexporter.example/kb/how-to-add-my-name-or-brand-as-watermark-in-my-pdf-documents/"
210:        Case 10
220:            strKB = "https://www.pdfexporter.example/kb/how-can-i-control-the-quality-and-size-of-the-outputted-pdf-file/"
230:        Case 11
240:            strKB = "https://www.pdfexporter.example/kb/how-to-manually-reorder-placement-of-attachment-files-within-the-merged-pdf-document/"
250:        Case 12
260:            strKB = "https://www.pdfexporter.example/kb/how-to-reorder-the-sequence-of-emails-when-combining-into-one-pdf/"
270:        Case 13
280:            strKB = "https://www.pdfexporter.example/kb/how-to-create-pdf-portfolio-from-multiple-emails/"
290:        Case 14
300:            strKB = "https://www.pdfexporter.example/kb/convert-outlook-folder-to-pdf/"
310:        Case 15
320:            strKB = "https://www.pdfexporter.example/kb/how-to-combine-email-and-attachments-into-one-pdf-file/"
330:        Case Else
        End Select

340:    Call ExecuteShell(strKB)

350:    Exit Sub

' Failures in ExecuteShell are reported here under AddinModule.OpenKbArticle, not under the kb
' button that called it.
ErrorHandler:
360:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "AddinModule.OpenKbArticle")
    End Sub

    ''' <summary>
    ''' Each kb button passes its own number, so kb1 opens Case 1; kb13 and kb14 follow the same
    ''' rule in later regions.
    ''' </summary>
    Private Sub kb1_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles kb1.OnClick
        Call OpenKbArticle(1)
    End Sub

    Private Sub kb2_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles kb2.OnClick
        Call OpenKbArticle(2)
    End Sub
    Private Sub kb3_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles kb3.OnClick
        Call OpenKbArticle(3)
    End Sub
    Private Sub kb4_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles kb4.OnClick
        Call OpenKbArticle(4)
    End Sub
    Private Sub kb5_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles kb5.OnClick
        Call OpenKbArticle(5)
    End Sub
    Private Sub kb6_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles kb6.OnClick
        Call OpenKbArticle(6)
    End Sub
    Private Sub kb7_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles kb7.OnClick
        Call OpenKbArticle(7)
    End Sub
    Private Sub kb8_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles kb8.OnClick
        Call OpenKbArticle(8)
    End Sub
    Private Sub kb9_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles kb9.OnClick
        Call OpenKbArticle(9)
    End Sub
    Private Sub kb10_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles kb10.OnClick
        Call OpenKbArticle(10)
    End Sub
    Private Sub kb11_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles kb11.OnClick
        Call OpenKbArticle(11)
    End Sub
    Private Sub kb12_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles kb12.OnClick
        Call OpenKbArticle(12)
    End Sub

#End Region

#Region "CombineEmails to One PDF"

    ''' <summary>
    ''' Keeps canConnect in step with Outlook's open windows, so that Outlook can shut down once its
    ''' last explorer closes.
    ''' </summary>
    Private Sub adxOutlookEvents_ExplorerClose(sender As Object, explorer As Object) Handles adxOutlookEvents.ExplorerClose
        'used to watch the explorers closing so that Outlook can close
        Dim intCount As Integer = 0
        ' The variable is kept outside the Try so that Finally can release the COM wrapper whether
        ' or not reading Count succeeds.
        Dim olExplore As Outlook._Explorers = Nothing

        ' The empty Catch swallows any failure reading Explorers, which leaves intCount at 0 and
        ' so also clears canConnect below.
        Try
            olExplore = OutlookApp.Explorers
            intCount = olExplore.Count
        Catch
        Finally
            ' IsComObject guards ReleaseComObject, which throws ArgumentException on a non-COM
            ' object; releasing drops this wrapper's reference to the Explorers collection
            ' straight away instead of waiting for garbage collection.
            If olExplore IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(olExplore) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(olExplore)
            End If
        End Try

        ' With a count of 0, canConnect becomes False; with a count of 1 or 2 the flag is left as
        ' it was.
        If intCount = 0 Then
            'means closing
            canConnect = False
        End If
    End Sub

    ''' <summary>
    ''' Runs on every send, whichever item is being sent. If no item-event connection exists, there
    ''' is nothing to drop, and it returns at once.
    ''' </summary>
    Private Sub adxOutlookEvents_ItemSend(sender As Object, e As ADXOlItemSendEventArgs) Handles adxOutlookEvents.ItemSend
        'now need to remove the ItemEvents beacause have sent (and the event is not triggered on delete)
        If outlookItemEvents Is Nothing Then Exit Sub

        ' Removes the connection on send, because the comment above notes that deletion does not
        ' raise the event that would otherwise clean it up.
        Call outlookItemEvents.RemoveConnection()
    End Sub

    ''' <summary>
    ''' CombineEmailsToPdfPortfolio takes a single flag: False for the two save buttons, and True
    ''' for the two forward buttons that follow.
    ''' </summary>
    Private Sub cmdCombineEmailsIntoPdfPortfolio_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdCombineEmailsIntoPdfPortfolio.OnClick
        CombineEmailsToPdfPortfolio(False)
    End Sub

    Private Sub cmdForwardCombineSelectedItemsIntoPdfPortfolio_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdForwardCombineSelectedItemsIntoPdfPortfolio.OnClick
        CombineEmailsToPdfPortfolio(True)
    End Sub

    ''' <summary>
    ''' The _C forward button passes True, the same as its ribbon twin above.
    ''' </summary>
    Private Sub cmdForwardCombineSelectedItemsIntoPdfPortfolio_C_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdForwardCombineSelectedItemsIntoPdfPortfolio_C.OnClick
        CombineEmailsToPdfPortfolio(True)
    End Sub

    Private Sub cmdCombineEmailsIntoPdfPortfolio_C_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdCombineEmailsIntoPdfPortfolio_C.OnClick
        CombineEmailsToPdfPortfolio(False)
    End Sub

    ''' <summary>
    ''' Help number 13 is in this region, but it goes through the same OpenKbArticle lookup as kb1
    ''' to kb12.
    ''' </summary>
    Private Sub kb13_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles kb13.OnClick
        Call OpenKbArticle(13)
    End Sub

#End Region

#Region "Save to PDF from Folder"

    ''' <summary>
    ''' Folder handlers run only after IsValidCall passes and only when control.Context is an
    ''' Outlook.MAPIFolder. Any other context, or Nothing, ends the handler quietly with no export.
    ''' This one saves the folder's items with the Collection mode.
    ''' </summary>
    Private Sub cmdSaveAsPDFPortfolio_F_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdSaveAsPDFPortfolio_F.OnClick
10:     On Error GoTo ErrorHandler

20:     If Not IsValidCall() Then Exit Sub

30:     Dim objContext As Object = Nothing
40:     objContext = control.Context


50:     If objContext IsNot Nothing Then
60:         If TypeOf objContext Is Outlook.MAPIFolder Then
70:             SaveFolderItemsAsPdf(CType(objContext, Outlook.MAPIFolder), enPDFExportMode.Collection, False)
80:         End If
90:         objContext = Nothing
100:    End If

110:    Exit Sub
' Errors from IsValidCall, from reading the context or from the export itself all land here, and
' Erl tells them apart by label.
ErrorHandler:
120:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "OutlookCode.cmdSaveAsPDFPortfolio_F_OnClick")
    End Sub

    ''' <summary>
    ''' Passes Nothing where its siblings pass an enPDFExportMode member, so SaveFolderItemsAsPdf
    ''' receives no explicit mode for separate PDFs.
    ''' </summary>
    Private Sub cmdSaveAsSeparatePDFs_F_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdSaveAsSeparatePDFs_F.OnClick
10:     On Error GoTo ErrorHandler

20:     If Not IsValidCall() Then Exit Sub

30:     Dim objContext As Object = Nothing
40:     objContext = control.Context

50:     If objContext IsNot Nothing Then
60:         If TypeOf objContext Is Outlook.MAPIFolder Then
70:             SaveFolderItemsAsPdf(CType(objContext, Outlook.MAPIFolder), Nothing, False)
80:         End If
90:     End If

100:    Exit Sub

ErrorHandler:
110:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "OutlookCode.cmdSaveAsSeparatePDFs_F_OnClick")



    End Sub

    ''' <summary>
    ''' The per-item folder exports go through SaveFolderItemsAsPdf, while the combine-into-one
    ''' buttons further down use ConvertFolderToOnePdf.
    ''' </summary>
    Private Sub cmdCombineAttachmentsIntoOnePDF_F_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdCombineAttachmentsIntoOnePDF_F.OnClick
10:     On Error GoTo ErrorHandler

20:     If Not IsValidCall() Then Exit Sub

30:     Dim objContext As Object = Nothing
40:     objContext = control.Context

50:     If objContext IsNot Nothing Then
60:         If TypeOf objContext Is Outlook.MAPIFolder Then
70:             SaveFolderItemsAsPdf(CType(objContext, Outlook.MAPIFolder), enPDFExportMode.MergedAttachments2, False)
80:         End If
90:     End If

100:    Exit Sub
ErrorHandler:
110:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "OutlookCode.cmdCombineAttachmentsIntoOnePDF_F_OnClick")

    End Sub

    ''' <summary>
    ''' Same folder checks as above, with MergedEmailAttachments2 passed to SaveFolderItemsAsPdf.
    ''' </summary>
    Private Sub cmdCombineAllIntoOnePDF_F_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdCombineAllIntoOnePDF_F.OnClick
10:     On Error GoTo ErrorHandler

20:     If Not IsValidCall() Then Exit Sub

30:     Dim objContext As Object = Nothing
40:     objContext = control.Context

50:     If objContext IsNot Nothing Then
60:         If TypeOf objContext Is Outlook.MAPIFolder Then
70:             SaveFolderItemsAsPdf(CType(objContext, Outlook.MAPIFolder), enPDFExportMode.MergedEmailAttachments2, False)
80:         End If
90:     End If

100:    Exit Sub
ErrorHandler:
110:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "OutlookCode.cmdCombineAllIntoOnePDF_F_OnClick")

    End Sub

    ''' <summary>
    ''' The folder's items become one PDF through ConvertFolderToOnePdf with MergedEmailAttachments2
    ''' and False.
    ''' </summary>
    Private Sub cmdCombineSelectedItemsIntoOnePDF_F_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdCombineSelectedItemsIntoOnePDF_F.OnClick
10:     On Error GoTo ErrorHandler

20:     If Not IsValidCall() Then Exit Sub

30:     Dim objContext As Object = Nothing
40:     objContext = control.Context

50:     If objContext IsNot Nothing Then
60:         If TypeOf objContext Is Outlook.MAPIFolder Then
70:             ConvertFolderToOnePdf(CType(objContext, Outlook.MAPIFolder), enPDFExportMode.MergedEmailAttachments2, False)
80:         End If
90:     End If

100:    Exit Sub
ErrorHandler:
110:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "OutlookCode.cmdCombineSelectedItemsIntoOnePDF_F_OnClick")

    End Sub

    ''' <summary>
    ''' Uses ConvertFolderToOnePdf with Collection, so the same routine builds both the merged PDF
    ''' and the portfolio from a folder, depending on the mode.
    ''' </summary>
    Private Sub cmdCombineEmailsIntoPdfPortfolio_F_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdCombineEmailsIntoPdfPortfolio_F.OnClick
10:     On Error GoTo ErrorHandler

20:     If Not IsValidCall() Then Exit Sub

30:     Dim objContext As Object = Nothing
40:     objContext = control.Context

50:     If objContext IsNot Nothing Then
60:         If TypeOf objContext Is Outlook.MAPIFolder Then
70:             ConvertFolderToOnePdf(CType(objContext, Outlook.MAPIFolder), enPDFExportMode.Collection, False)
80:         End If
90:     End If

100:    Exit Sub
' Every folder handler reports through subGlobalErrorHandler with its own name, so the routine
' name identifies which button failed.
ErrorHandler:
110:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "OutlookCode.cmdCombineEmailsIntoPdfPortfolio_F_OnClick")

    End Sub

#Region "Advanced Ribbon Component"

    ''' <summary>
    ''' Help number 14 uses the same lookup as the other kb buttons.
    ''' </summary>
    Private Sub kb14_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles kb14.OnClick
        Call OpenKbArticle(14)
    End Sub

    ''' <summary>
    ''' The advanced folder merge is the same call as the plain folder merge, but with True as the
    ''' last argument.
    ''' </summary>
    Private Sub cmdCombineSelectedItemsIntoOnePDF_FA_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdCombineSelectedItemsIntoOnePDF_FA.OnClick
10:     On Error GoTo ErrorHandler

20:     If Not IsValidCall() Then Exit Sub

30:     Dim objContext As Object = Nothing
40:     objContext = control.Context

50:     If objContext IsNot Nothing Then
60:         If TypeOf objContext Is Outlook.MAPIFolder Then
70:             ConvertFolderToOnePdf(CType(objContext, Outlook.MAPIFolder), enPDFExportMode.MergedEmailAttachments2, True)
80:         End If
90:     End If

100:    Exit Sub
ErrorHandler:
110:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "OutlookCode.cmdCombineSelectedItemsIntoOnePDF_FA_OnClick")

    End Sub

#End Region

#End Region

#Region "Individual Attachment Save as PDF"


    ''' <summary>
    ''' Both individual-attachment buttons pass AttachmentsAsPdf with False to the
    ''' explorer-selection routine, so the plain and _C versions give identical results.
    ''' </summary>
    Private Sub cmdSaveAsPdfOriginalAttachments_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdSaveAsPdfOriginalAttachments.OnClick
        ExportSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.AttachmentsAsPdf, False)
    End Sub

    Private Sub cmdSaveAsPdfOriginalAttachments_C_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdSaveAsPdfOriginalAttachments_C.OnClick
        ExportSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.AttachmentsAsPdf, False)
    End Sub

#End Region

End Class
