Namespace My.Resources

    ''' <summary>
    ''' The resources of My Project/Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("braviNex.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' The picture of the Access button (a blank placeholder).
        ''' </summary>
        Friend ReadOnly Property MSACCESS_0() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MSACCESS_0"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
