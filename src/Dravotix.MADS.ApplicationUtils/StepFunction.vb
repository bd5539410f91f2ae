Imports System.Runtime.CompilerServices
Imports Dravotix.MADS.CollectionHelpers.ListExtensions
Imports Dravotix.MADS.CollectionHelpers.ReadOnlyListExtensions
Imports Dravotix.MADS.ApplicationUtils.GenericNumerics
Imports Dravotix.MADS.ApplicationUtils.StepFunctions

''' <summary>
''' A piecewise-constant function over ordered keys. Below the first step point the value is
''' _initialValue. From each step point until the next one, the value is that point's value. Most
''' mutators drop a step whose value equals the value just before it.
''' </summary>
Public Class StepFunction(Of TKey, TValue)
    Implements IStepFunction(Of TKey, TValue)

    Protected _initialValue As TValue
    Protected ReadOnly _stepPoints As New SortedList(Of TKey, TValue)

    Public Sub New(initialValue As TValue)
        _initialValue = initialValue
    End Sub
    Public Sub New(initialValues As IReadOnlyStepFunction(Of TKey, TValue))
        _initialValue = initialValues.ValueAtMinimumDomain

        ' Assigning through the indexer, rather than Add, means a repeated key overwrites the
        ' earlier entry instead of throwing.
        For Each index As Integer In Enumerable.Range(0, initialValues.StepPoints.Count)
            _stepPoints(initialValues.StepPoints(index)) = initialValues.StepValues(index)
        Next
    End Sub

    Public Sub New(initialValue As TValue, stepPoints As IEnumerable(Of Tuple(Of TKey, TValue)))
        _initialValue = initialValue
        For Each stepPoint As Tuple(Of TKey, TValue) In stepPoints
            ' SortedList.Add throws on a duplicate key, so each step key may appear only once in
            ' stepPoints.
            _stepPoints.Add(stepPoint.Item1, stepPoint.Item2)
        Next
    End Sub

    Public Sub New(initialValue As TValue, valueRanges As IEnumerable(Of Tuple(Of TKey, TKey, TValue)))
        _initialValue = initialValue
        ' Ranges are applied in order, so where ranges overlap the later one wins.
        For Each valueRange As Tuple(Of TKey, TKey, TValue) In valueRanges
            SetValueInRange(valueRange.Item1, valueRange.Item2, valueRange.Item3)
        Next
    End Sub

    Public ReadOnly Property StepPoints As IReadOnlyList(Of TKey) Implements IReadOnlyStepFunction(Of TKey, TValue).StepPoints
        Get
            Return _stepPoints.Keys.AsReadOnlyList
        End Get
    End Property

    Public ReadOnly Property StepValues As IReadOnlyList(Of TValue) Implements IReadOnlyStepFunction(Of TKey, TValue).StepValues
        Get
            Return _StepPoints.Values.AsReadOnlyList
        End Get
    End Property

    ''' <summary>
    ''' Returns the value of the last step at or before atTime, or _initialValue if there is none.
    ''' </summary>
    Public ReadOnly Property ValueAt(atTime As TKey) As TValue Implements IReadOnlyStepFunction(Of TKey, TValue).ValueAt
        Get
            'Returns a non-negative value if time is a step point
            Dim previousPosition = _stepPoints.Keys.BinarySearch(atTime)

            If previousPosition >= 0 Then
                Return _stepPoints.Values(previousPosition)
            Else
                ' A negative search result is the complement of the insertion index, so this gives
                ' the last step below atTime. With keys {10, 20} and atTime 15, the result -2
                ' gives 1 - 1 = 0, the step at 10. With atTime 5, it gives -1, the initial value.
                previousPosition = (Not previousPosition) - 1
                If previousPosition < 0 Then
                    Return _initialValue
                Else
                    Return _stepPoints.Values(previousPosition)
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property ValueAtMinimumDomain As TValue Implements IReadOnlyStepFunction(Of TKey, TValue).ValueAtMinimumDomain
        Get
            Return _initialValue
        End Get
    End Property

    ''' <summary>
    ''' Covers the half-open range [startTime, endTime): the value in effect at endTime is kept.
    ''' Example: initial 0 with {10:5}; SetValueInRange(5, 15, 7) gives 0 with {5:7, 15:5}.
    ''' </summary>
    Public Sub SetValueInRange(startTime As TKey, endTime As TKey, valueDuringRange As TValue) Implements IStepFunction(Of TKey, TValue).SetValueInRange
        'This method implements the IStepFunction(Of TKey, TValue).SetValueInRange 
        'method. It is then a mutator that sets the value (valueDuringRange) in a 
        'range (between startTime and endTime). The results of this method permanently 
        'alter the state of the step function
        If Not (Comparer(Of TKey).Default.Compare(startTime, endTime) < 0) Then
            Throw New ArgumentException("startTime must be less than endTime")
        ElseIf startTime Is Nothing Then
            Throw New ArgumentNullException("startTime cannot be null")
        ElseIf endTime Is Nothing Then
            Throw New ArgumentNullException("endTime cannot be null")
        End If

        'Determine and record the value the step function takes after the endtime
        Dim valueAtEnd As TValue = ValueAt(endTime)

        'Make sure there is a step point for the value range and record a starting point for 
        'insertion
        Dim startStep As Integer = StartRange(startTime, valueDuringRange)

        'Remove any step points throughout the range
        Dim keyComparer = Comparer(Of TKey).Default
        ' valueAtEnd was read before StartRange and the removals change the function. StartRange
        ' returns the index of the step that holds valueDuringRange, or the last step before
        ' startTime (-1 if none), so removal begins just after it.
        Dim nextStep As Integer = startStep + 1
        While _stepPoints.Count > nextStep AndAlso keyComparer.Compare(_stepPoints.Keys(nextStep), endTime) < 0
            _stepPoints.RemoveAt(nextStep)
        End While

        'Either add another step point back to restore the reference point to 
        'a previous, or restore things to their original state if removing step points throughout 
        'the range recreated the original configuration
        Dim valueComparer = Collections.Generic.EqualityComparer(Of TValue).Default
        ' A step already at endTime holds the original later value; it becomes redundant only if
        ' that equals valueDuringRange.
        If _stepPoints.Count > nextStep AndAlso keyComparer.Compare(_stepPoints.Keys(nextStep), endTime) = 0 Then
            If valueComparer.Equals(valueAtEnd, valueDuringRange) Then
                _stepPoints.RemoveAt(nextStep)
            End If
        Else
            ' With no step at endTime, the original value must be reinstated there, unless it
            ' already matches the range value.
            If Not valueComparer.Equals(valueAtEnd, valueDuringRange) Then
                _stepPoints(endTime) = valueAtEnd
            End If
        End If

    End Sub

    ''' <summary>
    ''' After startStep no steps remain, so valueDuringRange holds for every key from startTime on.
    ''' </summary>
    Public Sub SetValueAfterTime(startTime As TKey, valueDuringRange As TValue) Implements IStepFunction(Of TKey, TValue).SetValueAfterTime
        'This method implements the IStepFunction(Of TKey, TValue).SetValueAfterTime 
        'method. It is then a mutator that sets the value (valueDuringRange) extending up 
        'to infinity. The results of this method permanently alter the state of the step function
        If startTime Is Nothing Then
            Throw New ArgumentNullException("startTime cannot be null")
        End If

        'Make sure there is a step point for the value range and record a starting point for 
        'insertion
        Dim startStep As Integer = StartRange(startTime, valueDuringRange)

        'Remove any step points after the range
        For i As Integer = _stepPoints.Count - 1 To startStep + 1 Step -1
            _stepPoints.RemoveAt(i)
        Next
    End Sub

    Public Sub SetValueBeforeTime(endTime As TKey, valueDuringRange As TValue) Implements IStepFunction(Of TKey, TValue).SetValueBeforeTime
        'This method implements the IStepFunction(Of TKey, TValue).SetValueBeforeTime 
        'method. It is then a mutator that sets the value (valueDuringRange) 
        'extending to negative infinity. The results of this method permanently alter 
        'the state of the step function
        If endTime Is Nothing Then
            Throw New ArgumentNullException("endTime cannot be null")
        End If

        'Establish an object to compare keys
        Dim keyComparer = Comparer(Of TKey).Default
        ' Tracks the value in effect at endTime as steps at or before it are removed, so that
        ' value can be reinstated at endTime. Example: initial 0 with {5:3, 12:4};
        ' SetValueBeforeTime(10, 9) gives 9 with {10:3, 12:4}.
        Dim lastStepValue As TValue = _initialValue

        'Set the initial value to the value during range
        _initialValue = valueDuringRange

        'Remove all step points prior to the range
        While _stepPoints.Count > 0 AndAlso keyComparer.Compare(_stepPoints.Keys(0), endTime) <= 0
            lastStepValue = _stepPoints.Values(0)
            _stepPoints.RemoveAt(0)
        End While

        'If our last step point was not set to the value during range, put it back in
        If Not EqualityComparer(Of TValue).Default.Equals(lastStepValue, valueDuringRange) Then
            _stepPoints(endTime) = lastStepValue
        End If
    End Sub

    ''' <summary>
    ''' Merges both functions from their last steps backward. Both cursors always point at the last
    ''' step at or before the key being written (-1 means the initial value). Example: 0 with
    ''' {10:2}, plus 1 with {5:3}, gives 1 with {5:3, 10:5}.
    ''' </summary>
    Public Sub IncreaseBy(funcToAdd As IReadOnlyStepFunction(Of TKey, TValue))
        'This method is a mutator that adds the values stored in funcToAdd. 
        'The results of this method permanently alter the state of the step function

        'Enumerate through each step function and modify each step point in-place
        Dim firstCursor As Integer = StepPoints.Count - 1
        Dim secondCursor As Integer = funcToAdd.StepPoints.Count - 1

        'As long as one of the step functions stil has steps to count, keep adding
        While firstCursor > -1 Or secondCursor > -1

            'We now implement a merge-like operation where we consider the two 
            'features and decide, based on comparison of the step points in one 
            'of the functions, what the function value is, and where to add it. 
            Dim newValue As TValue = NumericOperator.Add(If(firstCursor >= 0, StepValues(firstCursor), _initialValue), If(secondCursor >= 0, funcToAdd(funcToAdd.StepPoints(secondCursor)), funcToAdd.ValueAtMinimumDomain))
            ' True when this function's step is at or after the other's. Keys are compared with
            ' NumericOperator here, not with Comparer as elsewhere.
            Dim earlier = secondCursor = -1 OrElse (firstCursor > -1 AndAlso NumericOperator.GreaterThanOrEqual(StepPoints(firstCursor), funcToAdd.StepPoints(secondCursor)))
            Dim equal = (earlier And secondCursor > -1) AndAlso NumericOperator.Equal(StepPoints(firstCursor), funcToAdd.StepPoints(secondCursor))
            Dim newStep As TKey = If(earlier, StepPoints(firstCursor), funcToAdd.StepPoints(secondCursor))

            'Set the new step. If this is truly a new step, it is inserted.
            'Otherwise, this is updating an existing step
            _stepPoints(newStep) = newValue

            If earlier Then
                'We always move forward the main step function if the step point in that
                'function is earlier than the one we are adding,  OR if no 
                'steps from the added function remain
                firstCursor -= 1

                'We move forward both cursors if there is a step in both features
                If equal Then
                    secondCursor -= 1
                End If
            Else
                'We move forward the secondary cursor only if the step occurs
                'in both step functions or only in the inserted one and if
                'the main step function is out of steps
                secondCursor -= 1
            End If
        End While

        'Modify the initial value 
        _initialValue = NumericOperator.Add(_initialValue, funcToAdd.ValueAtMinimumDomain)

        'Now trim repeated values 
        For index As Integer = _stepPoints.Count - 1 To 1 Step -1
            'Remove steps where two proximal steps output the same values
            If NumericOperator.Equal(StepValues(index), StepValues(index - 1)) Then
                _stepPoints.RemoveAt(index)
            End If
        Next

        'Trim off the initial value if it is repeated
        If _stepPoints.Count > 0 AndAlso NumericOperator.Equal(_Steppoints.Values(0), ValueAtMinimumDomain) Then
            _stepPoints.RemoveAt(0)
        End If
    End Sub

    Public Sub DecreaseBy(funcToAdd As IReadOnlyStepFunction(Of TKey, TValue))
        'This method is a mutator that subtracts the values stored in funcToAdd. 
        'The results of this method permanently alter the state of the step function
        IncreaseBy(funcToAdd.AsNegated)
    End Sub

    Public Sub ScalarMultiply(scalar As TValue)
        'This method is a mutator that multiplies the values at the step points by scalar. 
        'The results of this method permanently alter the state of the step function
        For index As Integer = 0 To _stepPoints.Count - 1
            ' Assigning to an existing key leaves Keys unchanged, so indexing by position stays
            ' valid during the loop.
            Dim stepPoint As TKey = StepPoints(index)
            _stepPoints(stepPoint) = NumericOperator.Multiply(_stepPoints(stepPoint), scalar)
        Next
    End Sub
    ''' <summary>
    ''' Adds delta to the function from deltaTime onward.
    ''' </summary>
    Public Sub DeltaAtTime(deltaTime As TKey, delta As TValue)
        ' A zero delta changes nothing and returns early.
        If object.Equals(delta, NumericOperator(Of TValue).Zero) Then
            Exit Sub
        End If

        'If we are directly on a step point, start there and modify.
        'If we are before or after a step point, determine where and how add in a new step
        Dim position = _stepPoints.Keys.BinarySearch(deltaTime)

        'The value of the function just before deltaTime
        Dim valueBefore = _initialValue

        'The value of the function at deltaTime, or just before that time
        Dim sourceContent As TValue

        'The index of the step point just before deltaTime
        Dim oldIndex As Integer
        If position >= 0 Then
            'We are directly modifying an existing step map point
            'First we find the source and destination content, setting the initial position of the step function to update first either one later
            oldIndex = position - 1
            ' valueBefore is the value just before deltaTime; if the changed step would equal it, the
            ' step is removed.
            valueBefore = If(oldIndex >= 0, _stepPoints.Values(oldIndex), _initialValue)
            sourceContent = _stepPoints.Values(position)
        Else
            'We are adding a brand new step. The set the initial position to the position of the first point after the 
            'the new step (which is a binary search in this case) 
            oldIndex = (Not position) - 1
            valueBefore = If(oldIndex >= 0, _stepPoints.Values(oldIndex), _initialValue)

            'There is no step point here yet, so the content is the value just before the new step
            sourceContent = valueBefore
        End If

        'We now change the value at that point
        Dim destinationContent = NumericOperator.Add(sourceContent, delta)
        If object.Equals(destinationContent, valueBefore) Then
            ' After the removal, position already indexes the next step.
            _stepPoints.RemoveAt(position)
        Else
            _stepPoints(deltaTime) = destinationContent
            ' The step at deltaTime now sits at oldIndex + 1, so shifting starts one past it. With
            ' keys {5, 10, 20} and deltaTime 15, oldIndex is 1, and 15 is inserted at index 2.
            position = oldIndex + 2
        End If

        'Modify the values of all points after the one modified
        For j As Integer = position To _stepPoints.Count - 1
            ' Every later step is shifted as well, so the change persists past it.
            _stepPoints(_stepPoints.Keys(j)) = NumericOperator.Add(_stepPoints.Values(j), delta)
        Next
    End Sub

    ''' <summary>
    ''' orderedDeltas must ascend by key, because the cursor never moves back. Each delta is added
    ''' to everything at and after its key; the initial value is left as it is. Example: 0 with
    ''' {7:4} and deltas (5,+1), (10,+2) gives {5:1, 7:5, 10:7}.
    ''' </summary>
    Public Sub DeltaAtTimes(orderedDeltas As IEnumerable(Of KeyValuePair(Of TKey, TValue)))
        'This is a cumulative operation. We are roughly performing a merge-sort type algorithm on the original stream at step points  
        'and just before the command delta value.

        'This code advances the cursor 
        Dim cursor As Integer = 0

        'This code holds the original content. It can hold the original
        'content at the time of the current cursor element or one before.
        'IMPORTANT, while merging original data to adjust for impact of previous deltas,
        'we will actually be changing _stepPoints directly with cumulativeDeltaSum added to
        'that content.
        Dim originalContent As TValue = ValueAtMinimumDomain

        'Cumulative sum of the deltas.  Changed with each orderedDeltas enumeration item.
        'The cumulativeDeltaSum is the sum ONLY of deltas applied before the current native element
        Dim cumulativeDeltaSum As TValue = NumericOperator(Of TValue).Zero

        For Each delta As KeyValuePair(Of TKey, TValue) In orderedDeltas
            'Advance through our current internal steps before each delta.
            While cursor < _stepPoints.Count AndAlso NumericOperator.LessThan(_stepPoints.Keys(cursor), delta.Key)
                'In each case, advance our cursor, but first update the element 
                'with previous cumulative activity
                originalContent = NumericOperator.Add(_stepPoints.Values(cursor), cumulativeDeltaSum)
                _stepPoints(_stepPoints.Keys(cursor)) = originalContent
                cursor += 1
            End While

            'Update the cumulativeDeltaSum with our new delta value for all future elements
            cumulativeDeltaSum = NumericOperator.Add(cumulativeDeltaSum, delta.Value)

            'An existing step point at this time is adjusted later with the cumulativeDeltaSum.
            'Otherwise a new step point must be made here.
            If cursor >= _stepPoints.Count OrElse Not NumericOperator.Equal(_stepPoints.Keys(cursor), delta.Key) Then
                'Here, we MUST add a step (to record the contribution of the current delta).
                originalContent = NumericOperator.Add(originalContent, delta.Value)
                ' originalContent already includes every earlier delta, so the new step carries
                ' the full cumulative value.
                _stepPoints.Add(delta.Key, originalContent)
                cursor += 1
            End If
        Next

        'Deal with remaining steps in the original content by adjusting them by the last cumulative sum
        While cursor < _stepPoints.Count
            originalContent = NumericOperator.Add(_stepPoints.Values(cursor), cumulativeDeltaSum)
            _stepPoints(_stepPoints.Keys(cursor)) = originalContent
            cursor += 1
        End While
    End Sub

    ''' <summary>
    ''' Puts a step holding valueDuringRange at startTime when one is needed, and returns its index.
    ''' If the value just before startTime already equals valueDuringRange, no step is needed and it
    ''' returns the last step before startTime (-1 if none).
    ''' </summary>
    Private Function StartRange(startTime As TKey, valueDuringRange As TValue) As Integer
        'This utility method synthesizes endpoints into the pre-existing step function and
        'puts the function into a known state for construction of a particular range of
        'values. It ALWAYS returns a range boundary step
        'In every case, we will have one or two new entries in the stepmap and the value at that point
        'will be valueDuringRange.
        'If the insertion point is already correct (that is, either we do not extend to that 
        'point or the point conforms to what we expect), we do return at all. 
        'The functions is a mutator and will modify the contents of _stepPoints

        'Establish an object to compare values
        Dim valueComparer As EqualityComparer(Of TValue) = Collections.Generic.EqualityComparer(Of TValue).Default

        'Find the index of the key in our underlying stepmap
        Dim startPoint As Integer = _stepPoints.Keys.BinarySearch(startTime)

        ' An existing step at startTime is redundant if it equals the value just before it, so it
        ' is removed and the index is moved back one.
        If startPoint >= 0 Then
            'Case: We extend to and to a step on the feature

            'We need to find the value after the previous point
            Dim valueAfter As TValue = If(startPoint = 0, _initialValue, _stepPoints.Values(startPoint - 1))

            'If the valueBefore matches our current value, we do not need to add an 
            'extra step in the range. Otherwise, we do.
            If valueComparer.Equals(valueDuringRange, valueAfter) Then
                _stepPoints.RemoveAt(startPoint)

                'Adjust the start point back by one.
                startPoint -= 1
            Else
                'Modify the range point with new values
                _stepPoints(startTime) = valueDuringRange
            End If
        Else
            'Case: We extend to (just BEFORE) a possible range point
            'Determine the current value of the point and determine if we are going to need
            'to modify anything here
            '
            'We will change the value at the next step point if we change the current value.
            'Otherwise, no change (just extend the value to the previous point)
            startPoint = (Not startPoint) - 1

            'The current value of the function at startTime
            Dim valueAt As TValue = If(startPoint = -1, _initialValue, _stepPoints.Values(startPoint))

            'Determine if the inserted value is different from the current value. If it is,
            'then we will record it here in the step map
            If Not valueComparer.Equals(valueDuringRange, valueAt) Then
                'New values must be entered
                _stepPoints(startTime) = valueDuringRange
                ' The new step lands just after the last step below startTime.
                startPoint += 1
            End If
        End If

        Return startPoint
    End Function

End Class
