''' <summary>
''' The parts a file name is made of for an Outlook item: item fields joined by separators. The
''' lists hold the field names as the items know them ("" for no part) and the separator names.
''' </summary>
Public Module mDeriveNameFromOutlookItem

    Public Sub LoadComboMailFields(ByVal cboFields As ComboBox)
        cboFields.Items.AddRange({"", "Subject", "SenderName", "SenderEmailAddress", "To", "CC", "ReceivedTime", "SentOn", "CreationTime"})
    End Sub

    Public Sub LoadComboAppointmentFields(ByVal cboFields As ComboBox)
        cboFields.Items.AddRange({"", "Subject", "Location", "Organizer", "Start", "End", "CreationTime"})
    End Sub

    Public Sub LoadComboTaskFields(ByVal cboFields As ComboBox)
        cboFields.Items.AddRange({"", "Subject", "Owner", "StartDate", "DueDate", "CreationTime"})
    End Sub

    Public Sub LoadComboSeparator(ByVal cboSeparator As ComboBox)
        cboSeparator.Items.AddRange({"None", "Space", "-", "_", ".", ","})
    End Sub

    ''' <summary>
    ''' The character a separator name of LoadComboSeparator stands for; "None" is no character.
    ''' </summary>
    Public Function GetSeparatorSymbol(ByVal strSeparator As String) As String
        Select Case strSeparator
            Case "None"
                Return ""
            Case "Space"
                Return " "
            Case Else
                Return strSeparator
        End Select
    End Function

    ''' <summary>
    ''' The item's field strFieldName as text for a file name (a date as yyyy-MM-dd HHmmss); "" for
    ''' no field or one the item doesn't have.
    ''' </summary>
    Public Function GetValueFromItem(ByVal ouiItem As Object, ByVal strFieldName As String) As String
        On Error Resume Next
        GetValueFromItem = ""
        If strFieldName = "" Then Exit Function
        Dim varValue As Object = CallByName(ouiItem, strFieldName, CallType.Get)
        If TypeOf varValue Is Date Then
            GetValueFromItem = Format(varValue, "yyyy-MM-dd HHmmss")
        Else
            GetValueFromItem = CStr(varValue)
        End If
        Err.Clear()
    End Function

    ''' <summary>
    ''' When the item was received, or made when it was never received; "" when it has neither.
    ''' </summary>
    Public Function GetReceivedTimeFromItem(ByVal ouiItem As Object) As String
        On Error Resume Next
        GetReceivedTimeFromItem = ""
        GetReceivedTimeFromItem = CStr(ouiItem.ReceivedTime)
        If GetReceivedTimeFromItem = "" Then GetReceivedTimeFromItem = CStr(ouiItem.CreationTime)
        Err.Clear()
    End Function

    ''' <summary>
    ''' A file name for the item from up to five fields joined by their separators.
    ''' </summary>
    Public Function GetBatchDefaultNameForDocument(ByVal ouiItem As Object, ByVal strName1 As String, ByVal strName2 As String, ByVal strName3 As String, ByVal strName4 As String, ByVal strName5 As String,
                                                   ByVal strSeparator As String, ByVal strSeparator2 As String, ByVal strSeparator3 As String, ByVal strSeparator4 As String) As String
        Return GetValidWindowsFileName(GetValueFromItem(ouiItem, strName1) & GetSeparatorSymbol(strSeparator) & GetValueFromItem(ouiItem, strName2) & GetSeparatorSymbol(strSeparator2) &
                                       GetValueFromItem(ouiItem, strName3) & GetSeparatorSymbol(strSeparator3) & GetValueFromItem(ouiItem, strName4) & GetSeparatorSymbol(strSeparator4) &
                                       GetValueFromItem(ouiItem, strName5))
    End Function
End Module
