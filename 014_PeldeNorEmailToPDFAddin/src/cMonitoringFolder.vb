' Once ouiMailItems is assigned, each mail item added to it is passed with strFolderPath to
' ProcessItemToDocument. Other item types are ignored, and errors go to subGlobalErrorHandler.
Imports PeldeNor.EmailToPDFHelper
Imports Outlook = Microsoft.Office.Interop.Outlook

Public Class cMonitoringFolder
    Public WithEvents ouiMailItems As Outlook.Items
    Public strFolderPath As String = ""

    Private Sub ouiMailItems_ItemAdd(ByVal Item As Object) Handles ouiMailItems.ItemAdd
10:     On Error GoTo EH

20:     If TypeOf Item Is Outlook.MailItem Then
            Call ProcessItemToDocument(Item, strFolderPath)
        End If

30:     Exit Sub
EH:
40:     subGlobalErrorHandler(Err.Description, Err.Number, Erl, "MonitorOpenFolder.Items.Add")
    End Sub
End Class
