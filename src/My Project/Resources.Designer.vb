Namespace My.Resources
    ''' <summary>
    ''' The typed access to Resources.resx.
    ''' </summary>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Twigger.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property AnonymousPro_Bold() As Byte()
            Get
                Return CType(ResourceManager.GetObject("AnonymousPro_Bold"), Byte())
            End Get
        End Property

        Friend ReadOnly Property twigger_offline() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("twigger_offline"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property twigger_online() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("twigger_online"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Save() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Save"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ontop() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ontop"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ontop_active() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ontop_active"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property move() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("move"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property close() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("close"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clear() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("clear"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property restore() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("restore"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property gear1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("gear1"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
