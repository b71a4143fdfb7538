Namespace My.Resources

    ''' <summary>
    ''' The images of My Project\Resource1.resx.
    ''' </summary>
    Friend Class Resource1
        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("PeldeNor.OcrToPdf.Resource1", GetType(Resource1).Assembly)
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' The image of a file type whose icon the system doesn't give.
        ''' </summary>
        Friend Shared ReadOnly Property blank() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("blank"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Class
End Namespace
