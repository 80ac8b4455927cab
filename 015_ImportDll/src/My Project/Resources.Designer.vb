Namespace My.Resources

    'Strongly typed access to the project's resources (My Project\Resources.resx).
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("ImportDll.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property clr_altro() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("clr_altro", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clr_carlson() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("clr_carlson", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clr_geomax() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("clr_geomax", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clr_hi_t() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("clr_hi_t", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clr_keytop() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("clr_keytop", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clr_kolida() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("clr_kolida", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clr_leica() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("clr_leica", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clr_navcom() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("clr_navcom", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clr_nikon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("clr_nikon", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clr_obsato() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("clr_obsato", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clr_pentax() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("clr_pentax", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clr_sokkia() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("clr_sokkia", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clr_topcon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("clr_topcon", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clr_trimble() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("clr_trimble", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clr_zeiss() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("clr_zeiss", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cube_a_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("cube_a_48", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property dorvevel_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("dorvevel_48", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property drone_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("drone_48", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property formato_in() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("formato_in", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property formato_in_out() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("formato_in_out", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property formato_out() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("formato_out", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property kolida_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("kolida_48", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property landstar_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("landstar_48", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_alpha_geo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_alpha_geo", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_bianco() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_bianco", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_carlson() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_carlson", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_chcnav() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_chcnav", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_e_survey() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_e_survey", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_foif() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_foif", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_galileo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_galileo", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_gec() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_gec", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_geomax() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_geomax", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_google_earth() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_google_earth", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_hi_targhet() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_hi_targhet", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_keytop() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_keytop", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_kolida() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_kolida", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_leica() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_leica", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_microsurvey() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_microsurvey", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_navcom() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_navcom", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_nikon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_nikon", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_obsato() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_obsato", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_pentax() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_pentax", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_ruide() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_ruide", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_sanding() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_sanding", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_sokkia() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_sokkia", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_south() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_south", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_tersus() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_tersus", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_topcon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_topcon", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_trimble() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_trimble", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_zeiss() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_zeiss", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property new_base_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("new_base_48", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property nuva_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("nuva_48", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property prof_strum() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("prof_strum", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property setup_formato() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("setup_formato", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property setup_strum() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("setup_strum", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property tpad_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("tpad_48", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property xpad_48() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("xpad_48", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property tablet() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("tablet", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property disco() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("disco", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rilievo_cube_a() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("rilievo_cube_a", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rilievo_landstar() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("rilievo_landstar", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rilievo_t_pad() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("rilievo_t_pad", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rilievo_nuwa() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("rilievo_nuwa", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rilievo_surv_pad() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("rilievo_surv_pad", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rilievo_surv_x() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("rilievo_surv_x", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rilievo_x_pad() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("rilievo_x_pad", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property folder_xpad() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("folder_xpad", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property tps1_32() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("tps1_32", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property icona_cube_a_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("icona_cube_a_16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
