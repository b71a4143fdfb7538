''' <summary>
''' The About box of the Editor edition.
''' </summary>
Public Class frmAboutEditor
    Inherits frmAboutConverter
End Class
