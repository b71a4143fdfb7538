' Routes Outlook ribbon button clicks to the add-in's PDF save, forward, attach-back, add-to-PDF,
' reset and help routines. Each handler only picks a target routine and an enPDFExportMode value.
' The save and forward buttons with no suffix or ending in _C call the selection routines
' ExportSelectedItemsSingleMode and AttachAndForwardSelectedItemsSingleMode. Those ending in _I or
' _E call subSaveToFile or subAttachAndForward, and the _F handler exports a folder taken from the
' ribbon context. Every save and forward call passes False last, and all but the folder call pass
' wdFormatPDF first. The only module state read here is strInlineEntryID and strInlineStoreID,
' which the attachment-tab embed buttons pass on.
Imports PeldeNor.EmailToPDFHelper
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class DEOAddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <param name="sender">Passed  by the ribbon button</param>
    ''' <param name="control">Passed  by the ribbon button</param>
    ''' <param name="pressed">Passed  by the ribbon button</param>
    Private Sub cmdSaveAsPdfOriginalAttachments_I_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdSaveAsPdfOriginalAttachments_I.OnClick
        ' The _I and _E original-attachments buttons make the same subSaveToFile call; only the _F
        ' variant below reads the ribbon context.
        Call subSaveToFile(wdFormatPDF, enPDFExportMode.enPDF_PdfWithOriginalAttachments, False)
    End Sub

    Private Sub cmdSaveAsPdfOriginalAttachments_E_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdSaveAsPdfOriginalAttachments_E.OnClick
        Call subSaveToFile(wdFormatPDF, enPDFExportMode.enPDF_PdfWithOriginalAttachments, False)
    End Sub

    ''' <summary>
    ''' Folder-level save, which runs only after IsValidCall passes. Only a ribbon context that is
    ''' an Outlook.MAPIFolder is exported through SaveFolderItemsAsPdf; a Nothing context or any
    ''' other type ends without doing anything. The numeric labels let Erl report the last label
    ''' reached, so an error inside the SaveFolderItemsAsPdf call reports 70.
    ''' </summary>
    Private Sub cmdSaveAsPdfOriginalAttachments_F_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdSaveAsPdfOriginalAttachments_F.OnClick
10:     On Error GoTo EH

20:     If Not IsValidCall() Then
            ' An invalid call leaves before the context is read, so nothing is exported and EH is
            ' not reached.
            Exit Sub
        End If

30:     Dim obj As Object = Nothing

        ' must also make sure no other types of ribbon can get here, especially the email ribbon for contacts
40:     obj = control.Context

50:     If obj IsNot Nothing Then
            'folder:
60:         If TypeOf obj Is Outlook.MAPIFolder Then
                'call it
70:             SaveFolderItemsAsPdf(obj, enPDFExportMode.enPDF_PdfWithOriginalAttachments, False)
80:         End If
90:     End If

100:    Exit Sub

