' Checks device identity values passed as function arguments and, when a check fails, tells the
' user through a translated message box. CheckManufacturerID first asks
' CheckSuppressDeviceVerification whether the optional fourth argument turns checking off;
' CheckDeviceTypeID has no such switch. Both checks share one lazily created translator, which is
' set to the environment language before each message.
Imports System.Windows.Forms

<CLSCompliant(False)> _
Public Class CheckManufacturerAndDeviceID
    'Definition of index of parameter arguments for Function Manufacturer ID
    Private Const PARAM_MANUFACTURER_ID_READ As Integer = 0
    Private Const PARAM_MANUFACTURER_ID_EXPECTED As Integer = 1
    Private Const PARAM_MANUFACTURER_NAME As Integer = 2
    Private Const PARAM_SUPPRESS_DEVICE_VERIFICATION As Integer = 3

    'Definition of index of parameter arguments for Function Device Type ID
    Private Const PARAM_DEV_TYPE_ID_READ As Integer = 0
    Private Const PARAM_DEVICE_NAME As Integer = 1
    Private Const PARAM_DEV_TYPE_ID_EXPECTED As Integer = 2

    ''' <summary>
    ''' Created on the first failed check and then reused by both checks.
    ''' </summary>
    Private Shared m_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator = Nothing

    Public Shared Function CheckManufacturerID(ByVal a_args As IKS.DTM.PrivateFunctions.IFunctionArgument(), ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As Boolean
        Dim result As Boolean
        If CheckSuppressDeviceVerification(a_args) = True Then
            Return True
        End If
        'Check that expected manufacturer id is equal to the read one
        result = (a_args(PARAM_MANUFACTURER_ID_EXPECTED).IntValue = a_args(PARAM_MANUFACTURER_ID_READ).IntValue)
        If result = False Then
            If m_Translator Is Nothing Then
                m_Translator = New JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env, "DTMFunctions", False)
            End If
            m_Translator.RunTranslation(a_env.Language)
            Dim message As String = m_Translator.GetEntry("TXT_DeviceManufacturerIdCheck").Replace("[MANUFACTURER]", a_args(PARAM_MANUFACTURER_NAME).Value)
            a_env.ShowMessage(message, m_Translator.GetEntry("TXT_DeviceTypeCheck"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
            Return False
        End If
        Return True
    End Function

    Public Shared Function CheckDeviceTypeID(ByVal a_args As IKS.DTM.PrivateFunctions.IFunctionArgument(), ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As Boolean
        Dim result As Boolean = False
        'Check that before and expected device type id is equal to the read one
        For i As Integer = PARAM_DEV_TYPE_ID_EXPECTED To a_args.Length() - 1
            If a_args(i).IntValue = a_args(PARAM_DEV_TYPE_ID_READ).IntValue Then
                result = True
            End If
        Next
        If result = True Then
            Return True
        Else
            If m_Translator Is Nothing Then
                m_Translator = New JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env, "DTMFunctions", False)
            End If
            m_Translator.RunTranslation(a_env.Language)
            Dim message As String = m_Translator.GetEntry("TXT_DeviceTypeIdCheck").Replace("[DEVICE_NAME]", a_args(PARAM_DEVICE_NAME).Value)
            a_env.ShowMessage(message, m_Translator.GetEntry("TXT_DeviceTypeCheck"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
            Return False
        End If
    End Function

    Public Shared Function CheckSuppressDeviceVerification(ByVal a_args As IKS.DTM.PrivateFunctions.IFunctionArgument()) As Boolean
        ' The switch is optional: with three or fewer arguments, or a Nothing entry at index 3,
        ' verification is not suppressed.
        If a_args.Length() - 1 >= PARAM_SUPPRESS_DEVICE_VERIFICATION Then
            Dim suppressArgument As IKS.DTM.PrivateFunctions.IFunctionArgument = a_args(PARAM_SUPPRESS_DEVICE_VERIFICATION)
            If (suppressArgument) IsNot Nothing Then
                ' Any non-zero IntValue counts as true.
                If Convert.ToBoolean(suppressArgument.IntValue) Then
                    Return True
                End If
            End If
        End If
        Return False

    End Function
End Class
