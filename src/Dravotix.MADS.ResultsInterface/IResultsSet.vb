''' <summary> A set of solutions whose response values the result views plot </summary>
Public Interface IResultsSet
    ReadOnly Property SolutionCount As Integer
    ReadOnly Property SolutionIndices As IEnumerable(Of Integer)
    ''' <summary> Nothing when the solution has no value for the response </summary>
    Function GetSolutionResponseValue(solutionIndex As Integer, response As IResponse) As Double?
    Function GetSolutionName(solutionIndex As Integer) As String
    Function GetSolutionCondensedName(solutionIndex As Integer) As String
    Function GetSolutionHoverText(solutionIndex As Integer) As String
    Function GetResultsTitle() As String

    ''' <summary> Raised when solutions were added or removed, before the update is finalized </summary>
    Event SolutionsUpdated(delta_count As Integer)
    Event SolutionsUpdateFinalized(delta_count As Integer)
End Interface

''' <summary> A response (an output value of each solution) </summary>
Public Interface IResponse
    ReadOnly Property DisplayText As String
End Interface
