Namespace My.Resources

    ''' <summary>
    ''' The language resources of the email tools (My Project\LANG.resx).
    ''' </summary>
    Friend Class LANG
        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("PeldeNor.EmailToPDFHelper.LANG", GetType(LANG).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend Shared ReadOnly Property DEO() As String
            Get
                Return ResourceManager.GetString("DEO")
            End Get
        End Property
    End Class
End Namespace
