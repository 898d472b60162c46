' A settings panel that turns two controls, a segment-length combo box and a time-signal checkbox,
' into one value written to the BlockTransferSegmentLength property of a shared CPVCCommunicator.
' The constructor that takes the communicator stores it, fills the combo box with four labels and
' selects the 64-byte entry. Any later change to either control recomputes the setting through
' UpdateCommunicationStatus, which picks one of eight enum values. SetLanguage only relabels
' captions through translator keys.
Partial Public Class CPVCCommunicatorConfig

    'Length Dropdown Liste
    Private Const SEGMENT_LENGTH_16 As Integer = 0
    ''' <summary>
    ''' Each index constant equals the position of its label in NAMES_SEGEMNT_LENGTH, so the combo
    ''' box's SelectedIndex can be compared directly against these values.
    ''' </summary>
    Private Const SEGMENT_LENGTH_32 As Integer = 1
    Private Const SEGMENT_LENGTH_64 As Integer = 2
    Private Const SEGMENT_LENGTH_128 As Integer = 3

    'Name for UI
    Private NAMES_SEGEMNT_LENGTH() As String = New String() {"16 BYTE", "32 BYTE", "64 BYTE", "128 BYTE"}
    ''' <summary>
    ''' These strings are keys passed to the translator in SetLanguage, not captions shown as they
    ''' are.
    ''' </summary>
    Private Const NAME_SEGMENT_LENGTH As String = "BlockTransfer.SegmentLength"
    Private Const NAME_RECORD_SPECTREN As String = "BlockTransfer.PerformSpectren"
    Private Const NAME_READ_TIME_SIGNAL As String = "BlockTransfer.ReadTimeSignal"

    'Kommunicationsobject
    Private m_CommObj As CPVCCommunicator

    '------------------------------------------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------------------------------------------
    'Anfang: CONSTRUCTOR
    '------------------------------------------------------------------------------------------------------------------------------------

    Public Sub New()
        InitializeComponent()

    End Sub  'New

    ''' <summary>
    ''' Only this constructor links the panel to a communicator; with the parameterless one,
    ''' m_CommObj stays Nothing and the combo box is not filled here.
    ''' </summary>
    Public Sub New(ByVal a_CommunicationObject As CPVCCommunicator)
        InitializeComponent()

        ' Must run after InitializeComponent, because MyInitialize uses the designer-created combo
        ' box.
        MyInitialize(a_CommunicationObject)
    End Sub 'New

    '------------------------------------------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------------------------------------------
    'Ende: CONSTRUCTOR
    '------------------------------------------------------------------------------------------------------------------------------------


    '------------------------------------------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------------------------------------------
    'Anfang: INIT
    '------------------------------------------------------------------------------------------------------------------------------------

    Private Sub MyInitialize(ByVal a_CommunicationObject As CPVCCommunicator)
        Dim l_Loop As Integer

        ' Stored before the combo box is touched, because setting SelectedIndex below raises
        ' SelectedIndexChanged, which writes through m_CommObj.
        m_CommObj = a_CommunicationObject

        'Fill combox with all needed variables
        For l_Loop = 0 To (NAMES_SEGEMNT_LENGTH.Length - 1)
            ' Items are added in array order, so index 0 is 16 bytes and index 3 is 128 bytes,
            ' matching the constants.
            cbx_SegmentLength.Items.Add(NAMES_SEGEMNT_LENGTH(l_Loop))
        Next
        ' Selecting index 2 fires SelectedIndexChanged, so the communicator receives its first
        ' value right away, either Length64Bytes or the time-signal variant, depending on the
        ' checkbox's state at this point.
        cbx_SegmentLength.SelectedIndex = SEGMENT_LENGTH_64
    End Sub  'MyInitialize

    '------------------------------------------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------------------------------------------
    'Ende: Init
    '------------------------------------------------------------------------------------------------------------------------------------


    '------------------------------------------------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------------------------------------------------
    'Anfang: Internal functions (private and protected methods)
    '------------------------------------------------------------------------------------------------------------------------------------

    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        ' The group box caption is looked up with the segment-length key.
        gbx_BlockTransfer.Text = a_Translator.GetEntry(NAME_SEGMENT_LENGTH)
        CheckBoxReadTimeSignal.Text = a_Translator.GetEntry(NAME_READ_TIME_SIGNAL)
    End Sub 'SetLanguage

    ''' <summary>
    ''' Combines the checkbox with the combo index. For example, index 1 with the box checked gives
    ''' Length32BytesWithTimeSignalTransmission, and index 1 unchecked gives Length32Bytes. If
    ''' SelectedIndex is -1 or outside 0–3, no case matches and the property keeps its previous
    ''' value.
    ''' </summary>
    Private Sub UpdateCommunicationStatus()

        'Check if time signal is needed
        If CheckBoxReadTimeSignal.Checked = True Then
            'Switch sizes and signal transmission
            Select Case cbx_SegmentLength.SelectedIndex
                Case SEGMENT_LENGTH_16
                    m_CommObj.BlockTransferSegmentLength = CBlockTransfer.eComunicatorConfigSettings.Length16BytesWithTimeSignalTransmission
                Case SEGMENT_LENGTH_32
                    m_CommObj.BlockTransferSegmentLength = CBlockTransfer.eComunicatorConfigSettings.Length32BytesWithTimeSignalTransmission
                Case SEGMENT_LENGTH_64
                    m_CommObj.BlockTransferSegmentLength = CBlockTransfer.eComunicatorConfigSettings.Length64BytesWithTimeSignalTransmission
                Case SEGMENT_LENGTH_128
                    m_CommObj.BlockTransferSegmentLength = CBlockTransfer.eComunicatorConfigSettings.Length128BytesWithTimeSignalTransmission
            End Select
        Else
            'Switch sizes 
            Select Case cbx_SegmentLength.SelectedIndex
                ' Same index mapping as the checked branch, using the enum members without
                ' time-signal transmission.
                Case SEGMENT_LENGTH_16
                    m_CommObj.BlockTransferSegmentLength = CBlockTransfer.eComunicatorConfigSettings.Length16Bytes
                Case SEGMENT_LENGTH_32
                    m_CommObj.BlockTransferSegmentLength = CBlockTransfer.eComunicatorConfigSettings.Length32Bytes
                Case SEGMENT_LENGTH_64
                    m_CommObj.BlockTransferSegmentLength = CBlockTransfer.eComunicatorConfigSettings.Length64Bytes
                Case SEGMENT_LENGTH_128
                    m_CommObj.BlockTransferSegmentLength = CBlockTransfer.eComunicatorConfigSettings.Length128Bytes
            End Select
        End If
    End Sub 'UpdateCommunicationStatus

    Private Sub cbx_SegmentLength_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbx_SegmentLength.SelectedIndexChanged
        ' Recomputes the value, because the segment length alone does not determine it.
        UpdateCommunicationStatus()
    End Sub 'cbx_SegmentLength_SelectedIndexChanged

    ''' <summary>
    ''' Reacts to the time-signal checkbox, so switching it re-sends the value for the currently
    ''' selected length.
    ''' </summary>
    Private Sub CheckBoxReadRawValuesForSignalGraph_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxReadTimeSignal.CheckedChanged
        UpdateCommunicationStatus()
    End Sub 'CheckBoxReadRawValuesForSignalGraph_CheckedChanged
End Class 'CPVCCommunicatorConfig
