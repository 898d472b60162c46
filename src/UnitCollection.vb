Option Explicit On

''' <summary>
''' Unit Collection (for Optiwave Level Units
''' </summary>
''' <remarks>This Class is only used in Optiwave DTM</remarks>
Public Class CUnitCollection
    Private m_UnitCode As New Collection
    Private m_UnitText As New Collection

    ''' <summary>
    ''' Add an Unit to the Unit Collection
    ''' </summary>
    Public Sub addUnit(ByVal a_UnitCode As Integer, ByVal a_UnitText As String)
        ' Both collections must always be added to and cleared together, so the same index pairs a
        ' code with its text.
        m_UnitCode.Add(a_UnitCode)
        m_UnitText.Add(a_UnitText)
    End Sub

    ''' <summary>
    ''' clear all Units
    ''' </summary>
    Public Sub clearUnits()
        m_UnitCode.Clear()
        m_UnitText.Clear()
    End Sub

    ''' <summary>
    ''' Get Unit Text by Index
    ''' </summary>
    Public Function getUnitTextbyIndex(ByVal a_Index As Integer) As String
        ' Index 0 or past Count throws here, and the caller gets "".
        Try
            Return CStr(m_UnitText.Item(a_Index))
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' get Unit code by Index
    ''' </summary>
    Public Function getUnitCodebyIndex(ByVal a_Index As Integer) As Integer
        ' A bad index returns -1 rather than throwing.
        Try
            Return CInt(m_UnitCode.Item(a_Index))
        Catch ex As Exception
            Return -1
        End Try
    End Function


    ''' <summary>
    ''' RESTURNS THE UNIT TEXT OF THE LEVEL UNIT
    ''' </summary>
    ''' <param name="a_UnitCode">UNIT OF LEVEL</param>
    ''' <returns>UNIT TEXT</returns>
    Public Function getUnitTextByUnitCode(ByVal a_UnitCode As Integer) As String
        Dim i As Integer
        ' Collection indexes start at 1. The first entry with a matching code wins when codes
        ' repeat.
        For i = 1 To m_UnitCode.Count
            If CInt(m_UnitCode.Item(i)) = a_UnitCode Then
                Return CStr(m_UnitText.Item(i))
            End If
        Next
        ' A code that is not in the list, or any code when the list is empty, shows as a custom
        ' unit.
        Return "Cst."
    End Function

End Class
