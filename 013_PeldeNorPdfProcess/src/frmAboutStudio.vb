''' <summary>
''' The About box of the Studio edition.
''' </summary>
Public Class frmAboutStudio
    Inherits frmAboutConverter
End Class
