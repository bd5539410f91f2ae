Namespace GenericNumerics

''' <summary> Facilitates numeric operations while handling non-numerical values </summary>
Public Interface INullOp(Of T)

    ''' <summary> Returns TRUE if the specified value is a numerical point </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function HasValue(value As T) As Boolean

    ''' <summary> Add the right-hand point to the accumulator if it is a number. 
    ''' Returns TRUE if it was added, and FALSE if it was not a number (and was not added) </summary>
    ''' <param name="accumulator"></param>
    ''' <param name="value"></param>
    ''' <returns> TRUE if the value was added, FALSE if it was not a non-NaN number and was not added </returns>
    ''' <remarks></remarks>
    Function AddIfNotNull(ByRef accumulator As T, value As T) As Boolean

End Interface
End Namespace
