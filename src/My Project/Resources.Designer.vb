Namespace My.Resources

    '''<summary>A strongly-typed resource module for looking up the program's images.</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("JK_ImportVAT_WFMAG.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property IMPORTUJ() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("IMPORTUJ"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PIORUN() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PIORUN"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
