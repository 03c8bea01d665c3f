Namespace My.Resources
    ' The program's images, from My Project/Resources.resx.
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("JK_Presta2OPT.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property PA_do_16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PA_do_16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FZ_do_16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FZ_do_16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
