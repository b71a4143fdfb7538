''' <summary>
''' The events of one Outlook item (a selected, opened or inline mail) that the add-in connects to
''' through ConnectTo and drops through RemoveConnection.
''' </summary>
Public Class OutlookItemEventsClass
    Inherits AddinExpress.MSO.ADXOutlookItemEvents

    Public Sub New(ByVal ADXModule As AddinExpress.MSO.ADXAddinModule)
        MyBase.New(ADXModule)
    End Sub
End Class
