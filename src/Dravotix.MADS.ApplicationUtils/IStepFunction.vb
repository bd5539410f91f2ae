''' <summary> Interface for a function that maps values over the range of a key (usually a date) with step transitions between steady values over key ranges </summary>
''' <remarks> Suitable for interfacilities and splines </remarks>
Public Interface IStepFunction(Of TKey, TValue)
    Inherits IReadOnlyStepFunction(Of TKey, TValue)

    ''' <summary> Sets the value(s) corresponding to the given time range </summary>
    ''' <param name="startTime">         Start time </param>
    ''' <param name="endTime">           End time </param>
    ''' <param name="valueDuringRange">  Value </param>
    ''' <remarks> A single point in time should just be represented as a zero-width range. </remarks>
    Sub SetValueInRange(startTime As TKey, endTime As TKey, valueDuringRange As TValue)

    ''' <summary> Sets the value for the specified time, plus all future times </summary>
    ''' <param name="startTime">         Starting time </param>
    ''' <param name="valueDuringRange">  Value </param>
    ''' <remarks> A single point in time should just be represented as a zero-width range. </remarks>
    Sub SetValueAfterTime(startTime As TKey, valueDuringRange As TValue)

    ''' <summary> Sets the value for the specified time plus all previous times </summary>
    ''' <param name="endTime">           Ending time </param>
    ''' <param name="valueDuringRange">  Value </param>
    ''' <remarks> A single point in time should just be represented as a zero-width range. </remarks>
    Sub SetValueBeforeTime(endTime As TKey, valueDuringRange As TValue)

End Interface
