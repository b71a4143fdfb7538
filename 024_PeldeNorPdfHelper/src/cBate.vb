''' <summary>
''' One Bates numbering template. intFontColor holds an enColors value.
''' </summary>
Public Class cBate
    Public BatesTemplateName As String = ""
    Public FontName As String = "Helvetica"
    Public intFontColor As Integer = enColors.BLACK
    Public batesDigits As Integer = 4
    Public batesFontSize As Double = 10
    Public batesPlacement As enBatesPlacement = enBatesPlacement.TopLeft
    Public batesPrefix As String = ""
    Public batesStartAt As Integer = 1
    Public batesSuffix As String = ""
End Class

''' <summary>
''' Holds Bates templates keyed by BatesTemplateName and converts them to and from one settings
''' string in the same layout as cWatermarks.
''' </summary>
Public Class cBates
    Inherits cTemplateList(Of cBate)

    Public Function ToText() As String
        Dim lstTemplates As New List(Of String)
        For Each objBate As cBate In dicList.Values
            With objBate
                lstTemplates.Add(Join(New String() { .BatesTemplateName, .FontName, .intFontColor, .batesDigits, .batesFontSize,
                    CInt(.batesPlacement), .batesPrefix, .batesStartAt, .batesSuffix}, COLUMN_SEPARATOR))
            End With
        Next
        Return Join(lstTemplates.ToArray, ROW_SEPARATOR)
    End Function

    ''' <summary>
    ''' Replaces the whole list. A record with fewer than nine fields ends parsing.
    ''' </summary>
    Public Sub FromText(ByVal StringToParse As String)
        On Error GoTo L0
        dicList = New Dictionary(Of String, cBate)
        If fNZ(StringToParse, VariantType.Char) = "" Then Exit Sub

        For Each strItem As String In Split(StringToParse, ROW_SEPARATOR)
            Dim arrItemDetails() As String = Split(strItem, COLUMN_SEPARATOR)
            Dim objBate As New cBate
            With objBate
                .BatesTemplateName = arrItemDetails(0)
                .FontName = arrItemDetails(1)
                .intFontColor = fNZ(arrItemDetails(2), vbInteger)
                .batesDigits = fNZ(arrItemDetails(3), vbInteger)
                .batesFontSize = fNZ(arrItemDetails(4), vbDouble)
                .batesPlacement = fNZ(arrItemDetails(5), vbInteger)
                .batesPrefix = arrItemDetails(6)
                .batesStartAt = fNZ(arrItemDetails(7), vbInteger)
                .batesSuffix = arrItemDetails(8)
                If .BatesTemplateName <> "" AndAlso Not dicList.ContainsKey(.BatesTemplateName) Then dicList.Add(.BatesTemplateName, objBate)
            End With
        Next
        Exit Sub
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cBates.FromText")
    End Sub
End Class
