Public Module mCommonCodes
    ''' <summary>
    ''' Returns a default only when varValue is DBNull: "" for string and char (the default type), 0
    ''' for numeric types, an unset Date, False for boolean. Non-null numeric values come back
    ''' unconverted and non-numeric ones as 0. Any other type gives Nothing.
    ''' </summary>
    Public Function fNZ(varValue As Object, Optional intDataType As VariantType = VariantType.Char)
10:     On Error GoTo L0

        '• Variables
        Dim varReturnValue

        ' Never assigned, so a null date returns the default Date value.
        Dim dteDefaultValue As Date
        'INTRO: Return the same SPECIFIED datatype if value is Null or ZLS
        'otherwise, return the original value

20:     Select Case intDataType
            Case VariantType.String, VariantType.Char
30:             If IsDBNull(varValue) Then
40:                 varReturnValue = ""
50:             Else
60:                 varReturnValue = CStr(varValue)
70:             End If

80:         Case VariantType.Short, VariantType.Integer, VariantType.Double, VariantType.Byte, VariantType.Long,
                 VariantType.Currency, VariantType.Decimal
                'if nz missing, then just assume its ZERO
90:             If IsDBNull(varValue) Then
100:                varReturnValue = 0
110:            Else
120:                If IsNumeric(varValue) = False Then varValue = 0
150:                varReturnValue = varValue
160:            End If

170:        Case VariantType.Date
180:            'INTRO: Return a specified default value for date to prevent Y2k reporting problems
190:            If IsDBNull(varValue) Then
200:                varReturnValue = dteDefaultValue
210:            Else

220:                If IsDate(varValue) Then
230:                    varReturnValue = CType(varValue, Date)
240:                Else
                        ' Values that IsDate rejects are left to GetCulturedDate to parse.
                        varReturnValue = GetCulturedDate(varValue)
260:                End If

270:            End If

280:        Case VariantType.Boolean
                'INTRO: Return a specified default value if used against any non null non boolean variable
                'otherwise, return the original value
290:            If IsDBNull(varValue) Then
300:                varReturnValue = False
310:            Else
320:                On Error Resume Next
330:                varReturnValue = CType(varValue, Boolean)
340:                If Err.Number <> 0 Then
350:                    Call Err.Clear()
360:                    varReturnValue = False
370:                End If
380:            End If

390:    End Select

400:    fNZ = varReturnValue
        '1. Exit point procedure

        Exit Function
' After reporting, the function returns Nothing.
L0:
410:    Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "DB.NullSafeValue")

    End Function
End Module
