''' <summary>
''' The Outlook application the tools mail through, reached late bound by its ProgID.
''' </summary>
Public Module mOutlookCode
    Public oua As Object = Nothing
    Public ounCurrNameSpace As Object = Nothing

    ''' <summary>
    ''' Outlook's item types, the values CreateItem takes.
    ''' </summary>
    Public Enum OlItemType
        olMailItem = 0
        olAppointmentItem = 1
        olContactItem = 2
        olTaskItem = 3
        olJournalItem = 4
        olNoteItem = 5
        olPostItem = 6
        olDistributionListItem = 7
    End Enum

    Public Const olMailItem As Integer = OlItemType.olMailItem

    ''' <summary>
    ''' Sets oua to the running Outlook, or starts one; oua stays Nothing when there is none.
    ''' intItemType names the kind of item the caller is about to create.
    ''' </summary>
    Public Sub subGetOutlook(Optional ByVal intItemType As Integer = OlItemType.olMailItem)
        On Error Resume Next
        If oua Is Nothing Then oua = GetObject(, "Outlook.Application")
        Err.Clear()
        If oua Is Nothing Then oua = CreateObject("Outlook.Application")
        Err.Clear()
        If oua IsNot Nothing And ounCurrNameSpace Is Nothing Then ounCurrNameSpace = oua.GetNamespace("MAPI")
        Err.Clear()
    End Sub

    ''' <summary>
    ''' The major version of the Outlook application given, 0 when it can't be read.
    ''' </summary>
    Public Function OutlookVersion2(ByVal objOutlookApp As Object) As Integer
        On Error Resume Next
        OutlookVersion2 = CInt(Split(CStr(objOutlookApp.Version), ".")(0))
        Err.Clear()
    End Function

    ''' <summary>
    ''' Releases a COM object and clears the reference; with blnCollect the garbage collector runs
    ''' too, so that the Office process can end.
    ''' </summary>
    Public Sub ReleaseCOM(ByRef objCOM As Object, Optional ByVal blnCollect As Boolean = False)
        On Error Resume Next
        If objCOM IsNot Nothing AndAlso Marshal.IsComObject(objCOM) Then Marshal.FinalReleaseComObject(objCOM)
        objCOM = Nothing
        If blnCollect Then
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End If
        Err.Clear()
    End Sub

    Public Sub subKillOutlookObjects()
        ReleaseCOM(ounCurrNameSpace)
        ReleaseCOM(oua, True)
    End Sub
End Module
