Namespace FlagSets

''' <summary> Extends <see cref="IFlagSetReader" /> to include methods of updating the states of flags </summary>
Public Interface IFlagSet
    Inherits IFlagSetReader

    ''' <summary> Set the state of a flag at the given index </summary>
    ''' <param name="index">    Index of the flag to update </param>
    ''' <param name="newState"> New state </param>
    Sub SetFlagState(index As Integer, newState As Boolean)

    ''' <summary> Set all flags at the specified indices to the given state </summary>
    ''' <param name="indices">  Indices to modify </param>
    ''' <param name="newState"> New states </param>
    Sub SetFlagState(indices As IEnumerable(Of Integer), newState As Boolean)

    ''' <summary> Sets all the flag states to the given value </summary>
    ''' <param name="newState"> State to set </param>
    Sub SetStateForAll(newState As Boolean)

    ''' <summary> Set the state of the specified flags to TRUE, all others are set to FALSE </summary>
    ''' <param name="indices"> Indices to set to true </param>
    Sub SetTrueFlags(indices As IEnumerable(Of Integer))
    ''' <summary>
    ''' Setting Length alone does not fill the new flags or update the count. Keep the previous
    ''' length and pass it to AfterLengthChanged afterwards.
    ''' </summary>
    Property Length As Integer

    ''' <summary> Call after the Length property has changed in order to make sure the new portion of the array is
    ''' filled correctly, and to recalculate the count </summary>
    ''' <param name="oldLength"> Old length </param>
    Sub AfterLengthChanged(oldLength As Integer)
End Interface
End Namespace
