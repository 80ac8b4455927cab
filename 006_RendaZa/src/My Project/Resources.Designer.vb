Namespace My.Resources

    'Strongly typed access to the project's resources (My Project\Resources.resx).
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("RendaZa.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property update_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("update_48", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property componenti_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("componenti_48", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property share_nuv_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("share_nuv_48", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property chiave_piu_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("chiave_piu_48", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property registrazione() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("registrazione", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
