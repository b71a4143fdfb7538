Partial Public Module mMain

    ''' <summary>
    ''' True when the user works in Outlook's main window rather than in an opened item.
    ''' </summary>
    Public Function IsExplorerWindow() As Boolean
        On Error Resume Next
        IsExplorerWindow = True
        IsExplorerWindow = TypeOf oua.ActiveWindow Is Outlook.Explorer
        Err.Clear()
    End Function

    Public Function IsActiveWindowOfInspector() As Boolean
        On Error Resume Next
        IsActiveWindowOfInspector = False
        IsActiveWindowOfInspector = TypeOf oua.ActiveWindow Is Outlook.Inspector
        Err.Clear()
    End Function

    ''' <summary>
    ''' The key of an item's picture in a list, by its message class (upper case).
    ''' </summary>
    Public Function GetIconForOutlookItem(ByVal strMessageClass As String) As String
        If strMessageClass.StartsWith("IPM.APPOINTMENT") Then Return "appointment"
        If strMessageClass.StartsWith("IPM.TASK") Then Return "task"
        Return "mail"
    End Function

    ''' <summary>
    ''' The profile named by entry intIndex of a ribbon drop-down of profiles; entry 0 is none.
    ''' </summary>
    Private Function GetProfileAtIndex(ByVal objDropDown As AddinExpress.MSO.ADXRibbonDropDown, ByVal intIndex As Integer) As String
        Return Trim(objDropDown.Items(intIndex).Caption)
    End Function

    Public Function GetIndexWatermarkText(ByVal intIndex As Integer) As String
        Return GetProfileAtIndex(DEOAddinModule.CurrentInstance.cmbDefaultWatermark, intIndex)
    End Function

    Public Function GetIndexSecurityText(ByVal intIndex As Integer) As String
        Return GetProfileAtIndex(DEOAddinModule.CurrentInstance.cmbDefaultSecurity, intIndex)
    End Function

    Public Function GetIndexBatesText(ByVal intIndex As Integer) As String
        Return GetProfileAtIndex(DEOAddinModule.CurrentInstance.cmbDefaultBates, intIndex)
    End Function

    ''' <summary>
    ''' The entry of the watermark drop-down that names the profile, 0 (none) when there is none.
    ''' </summary>
    Public Function GetIndexWatermarkIndex(ByVal strName As String) As Integer
        Dim lstItems As List(Of AddinExpress.MSO.ADXRibbonItem) = DEOAddinModule.CurrentInstance.cmbDefaultWatermark.Items
        For intIndex As Integer = 0 To lstItems.Count - 1
            If lstItems(intIndex).Caption = strName Then Return intIndex
        Next
        Return 0
    End Function
End Module
