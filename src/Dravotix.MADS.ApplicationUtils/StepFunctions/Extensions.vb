' Extends read-only step functions in three ways: lazy views that negate the values, shift the
' keys or clip the domain; searches and integrals that match a need schedule against an
' availability schedule; and converters to Double values or to a per-key series. The view classes
' keep a reference to their parent and read through to it on each access, so later changes to the
' parent show through the view. The offset searches copy availability into a fresh StepFunction
' for each candidate shift, subtract the need shifted with WithOffset, and accept the shift once
' no resulting step value is below zero. Arithmetic on generic keys and values goes through
' NumericOperator, and both searches return Integer.MaxValue when no shift works.
Imports System.Runtime.CompilerServices
Imports Dravotix.MADS.CollectionHelpers.EnumerableExtensions
Imports Dravotix.MADS.CollectionHelpers.ReadOnlyListExtensions
Imports Dravotix.MADS.ApplicationUtils.GenericNumerics
Imports Dravotix.MADS.CollectionHelpers
Imports Dravotix.MADS.ApplicationUtils.StepFunctions

Namespace StepFunctions

Public Module Extensions

#Region "View extensions"

    ''' <summary>
    ''' Wraps the parent without copying it, so every value read from the result is the negation of
    ''' the parent's current value.
    ''' </summary>
    <Extension>
    Public Function AsNegated(Of TKey, TValue)(
                                    parent As IReadOnlyStepFunction(Of TKey, TValue)
                                    ) As IReadOnlyStepFunction(Of TKey, TValue)
        Return New Negator(Of TKey, TValue)(parent)
    End Function

    ''' <summary>
    ''' Moves the function later by a positive offset and earlier by a negative one; the values
    ''' themselves are unchanged.
    ''' </summary>
    <Extension>
    Public Function WithOffset(Of Tkey, TValue)(
                            parent As IReadOnlyStepFunction(Of Tkey, TValue),
                            offset As Tkey) As IReadOnlyStepFunction(Of Tkey, TValue)
        ' A zero shift would give a view identical to the parent, so the parent itself is returned
        ' and no wrapper is added.
        If Equals(offset, NumericOperator(Of Tkey).Zero) Then Return parent

        Return New Offsetter(Of Tkey, TValue)(parent, offset)
    End Function

    ''' <summary>
    ''' The result reads as the parent inside the half-open range [startTime, endTime) and as the
    ''' default TValue (zero for numeric types) everywhere else.
    ''' </summary>
    <Extension>
    Public Function WithDomainLimits(Of TKey, TValue)(
                                parent As IReadOnlyStepFunction(Of TKey, TValue),
                                startTime As TKey,
                                endTime As TKey
                                ) As IReadOnlyStepFunction(Of TKey, TValue)
        Return New DomainLimiter(Of TKey, TValue)(parent, startTime, endTime)
    End Function

    ''' <summary>
    ''' Step positions stay the same; every value, including the value before the first step, is
    ''' passed through NumericOperator.Negate.
    ''' </summary>
    Private Class Negator(Of TKey, TValue)
        Implements IReadOnlyStepFunction(Of TKey, TValue)
        Public Sub New(parent As IReadOnlyStepFunction(Of TKey, TValue))
            _parent = parent
        End Sub
        Private _parent As IReadOnlyStepFunction(Of TKey, TValue)

        Public ReadOnly Property StepPoints As IReadOnlyList(Of TKey) Implements IReadOnlyStepFunction(Of TKey, TValue).StepPoints
            Get
                Return _parent.StepPoints
            End Get
        End Property

        ''' <summary>
        ''' The projection is built anew on each read, so it follows the parent's current values.
        ''' </summary>
        Public ReadOnly Property StepValues As IReadOnlyList(Of TValue) Implements IReadOnlyStepFunction(Of TKey, TValue).StepValues
            Get
                Return _parent.StepValues.Select(Function(i) NumericOperator.Negate(i))
            End Get
        End Property

        Public ReadOnly Property ValueAt(atTime As TKey) As TValue Implements IReadOnlyStepFunction(Of TKey, TValue).ValueAt
            Get
                Return NumericOperator.Negate(_parent.ValueAt(atTime))
            End Get
        End Property

        Public ReadOnly Property ValueAtMinimumDomain As TValue Implements IReadOnlyStepFunction(Of TKey, TValue).ValueAtMinimumDomain
            Get
                Return NumericOperator.Negate(_parent.ValueAtMinimumDomain)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' For offset 5, a parent step at 10 shows up at 15, and ValueAt(15) reads the parent at 10.
    ''' </summary>
    Private Class Offsetter(Of Tkey, TValue)
        Implements IReadOnlyStepFunction(Of Tkey, TValue)
        Public Sub New(parent As IReadOnlyStepFunction(Of Tkey, TValue), offset As Tkey)
            _parent = parent
            _offset = offset
        End Sub

        Private _parent As IReadOnlyStepFunction(Of Tkey, TValue)
        Private _offset As Tkey

        Public ReadOnly Property StepPoints As IReadOnlyList(Of Tkey) Implements IReadOnlyStepFunction(Of Tkey, TValue).StepPoints
            Get
                Return _parent.StepPoints.Select(Function(i) NumericOperator.Add(i, _offset))
            End Get
        End Property

        Public ReadOnly Property StepValues As IReadOnlyList(Of TValue) Implements IReadOnlyStepFunction(Of Tkey, TValue).StepValues
            Get
                Return _parent.StepValues
            End Get
        End Property

        ''' <summary>
        ''' Moving the query key back by the offset is the inverse of moving the step points
        ''' forward, which keeps ValueAt consistent with StepPoints.
        ''' </summary>
        Public ReadOnly Property ValueAt(atTime As Tkey) As TValue Implements IReadOnlyStepFunction(Of Tkey, TValue).ValueAt
            Get
                Return _parent.ValueAt(NumericOperator.Subtract(atTime, _offset))
            End Get
        End Property

        ''' <summary>
        ''' A shift changes where steps happen but not the value held before the first of them.
        ''' </summary>
        Public ReadOnly Property ValueAtMinimumDomain As TValue Implements IReadOnlyStepFunction(Of Tkey, TValue).ValueAtMinimumDomain
            Get
                Return _parent.ValueAtMinimumDomain
            End Get
        End Property
    End Class

    ''' <summary>
    ''' For a parent that is 3 from 0, 5 from 10 and 0 from 20, clipped to [5,15), StepPoints gives
    ''' [5,10,15] and StepValues gives [3,5,default].
    ''' </summary>
    Private Class DomainLimiter(Of TKey, TValue)
        Implements IReadOnlyStepFunction(Of TKey, TValue)
        Public Sub New(parent As IReadOnlyStepFunction(Of TKey, TValue), startTime As TKey, endTime As TKey)
            _parent = parent
            _start = startTime
            _end = endTime
        End Sub
        Private _parent As IReadOnlyStepFunction(Of TKey, TValue)
        Private _start As TKey
        Private _end As TKey

        ''' <summary>
        ''' The list is rebuilt from the parent on every read.
        ''' </summary>
        Public ReadOnly Property StepPoints As IReadOnlyList(Of TKey) Implements IReadOnlyStepFunction(Of TKey, TValue).StepPoints
            Get
                Dim comparer = Collections.Generic.Comparer(Of TKey).Default
                Dim valueComparer = EqualityComparer(Of TValue).Default

                Dim newSteps As New List(Of TKey)

                ' Start becomes a step only when the parent is non-default there; otherwise the
                ' clipped function keeps the default until the first interior step.
                If Not valueComparer.Equals(_parent.ValueAt(_start), Nothing) Then
                    newSteps.Add(_start)
                End If
                ' The bounds are exclusive here because start is handled above and end is handled
                ' below.
                newSteps.AddRange(_parent.StepPoints.Where(Function(p) comparer.Compare(p, _start) > 0 AndAlso
                                                               comparer.Compare(p, _end) < 0))
                ' When the value at the last kept step is non-default, a closing step at end is
                ' added so the function falls back to the default there. With no steps kept, the
                ' result is empty and the view is the default everywhere.
                If newSteps.Count > 0 Then
                    If Not valueComparer.Equals(_parent.ValueAt(newSteps(newSteps.Count - 1)), Nothing) Then
                        newSteps.Add(_end)
                    End If
                End If
                Return newSteps
            End Get
        End Property

        Public ReadOnly Property StepValues As IReadOnlyList(Of TValue) Implements IReadOnlyStepFunction(Of TKey, TValue).StepValues
            Get
                ' This re-reads StepPoints, so the values always line up one-for-one with the
                ' points.
                Dim steps = StepPoints
                Dim newVals As New List(Of TValue)(steps.Count)
                If steps.Count > 0 Then
                    For i = 0 To steps.Count - 2
                        newVals.Add(_parent(steps(i)))
                    Next
                    ' The last point is either the added end or a step where the parent is already
                    ' default, so its value is the default.
                    newVals.Add(Nothing)
                End If
                Return newVals
            End Get
        End Property

        Public ReadOnly Property ValueAt(atTime As TKey) As TValue Implements IReadOnlyStepFunction(Of TKey, TValue).ValueAt
            Get
                Dim comparer = Collections.Generic.Comparer(Of TKey).Default
                If comparer.Compare(atTime, _start) >= 0 AndAlso comparer.Compare(atTime, _end) < 0 Then
                    Return _parent.ValueAt(atTime)
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Everything before start is outside the limited domain.
        ''' </summary>
        Public ReadOnly Property ValueAtMinimumDomain As TValue Implements IReadOnlyStepFunction(Of TKey, TValue).ValueAtMinimumDomain
            Get
                Return Nothing
            End Get
        End Property
    End Class

#End Region


#Region "Availability/demand calculations"

    ''' <summary>
    ''' Returns the smallest non-negative shift of the need for which availability minus the shifted
    ''' need is never below zero, or Integer.MaxValue when none is found.
    ''' </summary>
    <Extension>
    Public Function FindMinimumSatisfyingOffset(Of TValue)(
                availabilitySchedule As IReadOnlyStepFunction(Of Integer, TValue),
                needSchedule As IReadOnlyStepFunction(Of Integer, TValue)
                ) As Integer
        ' Before every step both schedules hold their minimum-domain values whatever the shift, so
        ' a shortfall there cannot be shifted away.
        If NumericOperator.GreaterThan(needSchedule.ValueAtMinimumDomain, availabilitySchedule.ValueAtMinimumDomain) Then
            Return Integer.MaxValue
        End If

        ' The last step value is what each schedule holds out to the end of the domain; with no
        ' steps it is the minimum-domain value.
        Dim maxAvailVal = If(availabilitySchedule.StepPoints.Any,
                             availabilitySchedule.StepValues(availabilitySchedule.StepPoints.Count - 1),
                             availabilitySchedule.ValueAtMinimumDomain)
        Dim maxNeed = If(needSchedule.StepPoints.Any,
                         needSchedule.StepValues(needSchedule.StepPoints.Count - 1),
                         needSchedule.ValueAtMinimumDomain)

        If NumericOperator.GreaterThan(maxNeed, maxAvailVal) Then Return Integer.MaxValue
        'Any schedule with a need that never decreases will have no
        'valid offset.

        Dim maxOffset = 0
        ' Beyond this shift, the need's first step lands at or after availability's last step.
        ' Example: availability's last step at 50 and the need's first step at 10 give 40.
        If availabilitySchedule.StepPoints.Any AndAlso needSchedule.StepPoints.Any Then
            maxOffset = Math.Max(0, availabilitySchedule.StepPoints(availabilitySchedule.StepPoints.Count - 1) -
                                 needSchedule.StepPoints(0))
        End If

        Dim minOffset = 0
        While minOffset <= maxOffset
            ' A new copy is needed on each pass because DecreaseBy changes it.
            Dim net As New StepFunction(Of Integer, TValue)(availabilitySchedule) 'net availability
            Dim offsetNeed = WithOffset(needSchedule, minOffset)
            net.DecreaseBy(offsetNeed)
            Dim firstNegativePoint = net.StepValues.IndexOf(
                Function(v)
                    Return NumericOperator.LessThan(v, NumericOperator(Of TValue).Zero)
                End Function)
            If firstNegativePoint = -1 Then Return minOffset


            ' The first negative step marks where the shifted need first exceeds availability, and
            ' the need in effect there is what availability must reach.
            Dim failStartTime = net.StepPoints(firstNegativePoint)
            Dim needAtFailure = offsetNeed(failStartTime)


            ' Searches for the first availability step after the failure that reaches that need;
            ' -1 means availability never gets there.
            Dim failEndTime = -1
            For i = 0 To availabilitySchedule.StepPoints.Count - 1
                Dim sp = availabilitySchedule.StepPoints(i)
                Dim sv = availabilitySchedule.StepValues(i)
                If sp > failStartTime AndAlso NumericOperator.GreaterThanOrEqual(sv, needAtFailure) Then
                    failEndTime = sp
                    Exit For
                End If
            Next
            If failEndTime = -1 Then Exit While
            ' Before its first step the need holds its minimum-domain value at every shift, so a
            ' failure there cannot be moved away either.
            If Not offsetNeed.StepPoints.Any OrElse offsetNeed.StepPoints(0) > failStartTime Then Exit While
            ' The check above guarantees that at least one need step is at or before the failure,
            ' so the starting 0 is always replaced.
            Dim lastNeedStepBeforeFailure = 0
            For Each sp In offsetNeed.StepPoints
                If sp > failStartTime Then Exit For
                lastNeedStepBeforeFailure = sp
            Next
            ' Moves the need step that caused the failure onto the point where availability
            ' recovers. Example: a need step at 12, failure at 15 and recovery at 20 add 8. The
            ' increase is always positive, so the loop ends once it passes maxOffset.
            minOffset += (failEndTime - lastNeedStepBeforeFailure)
        End While
        Return Integer.MaxValue
    End Function

    ''' <summary>
    ''' Tries shifts 0, -1, -2 and so on, moving the need earlier one key at a time, and returns the
    ''' first shift that gives no negative net value.
    ''' </summary>
    <Extension>
    Public Function FindMaximumSatisfyingOffset(Of TValue)(
                                    availabilitySchedule As IReadOnlyStepFunction(Of Integer, TValue),
                                    needSchedule As IReadOnlyStepFunction(Of Integer, TValue)
                                    ) As Integer
        If NumericOperator.GreaterThan(needSchedule.ValueAtMinimumDomain, availabilitySchedule.ValueAtMinimumDomain) Then
            'No equivalent where the need later exceeds availability
            Return Integer.MaxValue
        End If

        Dim maxAvailVal = If(availabilitySchedule.StepPoints.Any,
                            availabilitySchedule.StepValues(availabilitySchedule.StepPoints.Count - 1),
                            availabilitySchedule.ValueAtMinimumDomain)
        Dim maxNeed = If(needSchedule.StepPoints.Any,
                         needSchedule.StepValues(needSchedule.StepPoints.Count - 1),
                         needSchedule.ValueAtMinimumDomain)

        If NumericOperator.GreaterThan(maxNeed, maxAvailVal) Then
            Return Integer.MaxValue
        End If
        'Any schedule with a need that never decreases will have no
        'valid offset.

        Dim offset = 0
        ' At offset 0 the unshifted schedule is used directly.
        Dim offsetNeed As IReadOnlyStepFunction(Of Integer, TValue) = needSchedule

        ' These two keys bound the search: it stops once the need's last step has moved before
        ' availability's first step.
        Dim lastStep = If(needSchedule.StepPoints.Any, needSchedule.StepPoints.Last(), 0)
        Dim firstStep = If(availabilitySchedule.StepPoints.Any, availabilitySchedule.StepPoints.First(), 0)
        Do
            Dim net As New StepFunction(Of Integer, TValue)(availabilitySchedule)
            net.DecreaseBy(offsetNeed)
            If Not net.StepValues.Any(
                    Function(v)
                        Return NumericOperator.LessThan(v, NumericOperator(Of TValue).Zero)
                    End Function) Then
                Return offset
            End If
            offset -= 1
            ' Example: with lastStep 30 and firstStep 10, the shifts down to -20 are tried, and at
            ' -21 the sum 9 is below 10, so the search gives up.
            If offset + lastStep < firstStep Then
                Return Integer.MaxValue
            End If
            offsetNeed = WithOffset(needSchedule, offset)
        Loop
    End Function

    ''' <summary>
    ''' Integrates fn over the half-open interval [startTime, stopTime) by summing each held value
    ''' times the length of the span it covers; an empty or reversed interval gives zero.
    ''' </summary>
    <Extension>
    Public Function GetTotalOverDuration(Of TKey, Tvalue)(
            fn As IReadOnlyStepFunction(Of TKey, Tvalue),
            startTime As TKey,
            stopTime As TKey
            ) As Tvalue
        If NumericOperator.LessThanOrEqual(stopTime, startTime) Then Return NumericOperator(Of Tvalue).Zero
        Dim total = NumericOperator(Of Tvalue).Zero
        Dim lastVal = fn.ValueAtMinimumDomain
        Dim lastTime = startTime
        Dim i = 0
        ' Finds the value in effect at startTime. The loop leaves i at the first step after
        ' startTime, or at Count when there is none, and the next loop starts there.
        For i = 0 To fn.StepPoints.Count - 1
            If NumericOperator.GreaterThan(fn.StepPoints(i), startTime) Then Exit For
            lastVal = fn.StepValues(i)
        Next
        ' Example: for 2 from 0 and 5 from 10 over [4,14), this adds 2*(10-4)=12 and then the tail
        ' adds 5*(14-10)=20, for 32.
        For i = i To fn.StepPoints.Count - 1
            Dim t As TKey = fn.StepPoints(i)
            If NumericOperator.GreaterThanOrEqual(t, stopTime) Then Exit For
            total = NumericOperator.Add(total, NumericOperator.Multiply(lastVal, NumericOperator.Convert(Of TKey, Tvalue)(NumericOperator.Subtract(t, lastTime))))
            lastTime = t
            lastVal = fn.StepValues(i)
        Next
        ' Adds the span from the last step inside the interval, or from startTime, up to stopTime.
        total = NumericOperator.Add(total, NumericOperator.Multiply(lastVal, NumericOperator.Convert(Of TKey, Tvalue)(NumericOperator.Subtract(stopTime, lastTime))))
        Return total
    End Function

    ''' <summary>
    ''' Integrates over the whole Integer key range, from Integer.MinValue to Integer.MaxValue.
    ''' </summary>
    <Extension>
    Public Function GetAreaUnderCurve(Of TValue)(fn As IReadOnlyStepFunction(Of Integer, TValue)) As TValue
        'for our implementation, this can't exceed the range of an integer
        If Not fn.StepPoints.Any() Then
            ' With no steps, a non-zero constant would cover the whole range, so the call throws
            ' instead.
            If Not NumericOperator.Equal(fn.ValueAtMinimumDomain, NumericOperator(Of TValue).Zero) Then Throw New InvalidOperationException("Result exceeds the range of an integer")
            Return NumericOperator(Of TValue).Zero
        End If

        Dim total = NumericOperator(Of TValue).Zero
        ' Segments holding zero are skipped, which also avoids multiplying across the huge spans
        ' at either end of the range.
        If Not NumericOperator.Equal(fn.ValueAtMinimumDomain, NumericOperator(Of TValue).Zero) Then _
        total = NumericOperator.Add(total, NumericOperator.Multiply(fn.ValueAtMinimumDomain,
                                          NumericOperator.Convert(Of Integer, TValue)(NumericOperator.Subtract(fn.StepPoints(0), Integer.MinValue))))

        ' Each inner segment contributes its value times its width. Example: steps [0,10] with
        ' values [3,0] give 3*10=30, and the zero tail is skipped.
        For i = 0 To fn.StepPoints.Count - 2
            total = NumericOperator.Add(total, NumericOperator.Multiply(fn.StepValues(i),
                  NumericOperator.Convert(Of Integer, TValue)(NumericOperator.Subtract(fn.StepPoints(i + 1), fn.StepPoints(i)))))
        Next
        Dim nend = fn.StepPoints.Count - 1
        If Not NumericOperator.Equal(fn.StepValues(nend), NumericOperator(Of TValue).Zero) Then _
            total = NumericOperator.Add(total, NumericOperator.Multiply(fn.StepValues(nend),
                  NumericOperator.Convert(Of Integer, TValue)(Integer.MaxValue - fn.StepPoints(nend))))
        Return total
    End Function

    <Extension>
    Public Function ToCumulativeByStep(Of TValue)(
                       fn As IReadOnlyStepFunction(Of Integer, TValue)
                       ) As IReadOnlyStepFunction(Of Integer, TValue)
        ' The result starts at zero. An empty input returns it unchanged.
        Dim newFn As New StepFunction(Of Integer, TValue)(NumericOperator(Of TValue).Zero)
        If fn.StepPoints.Count = 0 Then Return newFn
        Dim start = fn.StepPoints.First()
        Dim stop_ = fn.StepPoints.Last()

        ' Visits every integer key from the first step to the last, including both ends, so the
        ' cost grows with that span. Keys outside it, and the minimum-domain value, are not
        ' visited.
        For t = start To stop_
            newFn.DeltaAtTime(t, fn(t))
        Next
        Return newFn
    End Function

