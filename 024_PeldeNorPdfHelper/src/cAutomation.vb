''' <summary>
''' One watched folder of the PDF automation: new files with one of the Extensions in SourceFolder
''' are converted into OutputFolder while IsActive.
''' </summary>
Public Class cAutomation
    Public SourceFolder As String = ""
    Public OutputFolder As String = ""
    Public Extensions As New cSingleList
    Public IsActive As Boolean = True
End Class

''' <summary>
''' The watched folders keyed by SourceFolder. The list view rows hold the source folder as text,
''' then the extensions joined with commas and the output folder as subitems, checked when active.
''' </summary>
Public Class cAutomations
    Public dicList As New Dictionary(Of String, cAutomation)

    Public Sub ToListView(ByRef lvList As ListView)
        lvList.Items.Clear()
        For Each objAutomation As cAutomation In dicList.Values
            Dim lviFolder As ListViewItem = lvList.Items.Add(objAutomation.SourceFolder, "folder")
            lviFolder.SubItems.Add(objAutomation.Extensions.ToStringValues(","))
            lviFolder.SubItems.Add(objAutomation.OutputFolder)
            lviFolder.Checked = objAutomation.IsActive
        Next
    End Sub

    Public Sub FromListView(ByRef lvList As ListView)
        dicList = New Dictionary(Of String, cAutomation)
        For Each lviFolder As ListViewItem In lvList.Items
            Dim objAutomation As New cAutomation
            objAutomation.SourceFolder = lviFolder.Text
            objAutomation.Extensions.FromString(lviFolder.SubItems(1).Text, ",")
            objAutomation.OutputFolder = lviFolder.SubItems(2).Text
            objAutomation.IsActive = lviFolder.Checked
            If Not dicList.ContainsKey(objAutomation.SourceFolder) Then dicList.Add(objAutomation.SourceFolder, objAutomation)
        Next
    End Sub

    ''' <summary>
    ''' Each folder becomes source, extensions, output and active flag joined by "|", folders are
    ''' joined by "&gt;".
    ''' </summary>
    Public Function ToText() As String
        Dim lstFolders As New List(Of String)
        For Each objAutomation As cAutomation In dicList.Values
            lstFolders.Add(Join(New String() {objAutomation.SourceFolder, objAutomation.Extensions.ToStringValues(","), objAutomation.OutputFolder, CInt(objAutomation.IsActive)}, COLUMN_SEPARATOR))
        Next
        Return Join(lstFolders.ToArray, ROW_SEPARATOR)
    End Function

    Public Sub FromText(ByVal StringToParse As String)
        On Error GoTo L0
        dicList = New Dictionary(Of String, cAutomation)
        If fNZ(StringToParse, VariantType.Char) = "" Then Exit Sub

        For Each strItem As String In Split(StringToParse, ROW_SEPARATOR)
            Dim arrItemDetails() As String = Split(strItem, COLUMN_SEPARATOR)
            Dim objAutomation As New cAutomation
            objAutomation.SourceFolder = arrItemDetails(0)
            objAutomation.Extensions.FromString(arrItemDetails(1), ",")
            objAutomation.OutputFolder = arrItemDetails(2)
            objAutomation.IsActive = fNZ(arrItemDetails(3), vbBoolean)
            If objAutomation.SourceFolder <> "" AndAlso Not dicList.ContainsKey(objAutomation.SourceFolder) Then dicList.Add(objAutomation.SourceFolder, objAutomation)
        Next
        Exit Sub
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cAutomations.FromText")
    End Sub
End Class
