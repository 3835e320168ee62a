' My.Resources of VALRANO: the pictures the wizards and the lining editor show (blank placeholders in Resources.resx)
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("VALRANO.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property TBMtunnelwiz1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TBMtunnelwiz1"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TBMtunnelwiz2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TBMtunnelwiz2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TBMsection2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TBMsection2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property hddsection() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("hddsection"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property hddside() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("hddside"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property steelplate() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("steelplate"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property shotcrete1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("shotcrete1"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property latice1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("latice1"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property latice2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("latice2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ribs1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ribs1"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ribs21() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ribs21"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property lati1() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("lati1"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property lati2() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("lati2"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
