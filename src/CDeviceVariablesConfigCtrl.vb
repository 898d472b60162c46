' A user control where the user sets up a trend display: how many values are visible, whether the
' legend and value marks are shown, and one colour for each measured variable. The host reads
' these settings through read-only properties, which query the child controls directly each time,
' so nothing is cached and there is nothing to keep in sync. Every change to a checkbox, the
' numeric field or any colour picker raises ConfigDataChanged. The host is expected to respond by
' re-reading the properties. SetLanguage fills in the captions and can be called again at any time
' to switch language.
Imports JALDETO.GUI
Public Class CDeviceVariablesConfigCtrl

    ''' <summary>
    ''' Lookup keys passed to the translator, one per caption set in SetLanguage. A new trend
    ''' variable needs a key here, a caption line there, a colour property and a picker handler.
    ''' </summary>
    Private Const NAME_NO_OF_VISIBLE_VALUES As String = "Trend.NoOfVisibleValues"
    Private Const NAME_SHOW_ALL As String = "Trend.ShowAll"
    Private Const NAME_SETTINGS As String = "Trend.Settings"
    Private Const NAME_LEGEND As String = "Trend.Legend"
    Private Const NAME_VALUE_MARKS As String = "Trend.ValueMarks"
    Private Const NAME_DISTANCE_LIN As String = "Trend.DistanceLin"
    Private Const NAME_DISTANCE As String = "Trend.Distance"
    Private Const NAME_LEVEL_LIN As String = "Trend.LevelLin"
    Private Const NAME_LEVEL As String = "Trend.Level"
    Private Const NAME_MASS As String = "Trend.Mass"
    Private Const NAME_REFLECTION As String = "Trend.Reflection"
    Private Const NAME_SENSOR_VALUE As String = "Trend.SensorValue"
    Private Const NAME_ULLAGE_MASS As String = "Trend.UllageMass"
    Private Const NAME_ULLAGE_VOLUME As String = "Trend.UllageVolume"
    Private Const NAME_VOLUME As String = "Trend.Volume"
    Private Const NAME_VOLUME_FLOW As String = "Trend.VolumeFlow"

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.MyInitialize()
    End Sub

    Private Sub MyInitialize()
        ' Legend starts checked. If the box was unchecked before, this assignment raises
        ' CheckedChanged and so ConfigDataChanged. Nobody can have subscribed yet inside the
        ' constructor, and RaiseEvent with no handlers does nothing.
        Me.cbx_Legend.Checked = True
    End Sub

    ''' <summary>
    ''' Each caption is overwritten with the translator's entry for its key, so repeated calls
    ''' simply replace the previous language.
    ''' </summary>
    Public Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator)
        Me.gbx_AmountOfVisibleValues.Text() = a_Translator.GetEntry(NAME_NO_OF_VISIBLE_VALUES)
        Me.cbx_ShowAll.Text() = a_Translator.GetEntry(NAME_SHOW_ALL)
        Me.gbx_Settings.Text() = a_Translator.GetEntry(NAME_SETTINGS)
        Me.cbx_Legend.Text() = a_Translator.GetEntry(NAME_LEGEND)
        Me.cbx_ValueMarks.Text() = a_Translator.GetEntry(NAME_VALUE_MARKS)
        Me.LabelDistanceLin.Text() = a_Translator.GetEntry(NAME_DISTANCE_LIN)
        Me.LabelDistance.Text() = a_Translator.GetEntry(NAME_DISTANCE)
        Me.LabelLevelLin.Text() = a_Translator.GetEntry(NAME_LEVEL_LIN)
        Me.LabelLevel.Text() = a_Translator.GetEntry(NAME_LEVEL)
        Me.LabelMass.Text() = a_Translator.GetEntry(NAME_MASS)
        Me.LabelReflection.Text() = a_Translator.GetEntry(NAME_REFLECTION)
        Me.LabelSensorValue.Text() = a_Translator.GetEntry(NAME_SENSOR_VALUE)
        Me.LabelUllageMass.Text() = a_Translator.GetEntry(NAME_ULLAGE_MASS)
        Me.LabelUllageVolume.Text() = a_Translator.GetEntry(NAME_ULLAGE_VOLUME)
        Me.LabelVolume.Text() = a_Translator.GetEntry(NAME_VOLUME)
        Me.LabelVolumeFlow.Text() = a_Translator.GetEntry(NAME_VOLUME_FLOW)
    End Sub

    ''' <summary>
    ''' Returns -1 as a sentinel for "show all" while that box is checked, whatever the numeric
    ''' field holds. For example, with the field at 50 and Show All checked, the result is -1.
    ''' Otherwise the Decimal value goes through CInt, which rounds to the nearest even integer, so
    ''' 2.5 gives 2.
    ''' </summary>
    Public ReadOnly Property NoOfVisibleValues() As Integer
        Get
            If (Me.cbx_ShowAll.Checked) Then
                Return -1
            Else
                Return CInt(Me.nud_NoOfVisibleValues.Value)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Live checkbox state, read at the moment of the call.
    ''' </summary>
    Public ReadOnly Property LegendVisible() As Boolean
        Get
            Return Me.cbx_Legend.Checked
        End Get
    End Property

    Public ReadOnly Property ValueMarksVisible() As Boolean
        Get
            Return Me.cbx_ValueMarks.Checked
        End Get
    End Property

    ''' <summary>
    ''' This and the following colour properties each return their picker's current SelectedColor,
    ''' read at call time. A ConfigDataChanged handler therefore already sees the colour that
    ''' triggered the event.
    ''' </summary>
    Public ReadOnly Property DistanceLinColor() As System.Drawing.Color
        Get
            Return Me.CColorPickerDistanceLin.SelectedColor
        End Get
    End Property

    Public ReadOnly Property DistanceColor() As System.Drawing.Color
        Get
            Return Me.CColorPickerDistance.SelectedColor
        End Get
    End Property

    Public ReadOnly Property LevelLinColor() As System.Drawing.Color
        Get
            Return Me.CColorPickerLevelLin.SelectedColor
        End Get
    End Property

    Public ReadOnly Property LevelColor() As System.Drawing.Color
        Get
            Return Me.CColorPickerLevel.SelectedColor
        End Get
    End Property

    Public ReadOnly Property MassColor() As System.Drawing.Color
        Get
            Return Me.CColorPickerMass.SelectedColor
        End Get
    End Property

    Public ReadOnly Property ReflectionColor() As System.Drawing.Color
        Get
            Return Me.CColorPickerReflection.SelectedColor
        End Get
    End Property

    Public ReadOnly Property SensorValueColor() As System.Drawing.Color
        Get
            Return Me.CColorPickerSensorValue.SelectedColor
        End Get
    End Property

    Public ReadOnly Property UllageMassColor() As System.Drawing.Color
        Get
            Return Me.CColorPickerUllageMass.SelectedColor
        End Get
    End Property

    Public ReadOnly Property UllageVolumeColor() As System.Drawing.Color
        Get
            Return Me.CColorPickerUllageVolume.SelectedColor
        End Get
    End Property

    Public ReadOnly Property VolumeColor() As System.Drawing.Color
        Get
            Return Me.CColorPickerVolume.SelectedColor
        End Get
    End Property

    Public ReadOnly Property VolumeFlowColor() As System.Drawing.Color
        Get
            Return Me.CColorPickerVolumeFlow.SelectedColor
        End Get
    End Property
    
    ''' <summary>
    ''' The signature matches the standard EventHandler shape. Sender is always this control, and
    ''' the arguments are always an empty EventArgs, so subscribers cannot tell what changed and
    ''' must re-read the properties they need.
    ''' </summary>
    Public Delegate Sub ConfigDataChangedEventHandler(ByVal sender As System.Object, ByVal e As EventArgs)
    Public Event ConfigDataChanged As ConfigDataChangedEventHandler


    ''' <summary>
    ''' A single handler serves all three checkboxes despite its name. Toggling Show All switches
    ''' NoOfVisibleValues between -1 and the numeric field's value.
    ''' </summary>
    Private Sub cbx_Legend_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbx_ValueMarks.CheckedChanged, cbx_ShowAll.CheckedChanged, cbx_Legend.CheckedChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs())
    End Sub

    ''' <summary>
    ''' This also fires while Show All is checked, even though NoOfVisibleValues stays -1, so the
    ''' event can arrive with no effective change.
    ''' </summary>
    Private Sub nud_NoOfVisibleValues_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nud_NoOfVisibleValues.ValueChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs())
    End Sub

    ''' <summary>
    ''' Each picker has its own handler, all identical, raising the event whenever that picker's
    ''' selected index changes.
    ''' </summary>
    Private Sub CColorPickerDistanceLin_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CColorPickerDistanceLin.SelectedIndexChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs())
    End Sub

    Private Sub CColorPickerDistance_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CColorPickerDistance.SelectedIndexChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs())
    End Sub

    Private Sub CColorPickerLevelLin_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CColorPickerLevelLin.SelectedIndexChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs())
    End Sub

    Private Sub CColorPickerLevel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CColorPickerLevel.SelectedIndexChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs())
    End Sub

    Private Sub CColorPickerMass_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CColorPickerMass.SelectedIndexChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs())
    End Sub

    Private Sub CColorPickerReflection_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CColorPickerReflection.SelectedIndexChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs())
    End Sub

    Private Sub CColorPickerSensorValue_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CColorPickerSensorValue.SelectedIndexChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs())
    End Sub

    Private Sub CColorPickerUllageMass_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CColorPickerUllageMass.SelectedIndexChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs())
    End Sub

    Private Sub CColorPickerUllageVolume_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CColorPickerUllageVolume.SelectedIndexChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs())
    End Sub

    Private Sub CColorPickerVolume_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CColorPickerVolume.SelectedIndexChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs())
    End Sub

    ''' <summary>
    ''' Last of the per-variable picker handlers. A new colour picker needs a matching handler like
    ''' this, or its changes will not be reported to the host.
    ''' </summary>
    Private Sub CColorPickerVolumeFlow_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CColorPickerVolumeFlow.SelectedIndexChanged
        RaiseEvent ConfigDataChanged(Me, New EventArgs())
    End Sub
End Class
