Namespace My.Resources

    ''' <summary>
    ''' The project's resources (My Project\Resources.resx): the menu icons.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("PeldeNor.PdfEditorPlugin.ShellExtContextMenuHandler.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property
    End Module
End Namespace
