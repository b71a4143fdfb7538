Namespace My.Resources

    ''' <summary>
    ''' The pictures of the add-in's windows (My Project\Resources.resx).
    ''' </summary>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("PeldeNor.EmailToPDFAddin.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property ExchangeFolder() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ExchangeFolder"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OpenFolder() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("OpenFolder"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property folder_delete() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("folder_delete"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
