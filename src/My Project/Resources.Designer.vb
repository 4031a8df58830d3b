Namespace My.Resources

    'Clase de recurso fuertemente tipado para buscar imágenes del proyecto.
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Parcheador_TWEWY_Final.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Credits() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Credits"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Patching() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Patching"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
