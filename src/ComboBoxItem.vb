''' <summary>
''' Objects of this class may be used in combobox to encapsulate the ComboBoxItemEventArgs for combobox settings.
''' </summary>
Public Class ComboBoxItem

#Region "Declarations"

    ''' <summary>
    ''' The ComboBoxItemEventArgs.
    ''' </summary>
    ''' <remarks></remarks>
    Public arg As Object


    ''' <summary>
    ''' The item's text.
    ''' </summary>
    ''' <remarks></remarks>
    Public text As String


    ''' <summary>
    ''' The item's value.
    ''' </summary>
    ''' <remarks></remarks>
    Public value As Integer

#End Region

#Region "Methods"

    ''' <summary>
    ''' Until this is called, text is Nothing and the item shows no label.
    ''' </summary>
    Public Sub Initialize(ByVal arg As Object, ByVal value As Integer, ByVal text As String)
        Me.arg = arg
        Me.text = text
        Me.value = value
    End Sub

    ''' <summary>
    ''' The ComboBox uses ToString to display the item, so the label is text, not value.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.text
    End Function

#End Region

End Class
