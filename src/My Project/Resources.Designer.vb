Namespace My.Resources
    ''' <summary>
    ''' The images of Resources.resx.
    ''' </summary>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Modulo_Sinottici.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property searchWeb() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("searchWeb"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property book_open() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("book_open"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Device() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Device"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Setup_LogoRALRAVIK() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Setup_LogoRALRAVIK"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property video() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("video"), System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
