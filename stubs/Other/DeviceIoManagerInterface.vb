' Stand-in for the host's DeviceIoManagerInterface (outside code that can't be had here): the
' conversion type of a device variable, as the trend of the linearised distance compares it.
Namespace Global.DeviceIoManagerInterface

    Public Enum TVariableConversionType
        ''' <summary>Linearisation by the conversion table (the device's conversion type 4).</summary>
        VCT_AD_TRANS_AV_CL = 4
    End Enum

End Namespace