' Passes the error text, number, the Erl label and a fixed source string to subGlobalErrorHandler
' rather than letting the error leave the handler unhandled.
EH:
110:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "OutlookCode.cmdSaveAsPdfOriginalAttachments_F_OnClick")
    End Sub

    ''' <summary>
    ''' The sticky-ribbon buttons and the inspector embed buttons map onto the same three modes:
    ''' separate PDF and attachments, merged email and attachments, and merged email and attachments
    ''' with attachments also put into the PDF.
    ''' </summary>
    Private Sub cmdStickyPDFRibbon_Individual_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdStickyPDFRibbon_Individual.OnClick
        Call AttachPDFBackToEmail(enPDFExportMode.enPDF_SeparatePdfAndAttachments, "", "")
    End Sub

    ''' <summary>
    ''' Its Handles clause wires it to cmdStickyPDFRibbon_MergedAttachments, not to the button its
    ''' name suggests. The mode passed follows that button.
    ''' </summary>
    Private Sub cmdStickyPDFRibbon_MergedEmailAttachments_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdStickyPDFRibbon_MergedAttachments.OnClick
        Call AttachPDFBackToEmail(enPDFExportMode.enPDF_MergeEmailAndAttachments, "", "")
    End Sub

    ''' <summary>
    ''' Handles cmdStickyPDFRibbon_MergedEmailAttachments and passes the mode that also puts
    ''' attachments into the PDF.
    ''' </summary>
    Private Sub AdxRibbonButton16_OnClick_1(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdStickyPDFRibbon_MergedEmailAttachments.OnClick
        Call AttachPDFBackToEmail(enPDFExportMode.enPDF_MergeEmailAndAttachmentsAndAttachmentsIntoPDF, "", "")
    End Sub

    Private Sub cmdEmbedInspectorPDF_Individual_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdEmbedInspectorPDF_Individual.OnClick
        Call AttachPDFBackToEmail(enPDFExportMode.enPDF_SeparatePdfAndAttachments, "", "")
    End Sub

    Private Sub cmdEmbedInspectorPDF_MergedAttachments_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdEmbedInspectorPDF_MergedAttachments.OnClick
        Call AttachPDFBackToEmail(enPDFExportMode.enPDF_MergeEmailAndAttachments, "", "")
    End Sub

    Private Sub cmdEmbedInspectorPDF_MergedEmailAttachments_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdEmbedInspectorPDF_MergedEmailAttachments.OnClick
        Call AttachPDFBackToEmail(enPDFExportMode.enPDF_MergeEmailAndAttachmentsAndAttachmentsIntoPDF, "", "")
    End Sub

    ''' <summary>
    ''' The three attachment-tab embed buttons are the only AttachPDFBackToEmail callers here that
    ''' pass the module fields strInlineEntryID and strInlineStoreID. Every other caller passes two
    ''' empty strings in their place.
    ''' </summary>
    Private Sub AdxRibbonButton8_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdEmbedAttachmentsPDF_Individual.OnClick
        Call AttachPDFBackToEmail(enPDFExportMode.enPDF_SeparatePdfAndAttachments, strInlineEntryID, strInlineStoreID)
    End Sub

    Private Sub AdxRibbonButton9_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdEmbedAttachmentsPDF_MergedAttachments.OnClick
        Call AttachPDFBackToEmail(enPDFExportMode.enPDF_MergeEmailAndAttachments, strInlineEntryID, strInlineStoreID)
    End Sub

    Private Sub AdxRibbonButton10_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdEmbedAttachmentsPDF_MergedEmailAttachments.OnClick
        Call AttachPDFBackToEmail(enPDFExportMode.enPDF_MergeEmailAndAttachmentsAndAttachmentsIntoPDF, strInlineEntryID, strInlineStoreID)
    End Sub

    ''' <summary>
    ''' The context-menu embed buttons reuse the inspector modes. Each handler pairs with its
    ''' matching mode even though the merged handlers appear in the opposite order.
    ''' </summary>
    Private Sub cmdEmbedContextPDF_Individual_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdEmbedContextPDF_Individual.OnClick
        Call AttachPDFBackToEmail(enPDFExportMode.enPDF_SeparatePdfAndAttachments, "", "")
    End Sub

    Private Sub cmdEmbedContextPDF_MergedEmailAttachments_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdEmbedContextPDF_MergedEmailAttachments.OnClick
        Call AttachPDFBackToEmail(enPDFExportMode.enPDF_MergeEmailAndAttachmentsAndAttachmentsIntoPDF, "", "")
    End Sub

    Private Sub cmdEmbedContextPDF_MergedAttachments_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdEmbedContextPDF_MergedAttachments.OnClick
        Call AttachPDFBackToEmail(enPDFExportMode.enPDF_MergeEmailAndAttachments, "", "")
    End Sub

    ''' <summary>
    ''' cmdResetMail, cmdResetMail_I and cmdResetContext share one argument-free ResetMail call, so
    ''' any difference in what gets reset must come from ResetMail itself.
    ''' </summary>
    Private Sub cmdResetMail_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdResetMail.OnClick
        Call ResetMail()
    End Sub

    Private Sub cmdResetMail_I_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdResetMail_I.OnClick
        Call ResetMail()
    End Sub

    Private Sub cmdResetContext_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdResetContext.OnClick
        Call ResetMail()
    End Sub

    ''' <summary>
    ''' All three add-to-existing-PDF buttons pass the same add-or-reorder mode wherever they sit.
    ''' </summary>
    Private Sub cmdAddAsPdfPagesAndAttachments_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdAddAsPdfPagesAndAttachments.OnClick
        Call AddToExistingPdfFile(enPDFExportMode.enPDF_AddOrReorderPdfPage)
    End Sub

    Private Sub cmdAddAsPdfPagesAndAttachments_C_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdAddAsPdfPagesAndAttachments_C.OnClick
        Call AddToExistingPdfFile(enPDFExportMode.enPDF_AddOrReorderPdfPage)
    End Sub

    Private Sub cmdAddAsPdfPagesAndAttachments_I_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdAddAsPdfPagesAndAttachments_I.OnClick
        Call AddToExistingPdfFile(enPDFExportMode.enPDF_AddOrReorderPdfPage)
    End Sub

    ''' <summary>
    ''' For forwarding with original attachments, the plain and _C buttons go through the selection
    ''' routine. The _I button below uses subAttachAndForward instead.
    ''' </summary>
    Private Sub cmdForwardAsPDFWithOriginalAttachments_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles cmdForwardAsPDFWithOriginalAttachments.OnClick
        Call AttachAndForwardSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.enPDF_PdfWithOriginalAttachments, False)
    End Sub

    Private Sub cmdForwardAsPDFWithOriginalAttachments_I_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdForwardAsPDFWithOriginalAttachments_I.OnClick
        Call subAttachAndForward(wdFormatPDF, enPDFExportMode.enPDF_PdfWithOriginalAttachments, False)
    End Sub

    Private Sub cmdForwardAsPDFWithOriginalAttachments_C_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdForwardAsPDFWithOriginalAttachments_C.OnClick
        Call AttachAndForwardSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.enPDF_PdfWithOriginalAttachments, False)
    End Sub

    ''' <summary>
    ''' Passes 15 to OpenKbArticle, the same number carried in the button name kb15.
    ''' </summary>
    Private Sub kb15_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles kb15.OnClick
        Call OpenKbArticle(15)
    End Sub

    Private Sub DEOAddinModule_OnTaskPaneAfterShow(ByVal sender As System.Object, ByVal instance As AddinExpress.MSO.ADXTaskPane.ADXCustomTaskPaneInstance) Handles Me.OnTaskPaneAfterShow

    End Sub

    ''' <summary>
    ''' The separate-PDFs and non-advanced combine buttons of the explorer and its context menu act on
    ''' the selection, those of an opened item and of the attachments tab on that item; each passes
    ''' the export mode its caption names.
    ''' </summary>
    Private Sub cmdSaveAsSeparatePDFs_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdSaveAsSeparatePDFs.OnClick, cmdSaveAsSeparatePDFs_C.OnClick
        ExportSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.SeparatePDF, False)
    End Sub

    ''' <summary>
    ''' MergedAttachments2 and MergedEmailAttachments2 are the members these combine buttons use.
    ''' They are distinct from the enPDF_Merge members that the embed buttons pass.
    ''' </summary>
    Private Sub cmdCombineAttachmentsIntoOnePDF_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdCombineAttachmentsIntoOnePDF.OnClick, cmdCombineAttachmentsIntoOnePDF_C.OnClick
        ExportSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.MergedAttachments2, False)
    End Sub

    Private Sub cmdCombineAllIntoOnePDF_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdCombineAllIntoOnePDF.OnClick, cmdCombineAllIntoOnePDF_C.OnClick
        ExportSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.MergedEmailAttachments2, False)
    End Sub

    ''' <summary>
    ''' Only the plain and _C forward-separate buttons share this handler. The _I button has its own
    ''' handler below, which calls subAttachAndForward.
    ''' </summary>
    Private Sub cmdForwardAsSeparatePDFs_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdForwardAsSeparatePDFs.OnClick, cmdForwardAsSeparatePDFs_C.OnClick
        AttachAndForwardSelectedItemsSingleMode(wdFormatPDF, enPDFExportMode.SeparatePDF, False)
    End Sub

    ''' <summary>
    ''' Each of these three handlers serves both an _I and an _E button. They route to subSaveToFile
    ''' with the same modes as the three selection handlers above.
    ''' </summary>
    Private Sub cmdSaveAsSeparatePDFs_I_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdSaveAsSeparatePDFs_I.OnClick, cmdSaveAsSeparatePDFs_E.OnClick
        subSaveToFile(wdFormatPDF, enPDFExportMode.SeparatePDF, False)
    End Sub

    Private Sub cmdCombineAttachmentsIntoOnePDF_I_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdCombineAttachmentsIntoOnePDF_I.OnClick, cmdCombineAttachmentsIntoOnePDF_E.OnClick
        subSaveToFile(wdFormatPDF, enPDFExportMode.MergedAttachments2, False)
    End Sub

    Private Sub cmdCombineAllIntoOnePDF_I_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdCombineAllIntoOnePDF_I.OnClick, cmdCombineAllIntoOnePDF_E.OnClick
        subSaveToFile(wdFormatPDF, enPDFExportMode.MergedEmailAttachments2, False)
    End Sub

    ''' <summary>
    ''' The _I forward buttons use the same three modes as the save buttons but call
    ''' subAttachAndForward, and no _E button is wired to them.
    ''' </summary>
    Private Sub cmdForwardAsSeparatePDFs_I_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdForwardAsSeparatePDFs_I.OnClick
        subAttachAndForward(wdFormatPDF, enPDFExportMode.SeparatePDF, False)
    End Sub

    Private Sub cmdForwardCombineAttachmentsIntoOnePDF_I_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdForwardCombineAttachmentsIntoOnePDF_I.OnClick
        subAttachAndForward(wdFormatPDF, enPDFExportMode.MergedAttachments2, False)
    End Sub

    Private Sub cmdForwardCombineAllIntoOnePDF_I_OnClick(sender As Object, control As AddinExpress.MSO.IRibbonControl, pressed As Boolean) Handles cmdForwardCombineAllIntoOnePDF_I.OnClick
        subAttachAndForward(wdFormatPDF, enPDFExportMode.MergedEmailAttachments2, False)
    End Sub

End Class
