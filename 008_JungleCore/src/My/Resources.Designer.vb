Namespace My.Resources
    ''' <summary>
    ''' The art of My/Resources.resx (JUNGLEIDE_32 is a blank placeholder).
    ''' </summary>
    <HideModuleName>
    Friend Module Resources
        Friend ReadOnly Property ResourceManager As New Global.System.Resources.ResourceManager("JungleCore.Resources", GetType(Resources).Assembly)

        Friend ReadOnly Property JUNGLEIDE_32 As Bitmap
            Get
                Return CType(ResourceManager.GetObject("JUNGLEIDE_32"), Bitmap)
            End Get
        End Property
    End Module
End Namespace
