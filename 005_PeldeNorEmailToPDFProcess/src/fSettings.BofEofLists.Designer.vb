Partial Class fSettings
    Inherits System.Windows.Forms.Form

    Public WithEvents lbEOF As System.Windows.Forms.ListView
    Public WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Public WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Public WithEvents lbBOF As System.Windows.Forms.ListView
    Public WithEvents colFileName As System.Windows.Forms.ColumnHeader
    Public WithEvents colFolder As System.Windows.Forms.ColumnHeader
End Class
