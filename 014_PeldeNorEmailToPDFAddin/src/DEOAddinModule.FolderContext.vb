' Declares a ribbon context menu field on the add-in module's partial class.
Option Explicit On
Imports Microsoft.VisualBasic
Imports AddinExpress.MSO
Imports System.Runtime.InteropServices


Partial Public Class DEOAddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region "Add-in Express automatic code"

    ''' <summary>
    ''' WithEvents lets Handles clauses in this class bind to the menu's events.
    ''' </summary>
    Private WithEvents objFolderContext As AddinExpress.MSO.ADXRibbonContextMenu

#End Region

End Class
