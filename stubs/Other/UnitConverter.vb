' Stand-in for JALDETO.Unit_Converter (outside code that can't be had here): the measured value a
' tank view shows, as CMeasurementTankVisualization takes it (1 level, 2 distance).
Namespace Global.JALDETO.Unit_Converter

    Public Enum eTankType
        Level = 1
        Distance = 2
    End Enum

End Namespace
