Namespace My.Resources

    ''' <summary>
    ''' The images of the explorer's toolbar and menus, read from My/Resources/Resources.resx
    ''' (logical name JungleSolutionExplorer.Resources). Each read gives a new Bitmap.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("JungleSolutionExplorer.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property DeleteFolderHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DeleteFolderHS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DeleteFolderHS1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DeleteFolderHS1"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NewDocumentHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NewDocumentHS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NewFolderHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NewFolderHS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NewFolderHS1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NewFolderHS1"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OpenFile() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("OpenFile"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OpenSelectedItemHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("OpenSelectedItemHS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Properties() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Properties"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RenameFolderHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RenameFolderHS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RightArrow() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RightArrow"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property XSDSchema_SequenceIcon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("XSDSchema_SequenceIcon"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property search_glyph() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("search_glyph"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
