' Stand-in for JALDETO.GUI.CStyleGuideColors (outside GUI framework that can't be had here): the
' colours of the style guide the views share.
Namespace Global.JALDETO.GUI

    Public Class CStyleGuideColors

        ''' <summary>Headline (orientation) bars at the top and bottom of a view.</summary>
        Public Shared ReadOnly COLOR_BACK_ORIENTATION As Color = Color.FromArgb(203, 225, 241)

        ''' <summary>Background of the application area (the panels holding the inputs).</summary>
        Public Shared ReadOnly COLOR_BACK_APP_AREA As Color = Color.FromArgb(246, 246, 246)

        ''' <summary>Navigation and header labels.</summary>
        Public Shared ReadOnly COLOR_NAVIGATION As Color = Color.FromArgb(203, 225, 241)

        ''' <summary>Background of a view.</summary>
        Public Shared ReadOnly COLOR_BACKGROUND As Color = Color.White

    End Class

End Namespace
