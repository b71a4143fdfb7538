Partial Class frmSettingsEditor
    Inherits System.Windows.Forms.Form

    Public WithEvents OFD As System.Windows.Forms.OpenFileDialog
End Class
