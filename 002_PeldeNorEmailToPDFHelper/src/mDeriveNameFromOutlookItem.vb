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
End Module
