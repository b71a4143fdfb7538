' Keeps watermark templates keyed by name, converts them to and from one delimited string, and
' fills list controls with the names. ToText writes eleven fields for each template separated by
' '|' and joins templates with '>'. FromText reads that same field order back, so the two methods
' must change together. FromText replaces the whole dictionary, and the list methods show whatever
' it then holds.
Imports System.Windows.Forms

Public Class cWatermarks
    ''' <summary>
    ''' The key is TemplateName, and FromText keeps the first entry when a name repeats.
    ''' </summary>
    Public dicList As New Dictionary(Of String, cWatermark)

    ''' <summary>
    ''' Returns an empty string when the dictionary is empty or holds only Nothing values.
    ''' </summary>
    Public Function ToText() As String
10:
20:     Dim strData As String = ""
30:     Dim strFinal As String = ""
        Dim objUI As cWatermark
40:     On Error GoTo L0

50:     If dicList.Count > 0 Then
60:         For Each objUI In dicList.Values
70:             If objUI IsNot Nothing Then
80:                 With objUI
90:                     strData = .TemplateName & "|"
                        ' This field order matches the parse order in FromText; for example, a
                        ' template named A with type 1 begins 'A|1|'.
                        strData = strData & CStr(.WatermarkType) & "|"
100:                    strData = strData & .WatermarkImagePath & "|"
110:                    strData = strData & String.Join(vbNewLine, .watermarkText) & "|"
120:                    strData = strData & .FontName & "|"
130:                    strData = strData & CInt(.blnBold) & "|"
                        ' CInt of True gives -1 and CInt of False gives 0.
                        strData = strData & CInt(.blnItalics) & "|"
                        strData = strData & .watermarkFontSize & "|"
                        strData = strData & CStr(.intFontColor) & "|"
                        strData = strData & CStr(.watermarkRotation) & "|"
                        strData = strData & CStr(.watermarkFontOpacity)
140:                End With

                    ' The '>' separator goes only between templates, never before the first.
                    If strFinal <> "" Then
150:                    strFinal = strFinal & ">" & strData
160:                Else
170:                    strFinal = strData
180:                End If
190:            End If
200:        Next
210:    End If

230:    objUI = Nothing

220:    Return strFinal
L0:
2100:   subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cWatermarks.ToText")

    End Function

    ''' <summary>
    ''' Every record needs all eleven fields; a shorter record raises an index error, which jumps to
    ''' L0 and stops parsing.
    ''' </summary>
    Public Sub FromText(ByVal StringToParse As String)
10:     Dim arr As Object
20:     Dim arrItem As Object
30:     Dim arrItemDetails As Object
40:     On Error GoTo L0
50:     Dim obj_cWatermark As cWatermark
60:     dicList = New Dictionary(Of String, cWatermark)

70:     If fNZ(StringToParse, VariantType.Char) = "" Then
            ' The dictionary has already been cleared, so empty input leaves no templates.
            Exit Sub

        End If

80:     arr = Split(StringToParse, ">")

90:     For Each arrItem In arr
100:        arrItemDetails = Split(CStr(arrItem), "|")

110:        obj_cWatermark = New cWatermark
120:        With obj_cWatermark
                .TemplateName = fNZ(arrItemDetails(0), vbString)
                .WatermarkType = fNZ(arrItemDetails(1), vbInteger)
                .WatermarkImagePath = fNZ(arrItemDetails(2), vbString)
                ' The text lines that ToText joined with vbNewLine are split back into the array
                ' here.
                .watermarkText = Split(fNZ(arrItemDetails(3), vbString), vbNewLine)
                .FontName = fNZ(arrItemDetails(4), vbString)
                .blnBold = fNZ(arrItemDetails(5), vbBoolean)
                .blnItalics = fNZ(arrItemDetails(6), vbBoolean)
                .watermarkFontSize = fNZ(arrItemDetails(7), vbDouble)
                .intFontColor = fNZ(arrItemDetails(8), vbInteger)
                .watermarkRotation = fNZ(arrItemDetails(9), vbDouble)
                .watermarkFontOpacity = fNZ(arrItemDetails(10), vbDouble)

                ' Records with an empty name are dropped, and a repeated name keeps the earlier
                ' template.
                If .TemplateName <> "" Then
                    If dicList.ContainsKey(.TemplateName) = False Then
                        dicList.Add(.TemplateName, obj_cWatermark)

                    End If
                End If
180:        End With
210:    Next

220:    obj_cWatermark = Nothing

260:    Exit Sub
L0:
270:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cWatermarks.FromText")

    End Sub

    ''' <summary>
    ''' The blank entry is added last, after all template names, unless blnEmptyValue is False.
    ''' </summary>
    Public Sub ToComboBox(ByRef cboList As ComboBox, Optional blnEmptyValue As Boolean = True)
10:     On Error GoTo L0

20:     Dim objUI As cWatermark
30:     cboList.Items.Clear()

40:     If dicList.Count > 0 Then
50:         For Each objUI In dicList.Values
60:             cboList.Items.Add(objUI.TemplateName)
70:         Next
80:     End If

90:     If blnEmptyValue Then
100:        cboList.Items.Add("")

110:    End If

120:    Exit Sub
L0:
130:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cWatermarks.FromString")
    End Sub

    ''' <summary>
    ''' Works like ToComboBox but fills a ListBox and adds no blank entry.
    ''' </summary>
    Public Sub ToListBox(ByRef cboList As ListBox)
10:     On Error GoTo L0

20:     Dim objUI As cWatermark
30:     cboList.Items.Clear()

40:     If dicList.Count > 0 Then
50:         For Each objUI In dicList.Values
60:             cboList.Items.Add(objUI.TemplateName)
70:         Next
80:     End If

120:    Exit Sub
L0:
130:    subGlobalErrorHandler(Err.Description, Err.Number, Erl, "cWatermarks.ToListBox")
    End Sub

End Class
