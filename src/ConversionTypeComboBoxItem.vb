''' <summary>
''' Combo box entry that carries a ConversionType. value and conversionType hold the same type,
''' and arg repeats the display text.
''' </summary>
Public Class ConversionTypeComboBoxItem
    Inherits ComboBoxItem

    ''' <summary>
    ''' Conversion type of this object
    ''' </summary>
    ''' <remarks></remarks>
    Public conversionType As ConversionType

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="cvType">conversion type of this object</param>
    ''' <param name="txt">text which is displayed in the combobox</param>
    ''' <remarks></remarks>
    Sub New(ByVal cvType As ConversionType, ByVal txt As String)
        value = cvType
        text = txt
        arg = txt
        conversionType = cvType
    End Sub
End Class