#End Region

#Region "Converter extensions"

    ''' <summary>
    ''' Returns a view, so the conversion is done on each read and not stored.
    ''' </summary>
    <Extension>
    Public Function ToDoubleValued(Of Tkey, TValue)(fn As IReadOnlyStepFunction(Of Tkey, TValue)) As IReadOnlyStepFunction(Of Tkey, Double)
        Return New DoubleValuedConverter(Of Tkey, TValue)(fn)
    End Function

    Private Class DoubleValuedConverter(Of Tkey, TValue)
        Implements IReadOnlyStepFunction(Of Tkey, Double)
        Public Sub New(parent As IReadOnlyStepFunction(Of Tkey, TValue))
            _parent = parent
        End Sub
        Private _parent As IReadOnlyStepFunction(Of Tkey, TValue)

        Public ReadOnly Property StepPoints As IReadOnlyList(Of Tkey) Implements IReadOnlyStepFunction(Of Tkey, Double).StepPoints
            Get
                Return _parent.StepPoints
            End Get
        End Property

        Public ReadOnly Property StepValues As IReadOnlyList(Of Double) Implements IReadOnlyStepFunction(Of Tkey, Double).StepValues
            Get
                ' Each value is converted to Double through NumericOperator; the step points are
                ' shared with the parent.
                Return _parent.StepValues.Select(
                    Function(val) NumericOperator.Convert(Of TValue, Double)(val)
                )
            End Get
        End Property

        Public ReadOnly Property ValueAt(atTime As Tkey) As Double Implements IReadOnlyStepFunction(Of Tkey, Double).ValueAt
            Get
                Return NumericOperator.Convert(Of TValue, Double)(_parent(atTime))
            End Get
        End Property

        Public ReadOnly Property ValueAtMinimumDomain As Double Implements IReadOnlyStepFunction(Of Tkey, Double).ValueAtMinimumDomain
            Get
                Return NumericOperator.Convert(Of TValue, Double)(_parent.ValueAtMinimumDomain)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Produces one (key, value) pair per integer key in [startTime, stopTime). Example: 3 and 6
    ''' give keys 3, 4 and 5.
    ''' </summary>
    <Extension>
    Public Function AsValueSeries(Of TValue)(
                    fn As IReadOnlyStepFunction(Of Integer, TValue),
                    startTime As Integer,
                    stopTime As Integer
                    ) As IEnumerable(Of KeyValuePair(Of Integer, TValue))

        ' Enumerable.Range throws at once if stopTime is below startTime, but fn is only read when
        ' the sequence is enumerated.
        Return Enumerable.Range(startTime, stopTime - startTime).
            Select(Function(i)
                       Return New KeyValuePair(Of Integer, TValue)(i, fn(i))
                   End Function)
    End Function

#End Region

End Module

End Namespace
