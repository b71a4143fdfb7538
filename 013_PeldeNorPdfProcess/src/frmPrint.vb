''' <summary>
''' The screen of this PDF tool is written with the tools' issue (013's PDF tools, actions 8 to 26).
''' Until then OpenPdfFile opens nothing, so the caller shows no screen.
''' </summary>
Public Class frmPrint
    Inherits System.Windows.Forms.Form

    Public Function OpenPdfFile(strPdfFile As String) As Boolean
        Return False
    End Function
End Class
