' Stand-in for JALDETO.GUI.ManufacturerInfo, the GUI framework's manufacturer style values (outside
' code that can't be had here).

Namespace Global.JALDETO.GUI

    ''' <summary>Colours of the manufacturer's identification area.</summary>
    Public Class ManufacturerInfo

        ''' <summary>Background of the area that identifies the manufacturer on a function page.</summary>
        Public Shared ReadOnly IdentificationAreaBackColor As Color = Color.FromArgb(230, 236, 242)

    End Class

End Namespace
