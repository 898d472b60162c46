' Stand-in for the type of JALDETO.GUI.CJaldetoAuxPrivateGUI.FunctionArguments, part of the GUI
' framework (outside code that can't be had here). The code indexes it, reads Length and Item(i),
' walks it with For Each and passes it where an IFunctionArgument() is expected.
Imports IKS.DTM.PrivateFunctions

Namespace Global.JALDETO.GUI

    ''' <summary>
    ''' The host's argument array of a control, in positional order. It wraps the very array the host
    ''' gave (no copy), so the argument objects read and written are the host's own.
    ''' </summary>
    Public Class CFunctionArgumentList
        Implements IEnumerable(Of IFunctionArgument)

        Private ReadOnly m_Arguments() As IFunctionArgument

        Public Sub New(ByVal a_Arguments() As IFunctionArgument)
            m_Arguments = a_Arguments
        End Sub

        ''' <summary>The argument at a position.</summary>
        Default Public ReadOnly Property Item(ByVal a_Index As Integer) As IFunctionArgument
            Get
                Return m_Arguments(a_Index)
            End Get
        End Property

        ''' <summary>Number of arguments.</summary>
        Public ReadOnly Property Length() As Integer
            Get
                Return m_Arguments.Length
            End Get
        End Property

        ''' <summary>The wrapped array itself, where the code expects an IFunctionArgument().</summary>
        Public Shared Widening Operator CType(ByVal a_List As CFunctionArgumentList) As IFunctionArgument()
            If a_List Is Nothing Then
                Return Nothing
            End If
            Return a_List.m_Arguments
        End Operator

        Public Function GetEnumerator() As IEnumerator(Of IFunctionArgument) Implements IEnumerable(Of IFunctionArgument).GetEnumerator
            Return DirectCast(m_Arguments, IEnumerable(Of IFunctionArgument)).GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Arguments.GetEnumerator()
        End Function

    End Class

End Namespace
