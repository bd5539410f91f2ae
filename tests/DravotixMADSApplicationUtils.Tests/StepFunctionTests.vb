Imports Dravotix.MADS.ApplicationUtils
Imports Dravotix.MADS.ApplicationUtils.StepFunctions

Public Class StepFunctionTests

    ''' <summary>
    ''' The string is the value before the first step, then each step point with its value, for
    ''' example "0:5=7,15=5".
    ''' </summary>
    Private Shared Function Steps(f As IReadOnlyStepFunction(Of Integer, Integer)) As String
        Return f.ValueAtMinimumDomain & ":" & String.Join(",", f.StepPoints.Select(Function(p) p & "=" & f(p)))
    End Function

    <Fact>
    Public Sub SetValueInRange_KeepsTheLaterValueAndReadsByPoint()
        Dim f As New StepFunction(Of Integer, Integer)(0, {Tuple.Create(10, 5)})
        ' The range covers the old step at 10, so that step is dropped; the range end is
        ' exclusive, and at 15 the value goes back to 5, the value that held there before.
        f.SetValueInRange(5, 15, 7)
        Assert.Equal("0:5=7,15=5", Steps(f))
        Assert.Equal({0, 7, 7, 5}, {f.ValueAt(4), f.ValueAt(5), f.ValueAt(14), f.ValueAt(100)})
    End Sub

    <Fact>
    Public Sub Setters_DropStepsThatRepeatTheValueBefore()
        Dim f As New StepFunction(Of Integer, Integer)(0)
        f.SetValueInRange(5, 10, 3)
        ' Setting the range back to 0 leaves steps that repeat the value before them, so all of
        ' them are removed.
        f.SetValueInRange(5, 10, 0)
        Assert.Equal("0:", Steps(f))
        f = New StepFunction(Of Integer, Integer)(0, {Tuple.Create(5, 3), Tuple.Create(12, 4)})
        ' The value before 10 becomes 9, so the step at 5 goes and a step at 10 keeps its old
        ' value 3.
        f.SetValueBeforeTime(10, 9)
        Assert.Equal("9:10=3,12=4", Steps(f))
        ' From 11 on the value is 3, the same as before 11, so no step is added there and the step
        ' at 12 is removed.
        f.SetValueAfterTime(11, 3)
        Assert.Equal("9:10=3", Steps(f))
        ' A range whose start equals its end is rejected.
        Assert.Throws(Of ArgumentException)(Sub() f.SetValueInRange(4, 4, 1))
    End Sub

    <Fact>
    Public Sub IncreaseAndDecrease_MergeBothFunctions()
        Dim f As New StepFunction(Of Integer, Integer)(0, {Tuple.Create(10, 2)})
        Dim g As New StepFunction(Of Integer, Integer)(1, {Tuple.Create(5, 3)})
        f.IncreaseBy(g)
        ' Adding pointwise: 0+1 before 5, 0+3 from 5, and 2+3 from 10.
        Assert.Equal("1:5=3,10=5", Steps(f))
        ' Subtracting goes through the negated view of g.
        f.DecreaseBy(g)
        Assert.Equal("0:10=2", Steps(f))
    End Sub

    <Fact>
    Public Sub AreaAndTotal_SumValueTimesSpan()
        Dim f As New StepFunction(Of Integer, Integer)(0, {Tuple.Create(0, 2), Tuple.Create(10, 0)})
        ' The area is the value 2 over the span [0, 10), which is 20.
        Assert.Equal(20, f.GetAreaUnderCurve())
        ' Only [5, 10) overlaps the nonzero span, giving 2 * 5 = 10; reversed bounds give 0.
        Assert.Equal(10, f.GetTotalOverDuration(5, 15))
        Assert.Equal(0, f.GetTotalOverDuration(15, 5))
        ' A nonzero value before the first step never ends, so the area is unbounded and an
        ' exception is thrown.
        Assert.Throws(Of InvalidOperationException)(Function() New StepFunction(Of Integer, Integer)(1).GetAreaUnderCurve())
    End Sub

    <Fact>
    Public Sub ToCumulativeByStep_AddsEachUnitOfTime()
        Dim f As New StepFunction(Of Integer, Integer)(0, {Tuple.Create(0, 2), Tuple.Create(3, 0)})
        ' Each unit of time in [0, 3) adds 2; after 3 the total stays at 6, so no further step
        ' appears.
        Assert.Equal("0:0=2,1=4,2=6", Steps(f.ToCumulativeByStep()))
    End Sub

    <Fact>
    Public Sub OffsetSearch_FindsTheFirstAndLastShiftThatFits()
        ' 5 available from time 10; a need of 3 over [0, 2) fits once moved to 10.
        Dim available As New StepFunction(Of Integer, Integer)(0, {Tuple.Create(10, 5)})
        Dim need As New StepFunction(Of Integer, Integer)(0, {Tuple.Create(0, 3), Tuple.Create(2, 0)})
        ' Shifted by 10, the need covers [10, 12), where 5 is available.
        Assert.Equal(10, available.FindMinimumSatisfyingOffset(need))
        ' 5 available over [0, 10); a need of 3 over [5, 12) fits once moved back 2.
        available = New StepFunction(Of Integer, Integer)(0, {Tuple.Create(0, 5), Tuple.Create(10, 0)})
        need = New StepFunction(Of Integer, Integer)(0, {Tuple.Create(5, 3), Tuple.Create(12, 0)})
        ' Shifting by -2 moves the need to [3, 10), the last position that still ends by 10.
        Assert.Equal(-2, available.FindMaximumSatisfyingOffset(need))
        ' A need larger than anything available never fits.
        Dim tooBig As New StepFunction(Of Integer, Integer)(0, {Tuple.Create(0, 9), Tuple.Create(1, 0)})
        ' Integer.MaxValue is the result when no offset fits.
        Assert.Equal(Integer.MaxValue, available.FindMinimumSatisfyingOffset(tooBig))
        ' Availability that drops below a flat need before any need step fits at no shift.
        available = New StepFunction(Of Integer, Integer)(5, {Tuple.Create(-5, 0), Tuple.Create(0, 5)})
        ' Shifting a flat need changes nothing, so the dip to 0 over [-5, 0) rules out every
        ' offset.
        Assert.Equal(Integer.MaxValue, available.FindMinimumSatisfyingOffset(New StepFunction(Of Integer, Integer)(3)))
    End Sub

    <Fact>
    Public Sub Views_ShiftLimitAndConvert()
        Dim f As New StepFunction(Of Integer, Integer)(1, {Tuple.Create(10, 5)})
        ' The view moves every step point by 5, so the step at 10 is now at 15.
        Dim shifted = f.WithOffset(5)
        Assert.Equal({15}, shifted.StepPoints)
        Assert.Equal({1, 5}, {shifted(14), shifted(15)})
        Dim limited = f.WithDomainLimits(0, 12)
        ' Outside [0, 12) the view reads 0; inside, it reads the original values, and the end
        ' bound 12 is excluded.
        Assert.Equal({0, 1, 5, 0}, {limited(-1), limited(0), limited(11), limited(12)})
        ' StepValues lists only the step values, not the value before the first step.
        Assert.Equal({5.0}, f.ToDoubleValued().StepValues)
        ' Negation applies to the value before the first step as well as to every step value.
        Assert.Equal({-1, -5}, {f.AsNegated()(0), f.AsNegated()(10)})
    End Sub
End Class
