Namespace My.Resources

    ''' <summary>
    ''' The images in Resources.resx, read through its resource manager.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("ZalvaRen.CimeraLoader.Client.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property _Error() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Error"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Information() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Information"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Warning() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Warning"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
