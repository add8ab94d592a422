Namespace My.Resources

    ''' <summary>
    ''' The images of My/Resources.resx.
    ''' </summary>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("JungleSystemPersistence.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property _01() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("01"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
