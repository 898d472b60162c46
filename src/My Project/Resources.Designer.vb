' My.Resources: typed access to the bitmaps in My Project\Resources.resx (the images in
' ..\Resources\). Each property reads its bitmap from the ResourceManager (a new Bitmap on every
' call under Mono).

Namespace My.Resources

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        ''' <summary>The ResourceManager of Resources.resx.</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("DALNOTEC.HART.DTMFunctions.PrFunc_ha45B900.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>The culture the resources are looked up for; Nothing means the current UI culture.</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property Arrow_Down() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Arrow_Down", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Arrow_Left() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Arrow_Left", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Arrow_Right() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Arrow_Right", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Arrow_Up() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Arrow_Up", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Boden() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Boden", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Extension() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Extension", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FlatSurface() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FlatSurface", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property flow_chart_left_arrow() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("flow_chart_left_arrow", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Fluessigkeit() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Fluessigkeit", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Flüssigkeit_gerührt() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Flüssigkeit_gerührt", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Flüssigkeit_wellig() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Flüssigkeit_wellig", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Horn() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Horn", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Hygienisch() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Hygienisch", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MediumSlope() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MediumSlope", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ow1400_device() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ow1400_device", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Ruehrwerk() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Ruehrwerk", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Rund() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Rund", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Sensor() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Sensor", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SimButton() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SimButton", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SteepSlope() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SteepSlope", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Stillwerk() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Stillwerk", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Stutzen() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Stutzen", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Tank() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Tank", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Tank_Maske() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Tank_Maske", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TankKonisch() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TankKonisch", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TankKonisch_Maske() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TankKonisch_Maske", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Tropfen_ohne_Flansch() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Tropfen_ohne_Flansch", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property warning_32() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("warning_32", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
