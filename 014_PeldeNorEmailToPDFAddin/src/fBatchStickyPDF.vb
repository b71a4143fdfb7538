''' <summary>
''' Attaches the PDF of each selected item back to it (Sticky PDF). The caller sets ePDFStickyType
''' and the text of lblSelected before it is shown.
''' </summary>
Public Class fBatchStickyPDF
    Public ePDFStickyType As mGlobal.enPDFExportMode = mGlobal.enPDFExportMode.Undefined

    Private Sub cmdProcess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProcess.Click
10:     On Error GoTo L0
20:     Dim ouiExplorer As Outlook.Explorer = oua.ActiveExplorer
30:     cmdProcess.Enabled = False
40:     blnStopProcessing = False
50:     ProcessItemsStickyPDF(ouiExplorer.Selection, ouiExplorer.CurrentFolder.StoreID, pb, ePDFStickyType)
60:     Me.Close()
70:     Exit Sub
L0:
80:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "fBatchStickyPDF.cmdProcess_Click")
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        blnStopProcessing = True
        Me.Close()
    End Sub
End Class
