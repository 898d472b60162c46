' Group structur: linear array of strings, like "Transmitter Setup, Input/Output, ...".
' With this class you can manage and check the access to any parameters or function.
''' <summary>
''' Holds a set of group names with all spaces removed, each stored at most once. Names are compared
''' as exact, case-sensitive strings.
''' </summary>
Public Class GroupManagement

    ''' <summary>
    ''' Microsoft.VisualBasic.Collection is indexed from 1, as the loops below assume.
    ''' </summary>
    Private m_Group As New Collection

    Public Sub New()

    End Sub

    ' Returns true if the collection contains groups, false for empty collection.
    Public Function hasGroups() As Boolean
        If (m_Group.Count > 0) Then
            hasGroups = True
        Else
            hasGroups = False
        End If
    End Function

    Public Sub clear()
        ' Removing index 1 repeatedly empties the collection whatever its size.
        While (m_Group.Count > 0)
            m_Group.Remove(1)
        End While
    End Sub

    Public Sub addAllGroups(ByVal groupString() As String)
        For i As Integer = 0 To groupString.Length - 1
            Dim strByComma() As String = groupString(i).Split(","c)
            For j As Integer = 0 To strByComma.Length - 1
                addSingleGroup((strByComma(j)))
            Next
        Next
    End Sub

    ' Every group is subtracted
    Public Sub subAllSpecifiedGroups(ByVal groupString() As String)
        For i As Integer = 0 To groupString.Length - 1
            Dim strByComma() As String = groupString(i).Split(","c)
            For j As Integer = 0 To strByComma.Length - 1
                subSingleGroup((strByComma(j)))
            Next
        Next
    End Sub

    ' Every group of the valid index is inserted without any check.
    Public Sub addValidGroupsWithoutCheck(ByVal groupString() As String, ByVal validIndex As Integer)
        Dim strByComma() As String = groupString(validIndex).Split(","c)
        For j As Integer = 0 To strByComma.Length - 1
            addSingleGroup((strByComma(j)))
        Next
    End Sub

    ' All groups from the lists, which are not in the valid list, are subtracted. No other groups are inserted.
    Public Sub subInvertedGroupsIfAvailableExist(ByVal groupString() As String, ByVal validIndex As Integer)
        ' The temporary set holds only the names of the valid entry. A name listed there is never
        ' removed, even if another entry also lists it.
        Dim tempGroupHandling As New GroupManagement
        tempGroupHandling.addValidGroupsWithoutCheck(groupString, validIndex)
        For i As Integer = 0 To groupString.Length - 1
            Dim strByComma() As String = groupString(i).Split(","c)
            For j As Integer = 0 To strByComma.Length - 1
                If (tempGroupHandling.groupIsInserted((strByComma(j))) = False) Then
                    ' Only not inserted entries are removed. All, which were inserted, stays inside.
                    subSingleGroup((strByComma(j)))
                End If
            Next
        Next
        tempGroupHandling.clear()
        tempGroupHandling = Nothing
    End Sub

    Public Function groupIsInserted(ByVal myGroup As String) As Boolean
        ' Spaces are removed so that the leading blank left by splitting "Transmitter Setup,
        ' Input/Output" on commas still matches "Input/Output".
        myGroup = myGroup.Replace(" ", "")

        For i As Integer = 1 To m_Group.Count
            If (DirectCast(m_Group(i), String) = myGroup) Then
                Return (True)
            End If
        Next

        Return (False)
    End Function

    ' A group is removed from the list, if it is present
    Public Sub subSingleGroup(ByVal groupString As String)
        groupString = groupString.Replace(" ", "")
        For i As Integer = 1 To m_Group.Count
            If (DirectCast(m_Group(i), String) = groupString) Then
                ' Exit For is required: the For bound is evaluated once, so after a removal
                ' further iterations would index past the shrunken collection. One match is enough
                ' because addSingleGroup keeps names unique.
                m_Group.Remove(i)
                Exit For
            End If
        Next
    End Sub

    Public Sub addSingleGroup(ByVal myNewGroup As String)
        myNewGroup = myNewGroup.Replace(" ", "")
        If (groupIsInserted(myNewGroup) = False) Then
            m_Group.Add(myNewGroup)
        End If
    End Sub

    Public Sub addValidGroupsWithCheck(ByVal groupString() As String, ByVal validIndex As Integer, ByRef allEverAllowedGroups As GroupManagement)
        Dim strByComma() As String = groupString(validIndex).Split(","c)
        For j As Integer = 0 To strByComma.Length - 1
            ' Names already in allEverAllowedGroups are skipped; only the other names of the valid
            ' entry are added.
            If (allEverAllowedGroups.groupIsInserted((strByComma(j))) = False) Then
                addSingleGroup((strByComma(j)))
            End If
        Next
    End Sub

End Class
