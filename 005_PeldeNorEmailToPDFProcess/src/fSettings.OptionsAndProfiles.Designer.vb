Partial Class fSettings
    Inherits System.Windows.Forms.Form

    Private WithEvents GroupBox8 As System.Windows.Forms.GroupBox

End Class
