''' <summary>
''' Templates of one kind keyed by their name, as the settings dialogs list them.
''' </summary>
Public MustInherit Class cTemplateList(Of T)
    Public dicList As New Dictionary(Of String, T)

    ''' <summary>
    ''' With blnEmptyValue, a blank entry is added after the names so that no template can be chosen.
    ''' </summary>
    Public Sub ToComboBox(ByRef cboList As ComboBox, Optional blnEmptyValue As Boolean = True)
        cboList.Items.Clear()
        cboList.Items.AddRange(dicList.Keys.ToArray)
        If blnEmptyValue Then cboList.Items.Add("")
    End Sub

    Public Sub ToListBox(ByRef lbList As ListBox)
        lbList.Items.Clear()
        lbList.Items.AddRange(dicList.Keys.ToArray)
    End Sub
End Class
