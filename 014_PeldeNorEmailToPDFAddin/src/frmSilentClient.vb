''' <summary>
''' The add-in's start window: shown when Outlook has started the add-in, it starts the add-in's
''' own work (subMain: licence and folder monitoring) once Outlook's start-up is over, and shows
''' the licence state and the watermark profiles on the ribbon.
''' </summary>
Public Class frmSilentClient

    Private Sub timerStartup_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerStartup.Tick
        timerStartup.Enabled = False
        subMain()
        DEOAddinModule.CurrentInstance.SetExplorerButtonsLicenseVisibility()
        DEOAddinModule.CurrentInstance.UpdateWatermarkComboBox()
    End Sub
End Class
