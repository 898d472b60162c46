' Device stand-in, access and protection: stands in for the transmitter's user levels, access code,
' device lock and unlock codes (the device can't be had here). The library checks no code itself;
' it writes what the user enters and reads the device's answer, so the device decides here:
' - Login: a write of UserLevelNew with UserLevelCode sets UserLevel to the new level when the code
'   equals the device's AccessCode (a value of its data, [Device] in HostData.txt); another code
'   leaves the level as it was.
' - Change of the access code: a write of AccessCodeOld, AccessCodeNew, AccessCodeConfirmation
'   takes the new code when the old one equals AccessCode and the new one equals the confirmation;
'   otherwise the write is answered with an error response (access restricted).
' - Reset of the access code (PasswordResetCode): the stand-in holds no key for it, so every
'   reset code is answered with an error response.
' - Lock: a write of LockDeviceCode sets the lock status bits of LockStatus:
'   0 unlock (no flag), 1 lock (bit 1, device locked), 2 lock permanently (bits 1 and 2),
'   3 lock all (bits 1 and 4).
' - Unlock of the extended range and of SIL: licence-like unlock codes. The stand-in holds no key
'   for them and refuses every code: their status always reads back 0 (locked), whatever its
'   start value or settings say.
' Codes are compared as numbers ("0x1A2B" and "6699" are the same code).

''' <summary>The device's user levels, access code, lock and unlock codes.</summary>
Public Class DeviceAccess
    Implements IDeviceBehaviour

#Region "Constants"

    Private Const ITEM_USER_LEVEL As String = "UserLevel"
    Private Const ITEM_USER_LEVEL_NEW As String = "UserLevelNew"
    Private Const ITEM_USER_LEVEL_CODE As String = "UserLevelCode"
    ''' <summary>The access code the device holds (its data only, no screen reads it).</summary>
    Private Const ITEM_ACCESS_CODE As String = "AccessCode"
    Private Const ITEM_ACCESS_CODE_OLD As String = "AccessCodeOld"
    Private Const ITEM_ACCESS_CODE_NEW As String = "AccessCodeNew"
    Private Const ITEM_ACCESS_CODE_CONFIRMATION As String = "AccessCodeConfirmation"
    Private Const ITEM_PASSWORD_RESET_CODE As String = "PasswordResetCode"
    Private Const ITEM_LOCK_STATUS As String = "LockStatus"
    Private Const ITEM_LOCK_DEVICE_CODE As String = "LockDeviceCode"
    Private Const ITEM_EXTENDED_RANGE_UNLOCK_STATUS As String = "ExtendedRangeUnlockStatus"
    Private Const ITEM_SIL_UNLOCK_STATUS As String = "SILUnlockStatus"

    ''' <summary>The response code of a refused write.</summary>
    Private Const RESP_ACCESS_RESTRICTED As Byte = 16

    ''' <summary>The lock status bits each lock write sets (index = the written value 0...3).</summary>
    Private Shared ReadOnly LOCK_STATUS_OF_CODE As Integer() = {0, &H1, &H1 Or &H2, &H1 Or &H8}

#End Region

    ''' <summary>The items of a refused write; each answers its next read with an error response.</summary>
    Private ReadOnly m_Refused As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly m_Lock As New Object()

    Public Sub AfterWrite(ByVal a_Device As DeviceStandIn, ByVal a_Items As String(), ByVal a_Values As String()) Implements IDeviceBehaviour.AfterWrite
        If a_Items.Contains(ITEM_USER_LEVEL_NEW, StringComparer.OrdinalIgnoreCase) AndAlso a_Items.Contains(ITEM_USER_LEVEL_CODE, StringComparer.OrdinalIgnoreCase) Then
            If SameCode(a_Device.Item(ITEM_USER_LEVEL_CODE), a_Device.Item(ITEM_ACCESS_CODE)) Then
                a_Device.Item(ITEM_USER_LEVEL) = a_Device.Item(ITEM_USER_LEVEL_NEW)
            End If
        End If

        Dim l_ChangeItems As String() = {ITEM_ACCESS_CODE_OLD, ITEM_ACCESS_CODE_NEW, ITEM_ACCESS_CODE_CONFIRMATION}
        If l_ChangeItems.All(Function(a_Item) a_Items.Contains(a_Item, StringComparer.OrdinalIgnoreCase)) Then
            If SameCode(a_Device.Item(ITEM_ACCESS_CODE_OLD), a_Device.Item(ITEM_ACCESS_CODE)) AndAlso
               SameCode(a_Device.Item(ITEM_ACCESS_CODE_NEW), a_Device.Item(ITEM_ACCESS_CODE_CONFIRMATION)) Then
                a_Device.Item(ITEM_ACCESS_CODE) = a_Device.Item(ITEM_ACCESS_CODE_NEW)
            Else
                Refuse(l_ChangeItems)
            End If
        End If

        If a_Items.Contains(ITEM_PASSWORD_RESET_CODE, StringComparer.OrdinalIgnoreCase) Then
            Refuse({ITEM_PASSWORD_RESET_CODE})
        End If

        If a_Items.Contains(ITEM_LOCK_DEVICE_CODE, StringComparer.OrdinalIgnoreCase) Then
            Dim l_Code As Long = ToCode(a_Device.Item(ITEM_LOCK_DEVICE_CODE))
            If l_Code >= 0 AndAlso l_Code < LOCK_STATUS_OF_CODE.Length Then
                a_Device.Item(ITEM_LOCK_STATUS) = LOCK_STATUS_OF_CODE(CInt(l_Code)).ToString()
            End If
        End If
    End Sub

    Public Function BeforeRead(ByVal a_Device As DeviceStandIn, ByVal a_Item As String) As Byte Implements IDeviceBehaviour.BeforeRead
        If String.Equals(a_Item, ITEM_EXTENDED_RANGE_UNLOCK_STATUS, StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(a_Item, ITEM_SIL_UNLOCK_STATUS, StringComparison.OrdinalIgnoreCase) Then
            ' No key: locked, always.
            a_Device.Item(a_Item) = "0"
        End If
        SyncLock m_Lock
            If m_Refused.Remove(a_Item) Then
                Return RESP_ACCESS_RESTRICTED
            End If
        End SyncLock
        Return 0
    End Function

    Private Sub Refuse(ByVal a_Items As String())
        SyncLock m_Lock
            For Each l_Item As String In a_Items
                m_Refused.Add(l_Item)
            Next
        End SyncLock
    End Sub

    ''' <summary>Two codes are the same number; a missing code matches nothing.</summary>
    Private Shared Function SameCode(ByVal a_Code As String, ByVal a_Other As String) As Boolean
        If String.IsNullOrWhiteSpace(a_Code) OrElse String.IsNullOrWhiteSpace(a_Other) Then
            Return False
        End If
        Return ToCode(a_Code) = ToCode(a_Other)
    End Function

    ''' <summary>A code as a number: "0x..." hexadecimal, else decimal.</summary>
    Private Shared Function ToCode(ByVal a_Text As String) As Long
        Return CLng(FunctionArgument.ToDouble(a_Text))
    End Function

End Class
