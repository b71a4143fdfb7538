''' <summary>
''' One security template: the passwords and the permissions granted with the permissions password.
''' </summary>
Public Class cSecurity
    Public TemplateName As String = ""
    Public blnOpenPassword As Boolean
    Public strOpenPassword As String = ""
    Public blnPermissionsPassword As Boolean
    Public strPermissionsPassword As String = ""
    Public blnAllowAccessibility As Boolean
    Public blnAllowAnnotation As Boolean
    Public blnAllowAssembly As Boolean
    Public blnAllowChanges As Boolean
    Public blnAllowCopy As Boolean
    Public blnAllowFormFilling As Boolean
    Public blnAllowPrinting As Boolean
    Public blnAllowQualityPrint As Boolean
End Class

''' <summary>
''' Holds security templates keyed by TemplateName and converts them to and from one settings
''' string in the same layout as cWatermarks.
''' </summary>
Public Class cSecuritys
    Inherits cTemplateList(Of cSecurity)

    Public Function ToText() As String
        Dim lstTemplates As New List(Of String)
        For Each objSecurity As cSecurity In dicList.Values
            With objSecurity
                lstTemplates.Add(Join(New String() { .TemplateName, CInt(.blnOpenPassword), .strOpenPassword, CInt(.blnPermissionsPassword), .strPermissionsPassword,
                    CInt(.blnAllowAccessibility), CInt(.blnAllowAnnotation), CInt(.blnAllowAssembly), CInt(.blnAllowChanges), CInt(.blnAllowCopy),
                    CInt(.blnAllowFormFilling), CInt(.blnAllowPrinting), CInt(.blnAllowQualityPrint)}, COLUMN_SEPARATOR))
            End With
        Next
        Return Join(lstTemplates.ToArray, ROW_SEPARATOR)
    End Function

    ''' <summary>
    ''' Replaces the whole list. A record with fewer than thirteen fields ends parsing.
    ''' </summary>
    Public Sub FromText(ByVal StringToParse As String)
        On Error GoTo L0
        dicList = New Dictionary(Of String, cSecurity)
        If fNZ(StringToParse, VariantType.Char) = "" Then Exit Sub

        For Each strItem As String In Split(StringToParse, ROW_SEPARATOR)
            Dim arrItemDetails() As String = Split(strItem, COLUMN_SEPARATOR)
            Dim objSecurity As New cSecurity
            With objSecurity
                .TemplateName = arrItemDetails(0)
                .blnOpenPassword = fNZ(arrItemDetails(1), vbBoolean)
                .strOpenPassword = arrItemDetails(2)
                .blnPermissionsPassword = fNZ(arrItemDetails(3), vbBoolean)
                .strPermissionsPassword = arrItemDetails(4)
                .blnAllowAccessibility = fNZ(arrItemDetails(5), vbBoolean)
                .blnAllowAnnotation = fNZ(arrItemDetails(6), vbBoolean)
                .blnAllowAssembly = fNZ(arrItemDetails(7), vbBoolean)
                .blnAllowChanges = fNZ(arrItemDetails(8), vbBoolean)
                .blnAllowCopy = fNZ(arrItemDetails(9), vbBoolean)
                .blnAllowFormFilling = fNZ(arrItemDetails(10), vbBoolean)
                .blnAllowPrinting = fNZ(arrItemDetails(11), vbBoolean)
                .blnAllowQualityPrint = fNZ(arrItemDetails(12), vbBoolean)
                If .TemplateName <> "" AndAlso Not dicList.ContainsKey(.TemplateName) Then dicList.Add(.TemplateName, objSecurity)
            End With
        Next
        Exit Sub
L0:
        subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cSecuritys.FromText")
    End Sub
End Class
