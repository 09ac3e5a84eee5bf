Namespace My.Resources
    ''' <summary>The program's images (blank placeholders), read from Recoding_Station.Resources.resources.</summary>
    Friend Module Resources
        Private s_resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If s_resourceMan Is Nothing Then s_resourceMan = New Global.System.Resources.ResourceManager("Recoding_Station.Resources", GetType(Resources).Assembly)
                Return s_resourceMan
            End Get
        End Property

        Friend ReadOnly Property help2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("help2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property navigate_up() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("navigate_up"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property navigate_down() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("navigate_down"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CheckSmall() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CheckSmall"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DeleteSmall() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DeleteSmall"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
