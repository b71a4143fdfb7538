''' <summary>
''' A list of strings keyed by their lower-case form, so an entry is held once whatever its case.
''' File lists hold full paths; the list views show the file name with the folder as a subitem and
''' keep the full path as the item's Name.
''' </summary>
Public Class cSingleList
    Public dicList As New Dictionary(Of String, String)

    Private Sub Add(ByVal strValue As String)
        If Trim(strValue) <> "" AndAlso Not dicList.ContainsKey(LCase(strValue)) Then dicList.Add(LCase(strValue), strValue)
    End Sub

    Public Sub FromString(ByVal strValues As String, ByVal strSeparator As String)
        dicList = New Dictionary(Of String, String)
        For Each strValue As String In Split(fNZ(strValues, VariantType.Char), strSeparator)
            Add(strValue)
        Next
    End Sub

    Public Function ToStringValues(ByVal strSeparator As String) As String
        Return Join(dicList.Values.ToArray, strSeparator)
    End Function

    ''' <summary>
    ''' Only the files that exist, so that the result stays paired with ToStringNamesOnly.
    ''' </summary>
    Public Function ToStringFiles(ByVal strSeparator As String) As String
        Return Join(dicList.Values.Where(Function(f) IO.File.Exists(f)).ToArray, strSeparator)
    End Function

    Public Function ToStringNamesOnly(ByVal strSeparator As String) As String
        Return Join(dicList.Values.Where(Function(f) IO.File.Exists(f)).Select(Function(f) fncGetFileName(f)).ToArray, strSeparator)
    End Function

    Public Sub FromListBox(ByRef lbList As ListBox)
        dicList = New Dictionary(Of String, String)
        For Each objItem As Object In lbList.Items
            Add(CStr(objItem))
        Next
    End Sub

    Public Sub ToListBox(ByRef lbList As ListBox)
        lbList.Items.Clear()
        lbList.Items.AddRange(dicList.Values.ToArray)
    End Sub

    Public Sub FromListView(ByRef lvList As ListView)
        dicList = New Dictionary(Of String, String)
        For Each lviItem As ListViewItem In lvList.Items
            Add(lviItem.Name)
        Next
    End Sub

    Public Sub ToListView(ByRef lvList As ListView)
        lvList.Items.Clear()
        For Each strFile As String In dicList.Values
            lvList.Items.Add(strFile, fncGetFileName(strFile), "pdf").SubItems.Add(fncGetFolderPath(strFile))
        Next
    End Sub
End Class
