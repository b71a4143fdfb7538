''' <summary>Helpers of the updater: its message box and the slug used for folder names.</summary>
Module Util
    Enum MessageType
        [Error]
    End Enum

    ''' <summary>Shows the message in a box over owner; the text also goes to the error output.</summary>
    Sub ShowMessage(type As MessageType, text As String, caption As String, owner As IWin32Window)
        Console.Error.WriteLine(text)
        MessageBox.Show(owner, text, caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>text in lower case, each run of other characters than a-z and 0-9 made one separator, cut to maxLength.</summary>
    Function CreateSlug(text As String, separator As String, maxLength As Integer) As String
        Dim slug As String = System.Text.RegularExpressions.Regex.Replace(text.ToLowerInvariant(), "[^a-z0-9]+", separator).Trim(separator.ToCharArray())
        Return If(slug.Length > maxLength, slug.Substring(0, maxLength), slug)
    End Function
End Module
