''' <summary> Read access to a step function: its step points, the value from each, and the value before the first. </summary>
Public Interface IReadOnlyStepFunction(Of TKey, TValue)

    ''' <summary> Keys where the value changes, ascending </summary>
    ReadOnly Property StepPoints As IReadOnlyList(Of TKey)

    ''' <summary> Value from each step point on, in the order of StepPoints </summary>
    ReadOnly Property StepValues As IReadOnlyList(Of TValue)

    ''' <summary> Value in effect at atTime </summary>
    Default ReadOnly Property ValueAt(atTime As TKey) As TValue

    ''' <summary> Value before the first step point </summary>
    ReadOnly Property ValueAtMinimumDomain As TValue

End Interface
