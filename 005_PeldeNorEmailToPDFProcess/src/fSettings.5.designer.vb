Partial Class fSettings
    Inherits System.Windows.Forms.Form

End Class
