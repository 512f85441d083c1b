' My.Resources of the plug-in, over Resources.resx.
Namespace My.Resources
    Friend Module Resources
        Private ReadOnly oResourceManager As New Global.System.Resources.ResourceManager("J2_DashboardItems_PI.Resources", GetType(Resources).Assembly)

        ''' <summary>The plug-in's logo: a blank placeholder image.</summary>
        Friend ReadOnly Property Dashboard_J2_Software() As Global.System.Drawing.Bitmap
            Get
                Return CType(oResourceManager.GetObject("Dashboard_J2_Software"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
