Public Module mSettings

    ''' <summary>
    ''' Converts index to their respective Word ID
    ''' </summary>
    ''' <param name="intIndex">Selected Index</param>
    ''' <returns></returns>
    Public Function GetWordPaperSizeFromSelectedIndex(ByVal intIndex As Integer) As Integer
        Select Case intIndex
            Case 0
                'Letter
                Return 2
            Case 1
                'Ledger
                Return 19
            Case 2
                'Legal
                Return 4
            Case 3
                'A3
                Return 6
            Case 4
                'A4
                Return 7
            Case 5
                'A5
                Return 9
            Case 6
                'B4
                Return 10
            Case 7
                'B5
                Return 11
            Case 8
                'Note
                Return 20
            Case 9
                '11x17
                Return 1
            ' An out-of-range index, including -1 for no selection, falls back to Letter (2).
            Case Else
                'Letter
                Return 2
        End Select
    End Function

    ''' <summary>
    ''' Converts selected text to their respective Word ID
    ''' </summary>
    ''' <param name="strSelectedText">Selected Text</param>
    ''' <returns></returns>
    Public Function GetWordPaperSizeFromSelectedText(strSelectedText As String) As Integer
        ' The match is case sensitive, so "a4" falls to Letter (2). The texts must match
        ' GetSelectedTextFromPaperSize exactly.
        Select Case strSelectedText
            Case "Letter"
                Return 2
            Case "Ledger"
                Return 19
            Case "Legal"
                Return 4
            Case "A3"
                Return 6
            Case "A4"
                Return 7
            Case "A5"
                Return 9
            Case "B4"
                Return 10
            Case "B5"
                Return 11
            Case "Note"
                Return 20
            Case "11x17"
                Return 1
            Case Else
                Return 2
        End Select
    End Function

    ''' <summary>
    ''' Converts Index to their respective Word ID
    ''' </summary>
    ''' <param name="intPaperSize">Paper Size ID</param>
    ''' <returns></returns>
    Public Function GetSelectedIndexFromPaperSize(intPaperSize As Integer) As Integer
        Select Case intPaperSize
            Case 2
                'Letter
                Return 0
            Case 19
                'Ledger
                Return 1
            Case 4
                'Legal
                Return 2
            Case 6
                'A3
                Return 3
            Case 7
                'A4
                Return 4
            Case 9
                'A5
                Return 5
            Case 10
                'B4
                Return 6
            Case 11
                'B5
                Return 7
            Case 20
                'Note
                Return 8
            Case 1
                '11x17
                Return 9
            ' Unknown codes select index 0 (Letter), so a stored code outside this list is
            ' replaced by Letter once it is saved again.
            Case Else
                'Letter
                Return 0
        End Select

    End Function

    ''' <summary>
    ''' Converts Paper Size ID to their respective string
    ''' </summary>
    ''' <param name="intPaperSize">Paper Size ID</param>
    ''' <returns></returns>
    Public Function GetSelectedTextFromPaperSize(intPaperSize As Integer) As String
        Dim strSelectedText As String = ""

        Select Case intPaperSize
            Case 2
                'Letter
                strSelectedText = "Letter"
            Case 19
                'Ledger
                strSelectedText = "Ledger"
            Case 4
                'Legal
                strSelectedText = "Legal"
            Case 6
                'A3
                strSelectedText = "A3"
            Case 7
                'A4
                strSelectedText = "A4"
            Case 9
                'A5
                strSelectedText = "A5"
            Case 10
                'B4
                strSelectedText = "B4"
            Case 11
                'B5
                strSelectedText = "B5"
            Case 20
                'Note
                strSelectedText = "Note"
            Case 1
                '11x17
                strSelectedText = "11x17"
            ' Unlike the other mappings, an unknown code gives "" here rather than "Letter".
            Case Else
                strSelectedText = ""
        End Select

        Return strSelectedText
    End Function
End Module
