Imports Dravotix.ANOMLE.SolverInterface

Namespace ModelingTemplates
Public Module TryIt
    Private dvar_of_t As IndexedSet(Of Integer, DecisionVariable)                       ' example of simple indexing
    Private sum_before_t As ExpressionTemplate(Of Integer)                              ' indexed by abstract constructor
    Private sum_including_t As ExpressionTemplate(Of Integer)                           ' drpeciated / stale (translated into later version than INDEX)
    Private dvar_lt_t As New ConstraintTemplate(Of Integer)                             ' undefined
    Private sum_lt_self As New ConstraintTemplate(Of Integer)                           ' undefined --- drpeciated / stale (never translated into later version)

    Public Sub Main()
        ' Define a set time periods over which we will create decision variables and constraints.
        Dim time_periods As New HashSet(Of Integer)({1, 2, 3})           ' these statements can be composed together by visual studio

        ' Gives one NON_NEG_INT variable for each of the periods 1, 2 and 3, each bounded to [0,
        ' 1] and named "hello" plus a suffix.
        Define(dvar_of_t, "hello", DecisionDomain.Integer, time_periods, Function(t) 0.0, Function(t) 1.0)

        ' Define an ExressionTemplate that will add together all dvars for time periods
        ' strictly before the input time period
        Define(sum_before_t, time_periods, Function(t) ExpressionExtensions.Sum(From t2 As Integer In time_periods Where t2 < t Select dvar_of_t(t2)))
        '
        '           usage:         Value = sum_before_t[t],      where t must be an element of 'time periods'


        Define(sum_including_t, time_periods, Function(t) sum_before_t(t) + dvar_of_t(t))                       ' indexed variant syntax
        ' Replaces the template built by Define on the line above with the same pattern.
        sum_including_t(time_periods) = Function(t) sum_before_t(t) + dvar_of_t(t)    ' preferred syntax

        ' Define a constraint that says the corresponding dvar must be less than or equal to the time period index.
        ' These lines create equivalent definitions
        dvar_lt_t(time_periods) = Function(t) dvar_of_t(t) <= t                        ' define auto-instanced constraint
        ' For t = 2 this reads dvar_of_t(1) <= dvar_of_t(2).
        sum_lt_self(time_periods) = Function(t) sum_before_t(t) <= dvar_of_t(t)                       ' define auto-instanced constraint

        ' code completion can speed up development in Visual Studio in the old way
        For Each dvar As DecisionVariable In dvar_of_t.Values
        Next

        ' but can give you a constraint template to play with instead of one instantiated constraint
        For Each dvar_lt_t1 As Constraint In dvar_lt_t
            ' Each pass of the outer loop builds its constraint anew from the pattern.
            For Each item In dvar_lt_t1.Expression.LeftExpression.VariableCoefficients
            Next
        Next

    End Sub

End Module
End Namespace
