Namespace My.Resources
    ''' <summary>
    ''' The images of Resources.resx.
    ''' </summary>
    Friend Module Resources
        Friend ReadOnly ResourceManager As New Global.System.Resources.ResourceManager("SQLServerPrint2005.Resources", GetType(Resources).Assembly)

        Friend ReadOnly Property btnExport() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("btnExport"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btnOptions() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("btnOptions"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btnRefresh() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("btnRefresh"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btnRestore3() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("btnRestore3"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btnSave2() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("btnSave2"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Connect2() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("Connect2"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property disconnect() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("disconnect"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Export() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("Export"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FormTitle_Connect() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("FormTitle_Connect"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property help() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("help"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property preview() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("preview"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property preview1() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("preview1"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property print() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("print"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RedLight() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("RedLight"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property register() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("register"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SQLServerPrint2005() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("SQLServerPrint2005"), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property uncheck2() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("uncheck2"), Bitmap)
            End Get
        End Property
    End Module
End Namespace
