Option Strict On
Option Explicit On

Imports JALDETO.GUI


''' <summary>
''' Decides whether the SIL lock blocks an edit, and whether a device model supports the lock.
''' </summary>
Public Class CSIL_Protection

#Region "Private Consts and Enums"
    Private Const SIL_MODE_ON As Integer = 1
    Private Const SIL_MODE_OFF As Integer = 0

    Private Const INDEX_SIL_IN_VNUMBER As Integer = 8
    Private Const MESSAGE_SIL_TEXT_INDEX As String = "MSG_SILLock"
    Private Const CAPTION_SIL_TEXT_INDEX As String = "CAP_SILLock"
    '''ModelNameCode of optiwave (index 8 of vNumber) which supports SIL ( 1,3,5,7,D,E,F,M,N,P)
    Private Shared SIL_FLAGS() As String = {"1", "3", "5", "7", "D", "E", "F", "M", "N", "P"}
#End Region

    ''' <summary>
    ''' Member order fixes the integers compared with a_args(0). OW_1400 is 6, so inserting or
    ''' reordering members changes which device skips the model code check.
    ''' </summary>
    Private Enum EDeviceType
        OW_7400
        OW_7500
        OW_6400
        OW_6500
        OW_3500
        OW_5400
        OW_1400

    End Enum

    ''' <summary>
    ''' Check if SIL-Lock is active. If it is active a message will shown and function returns false
    ''' </summary>
    ''' <param name="a_args"></param>
    ''' <param name="a_env"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Check_SIL_Protection(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As Boolean
        Dim objTranslator As New CJaldetoPrivateGUITranslator(a_env, "DTMFunctions", False)
        objTranslator.RunTranslation(a_env.Language)

        ' Only an offline action with argument 0 equal to SIL_MODE_ON is refused. Online actions
        ' and any other value pass and return True.
        If a_env.CurrentAction = IKS.DTM.PrivateFunctions.TCurrentAction.Offline AndAlso a_args(0).IntValue = SIL_MODE_ON Then
            a_env.ShowMessage(objTranslator.GetEntry(MESSAGE_SIL_TEXT_INDEX), objTranslator.GetEntry(CAPTION_SIL_TEXT_INDEX), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Returns True if DeviceSupports SIL
    ''' </summary>
    ''' <param name="a_args"></param>
    ''' <param name="a_env"></param>
    ''' <returns>returns always True</returns>
    ''' <remarks>Second Arguemnts has to be a String with ModelNameCode (Vnumber), third Element of (a_args) is Boolean which is False if SIL is not supported</remarks>
    Public Shared Function Check_SIL_Capability(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As Boolean
        Dim strModelCodeName As String = String.Empty
        If a_args(0).IntValue = EDeviceType.OW_1400 Then
            a_args(2).IntValue = 0
            Return True
        End If

        Dim strViewname As String = a_args(1).Value

        ' Index 8 is the ninth character, so a code of eight characters or fewer leaves a_args(2)
        ' as the caller set it.
        If strViewname.Length > INDEX_SIL_IN_VNUMBER Then
            Try
                strModelCodeName = strViewname.Substring(INDEX_SIL_IN_VNUMBER, 1)
            Catch ex As Exception
                'continue since theis is not critical
            End Try

            ' The comparison is exact and case sensitive: a ninth character "D" reports 1, but "d"
            ' reports 0.
            If Array.IndexOf(SIL_FLAGS, strModelCodeName) >= 0 Then
                'device does SUPPORT SIL
                a_args(2).IntValue = 1
            Else
                'device DOES NOT SUPPORT SIL
                a_args(2).IntValue = 0
            End If
        End If

        ' Always True; the capability result travels only in a_args(2).
        Return True
    End Function

End Class
