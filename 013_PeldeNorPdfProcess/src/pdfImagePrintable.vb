' An empty PrintDocument subclass that adds no members of its own.
Imports System.Drawing.Printing

Class pdfImagePrintable
    Inherits PrintDocument

End Class
