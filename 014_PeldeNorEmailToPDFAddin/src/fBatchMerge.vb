''' <summary>
''' The progress window shown while the selected items are read and exported for one merged PDF.
''' </summary>
Public Class fBatchMerge
End Class
