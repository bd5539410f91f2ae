Namespace FlagSets

''' <summary> Defines an object that wraps an immutable list of flag bits </summary>
Public Interface IFlagSetReader
    Inherits IEnumerable(Of Boolean)

    ''' <summary> Determines if the flag at a given index is currently set </summary>
    ''' <param name="index"> Index to retrieve </param>
    ''' <returns> Value of the flag at a provided index. True indicates the flag is set. </returns>
    Function GetFlagState(index As Integer) As Boolean

    ''' <summary> The same as GetFlagState, as the default property: flags(index) </summary>
    Default ReadOnly Property FlagState(index As Integer) As Boolean

    ''' <summary> Indices of the flags that are set, ascending </summary>
    ReadOnly Property FlaggedIndices As IEnumerable(Of Integer)

    ''' <summary> Provides the number of flags represented by this flag set </summary>
    Readonly Property ItemCount As Integer

    ''' <summary> Raised when one or more flag states has changed </summary>
    ''' <param name="sender">         Sender </param>
    ''' <param name="changedIndices"> Indices of flags that changed state </param>
    Event FlagStatesChanged(sender As IFlagSetReader, changedIndices As IEnumerable(Of Integer))
End Interface
End Namespace
