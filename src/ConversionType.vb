''' <summary>
''' Conversion a table is made for, in the order of the conversion lists. The device codes are
''' set apart from it (volume 5, mass 6, linearisation 4, volume flow 10).
''' </summary>
Public Enum ConversionType
    Volume
    Mass
    Linearization
    VolumeFlow
End Enum
