''' <summary>
''' Properties form with no code of its own in this class.
''' </summary>
Public Class frmProperties

End Class
