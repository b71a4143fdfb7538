Partial Public Class frmSettingsEditor
    Inherits System.Windows.Forms.Form

End Class
