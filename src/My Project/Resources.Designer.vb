Namespace My.Resources

    'Clase de recursos fuertemente tipados generada a partir de Resources.resx.
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("ZenbeLor.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property boton_cuadrado_verde() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("boton_cuadrado_verde", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property boton_redondo_rojo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("boton_redondo_rojo", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Cancelar() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Cancelar", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property imprimir() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("imprimir", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property zenbelor() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("zenbelor", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
