Namespace FlagSets

''' <summary> A set of flags that can be changed; each change raises FlagStatesChanged with the flags it altered </summary>
Public Class FlagSet
    Inherits FlagSetReader
    Implements IFlagSet

    Private ReadOnly _initialState As Boolean

    Public Sub New(count As Integer, initialState As Boolean)
        MyBase.New(count, initialState)
        _initialState = initialState
    End Sub

    Public Sub SetFlagState(index As Integer, newState As Boolean) Implements IFlagSet.SetFlagState
        UpdateFlags({index}, Function(i) newState)
    End Sub

    Public Sub SetFlagState(indices As IEnumerable(Of Integer), newState As Boolean) Implements IFlagSet.SetFlagState
        UpdateFlags(indices, Function(i) newState)
    End Sub

    Public Sub SetStateForAll(newState As Boolean) Implements IFlagSet.SetStateForAll
        UpdateFlags(Enumerable.Range(0, ItemCount), Function(i) newState)
    End Sub

    Public Sub SetTrueFlags(indices As IEnumerable(Of Integer)) Implements IFlagSet.SetTrueFlags
        Dim trueIndices As New HashSet(Of Integer)(indices)
        UpdateFlags(Enumerable.Range(0, ItemCount), AddressOf trueIndices.Contains)
    End Sub

    Public Property Length As Integer Implements IFlagSet.Length
        Get
            Return _flags.Length
        End Get
        Set(value As Integer)
            _flags.Length = value
        End Set
    End Property

    ''' <summary> Flags added by a longer Length take the state given to the constructor </summary>
    Public Sub AfterLengthChanged(oldLength As Integer) Implements IFlagSet.AfterLengthChanged
        For index = oldLength To _flags.Length - 1
            _flags(index) = _initialState
        Next
    End Sub
End Class
End Namespace
