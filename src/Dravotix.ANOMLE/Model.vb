' Model collects an optimization problem: decision variables, permanent constraints, removeable
' constraints, power constraints, and a single objective with its sense. Every AddVars overload
' turns constant bounds into functions and passes them to one worker for its key arity. That
' worker builds each name from a base name plus a per-index suffix, creates the variable through
' AddVar, and records it both in the model list and in an IndexedSet keyed by the index. Bookmark
' records the current length of each list, so the SinceBookmark properties can return only items
' appended later, using Skip. That works because the lists only grow, with one exception:
' ClearRemoveableConstraints empties the removeable list, resets its bookmark count to zero and
' raises a flag that lasts until the next Bookmark.
Imports Dravotix.ANOMLE.SolverInterface
Imports System.Runtime.CompilerServices

Public Class Model
  Private ReadOnly _myVars As List(Of DecisionVariable) = New List(Of DecisionVariable)
  Private ReadOnly _myConstraints As List(Of Constraint) = New List(Of Constraint)
  Private ReadOnly _myRemoveableConstraints As List(Of Constraint) = New List(Of Constraint)
  Private ReadOnly _myPowerConstraints As List(Of PowerConstraintDef) = New List(Of PowerConstraintDef)
  Private _myObjective As DecisionExpression
  Private _objectiveSense As OptimizationSense
  ''' <summary>
  ''' The bookmark counts are the list lengths at the last Bookmark call. They start at zero, so
  ''' before any Bookmark the SinceBookmark properties return every item.
  ''' </summary>
  Private _bookmarkedVarCount As Integer = 0
  Private _bookmarkedConstraintCount As Integer = 0
  Private _bookmarkedRemoveableCount As Integer = 0
  Private _bookmarkedPowerConstraintCount As Integer = 0
  ''' <summary>
  ''' Set only by ClearRemoveableConstraints and reset only by Bookmark. It tells a consumer that
  ''' removeables seen earlier are gone, which RemoveableConstraintsSinceBookmark alone cannot show
  ''' because it lists only what was added after the clear.
  ''' </summary>
  Private _removeablesClearedSinceBookmark As Boolean = False

  '
  ' Public properties to read back all defined variables, constraints, and objective
  '

  Public Overridable ReadOnly Property Variables As IReadOnlyCollection(Of DecisionVariable)
    Get
      ' Returns the backing list itself, not a snapshot, so an enumeration reflects variables
      ' added afterwards.
      Return _myVars
    End Get
  End Property

  Public Overridable ReadOnly Property Constraints As IEnumerable(Of Constraint)
    Get
      Return _myConstraints
    End Get
  End Property

  Public Overridable ReadOnly Property PowerConstraints As IEnumerable(Of PowerConstraintDef)
    Get
      Return _myPowerConstraints
    End Get
  End Property

  Public Overridable ReadOnly Property RemoveableConstraints As IEnumerable(Of Constraint)
    Get
      Return _myRemoveableConstraints
    End Get
  End Property

  Public ReadOnly Property ObjectiveExpression As DecisionExpression
    Get
      Return _myObjective
    End Get
  End Property

  Public ReadOnly Property ObjectiveSense As OptimizationSense
    Get
      Return _objectiveSense
    End Get
  End Property

  '
  ' Accessors to read back only variables, constraints, costs, etc, that have been added/modified since the call to Bookmark()
  '

  Public Overridable ReadOnly Property VariablesSinceBookmark As IEnumerable(Of DecisionVariable)
    Get
      ' Skip reads the bookmark count when the property is read, but it walks the live list
      ' lazily. Example: 5 variables, Bookmark, then 2 more added gives Skip(5), which yields only
      ' the 2 new ones. It goes through the overridable Variables property, so a subclass override
      ' is the sequence that gets skipped.
      Return Variables.Skip(_bookmarkedVarCount)
    End Get
  End Property

  Public Overridable ReadOnly Property ConstraintsSinceBookmark As IEnumerable(Of Constraint)
    Get
      Return Constraints.Skip(_bookmarkedConstraintCount)
    End Get
  End Property

  Public Overridable ReadOnly Property PowerConstraintsSinceBookmark As IEnumerable(Of PowerConstraintDef)
    Get
      Return PowerConstraints.Skip(_bookmarkedPowerConstraintCount)
    End Get
  End Property

  Public Overridable ReadOnly Property RemoveableConstraintsSinceBookmark As IEnumerable(Of Constraint)
    Get
      ' After ClearRemoveableConstraints the count is 0, so every current removeable is returned.
      ' Example: 4 bookmarked, clear, add 1 gives Skip(0), which yields that 1; the old count
      ' would have given Skip(4) and yielded nothing.
      Return RemoveableConstraints.Skip(_bookmarkedRemoveableCount)
    End Get
  End Property

  Public Overridable ReadOnly Property RemoveableConstraintsClearedSinceBookmark As Boolean
    Get
      Return _removeablesClearedSinceBookmark
    End Get
  End Property

  '
  ' Public API to add decision variables, remove variables or constraints, set constraints, etc.
  '

  Public Function AddVar(name As String, domain As DecisionDomain, Optional lower_bound As Double = 0, Optional upper_bound As Double = Double.MaxValue) As DecisionVariable
    ' Bounds are passed through unchanged; the defaults give the range 0 to Double.MaxValue.
    Dim newVar As DecisionVariable = New DecisionVariable(domain, lower_bound, upper_bound, name)
    _myVars.Add(newVar)
    Return newVar
  End Function

  Public Function AddVars(Of IndexT)(name As String, domain As DecisionDomain, index As IEnumerable(Of IndexT),
                                     lower_bound As Func(Of IndexT, Double), upper_bound As Func(Of IndexT, Double),
                                     Optional suffix_generator As Func(Of IndexT, String) = Nothing) As IndexedSet(Of IndexT, DecisionVariable)
    ' A null or empty name forces the null index generator and discards any suffix_generator the
    ' caller passed. Whatever that generator returns then becomes the whole variable name.
    If String.IsNullOrEmpty(name) Then
      name = String.Empty
      suffix_generator = IndexStringGenerators.NullIndexGenerator(Of IndexT)()
    End If
    ' Without a caller generator, the suffix comes from the default generator for the index type.
    If (suffix_generator Is Nothing) Then
      suffix_generator = IndexStringGenerators.DefaultForType(Of IndexT)()
    End If
    Dim result As IndexedSet(Of IndexT, DecisionVariable) = New IndexedSet(Of IndexT, DecisionVariable)
    For Each i As IndexT In index
      ' A variable is created for every element of index, in enumeration order, and lands in the
      ' model list in that order. A repeated index value still creates a separate variable in the
      ' model list.
      result.SetValue(i, AddVar(name & suffix_generator(i), domain, lower_bound(i), upper_bound(i)))
    Next
    Return result
  End Function

  Public Function AddVars(Of IndexT)(name As String, domain As DecisionDomain, index As IEnumerable(Of IndexT),
                                       lower_bound As Func(Of IndexT, Double), Optional upper_bound As Double = Double.MaxValue,
                                       Optional suffix_generator As Func(Of IndexT, String) = Nothing) As IndexedSet(Of IndexT, DecisionVariable)
    ' The constant upper bound is wrapped in a lambda that ignores its index, so all index values
    ' share it. The call then resolves to the two-function worker above.
    Return AddVars(name, domain, index, lower_bound, Function(i As IndexT) (upper_bound), suffix_generator)
  End Function

  Public Function AddVars(Of IndexT)(name As String, domain As DecisionDomain, index As IEnumerable(Of IndexT),
                                       lower_bound As Double, upper_bound As Func(Of IndexT, Double),
                                       Optional suffix_generator As Func(Of IndexT, String) = Nothing) As IndexedSet(Of IndexT, DecisionVariable)
    Return AddVars(name, domain, index, Function(i As IndexT) (lower_bound), upper_bound, suffix_generator)
  End Function

  Public Function AddVars(Of IndexT)(name As String, domain As DecisionDomain, index As IEnumerable(Of IndexT),
                                       Optional lower_bound As Double = 0, Optional upper_bound As Double = Double.MaxValue,
                                       Optional suffix_generator As Func(Of IndexT, String) = Nothing) As IndexedSet(Of IndexT, DecisionVariable)
    Return AddVars(name, domain, index, Function(i As IndexT) (lower_bound), Function(i As IndexT) (upper_bound), suffix_generator)
  End Function

  ''' <summary>
  ''' Same naming rules as the function form, but it adds into a set the caller supplies instead of
  ''' returning a new one. Set.Add is used here rather than SetValue.
  ''' </summary>
  Public Sub AddVars(Of IndexT)(into As IndexedSet(Of IndexT, DecisionVariable), name As String, domain As DecisionDomain, index As IEnumerable(Of IndexT),
                                     lower_bound As Func(Of IndexT, Double), upper_bound As Func(Of IndexT, Double),
                                     Optional suffix_generator As Func(Of IndexT, String) = Nothing)
    If String.IsNullOrEmpty(name) Then
      name = String.Empty
      suffix_generator = IndexStringGenerators.NullIndexGenerator(Of IndexT)()
    End If
    If (suffix_generator Is Nothing) Then
      suffix_generator = IndexStringGenerators.DefaultForType(Of IndexT)()
    End If
    For Each i As IndexT In index
      into.Add(i, AddVar(name & suffix_generator(i), domain, lower_bound(i), upper_bound(i)))
    Next
  End Sub

  Public Sub AddVars(Of SetKeyT, IndexT)(into As IndexedSet(Of SetKeyT, DecisionVariable), name As String, domain As DecisionDomain, index As IEnumerable(Of IndexT),
                                     lower_bound As Func(Of SetKeyT, Double), upper_bound As Func(Of SetKeyT, Double),
                                     Optional suffix_generator As Func(Of SetKeyT, String) = Nothing)
    If String.IsNullOrEmpty(name) Then
      name = String.Empty
      suffix_generator = IndexStringGenerators.NullIndexGenerator(Of SetKeyT)()
    End If
    If (suffix_generator Is Nothing) Then
      suffix_generator = IndexStringGenerators.DefaultForType(Of SetKeyT)()
    End If
    For Each i In index
      ' Each index element is converted to the set's key type, so the index element type can
      ' differ from the key. The suffix and both bounds are computed from the converted key, not
      ' the raw element.
      Dim key As SetKeyT = ConversionHelper.Convert(Of SetKeyT)(i)
      into.Add(key, AddVar(name & suffix_generator(key), domain, lower_bound(key), upper_bound(key)))
    Next
  End Sub

  Public Sub AddVars(Of SetKeyT, IndexT)(into As IndexedSet(Of SetKeyT, DecisionVariable), name As String, domain As DecisionDomain, index As IEnumerable(Of IndexT),
                                       Optional lower_bound As Double = 0, Optional upper_bound As Double = Double.MaxValue,
                                       Optional suffix_generator As Func(Of SetKeyT, String) = Nothing)
    ' The typed lambdas make the call resolve to the Func-bound overload above, so naming and
    ' conversion happen in one place.
    AddVars(into, name, domain, index, Function(i As SetKeyT) (lower_bound), Function(i As SetKeyT) (upper_bound), suffix_generator)
  End Sub

  Public Sub AddVars(Of SetKeyT, IndexT)(into As IndexedSet(Of SetKeyT, DecisionVariable), name As String, domain As DecisionDomain, index As IEnumerable(Of IndexT),
                                       lower_bound As Double, upper_bound As Func(Of SetKeyT, Double),
                                       Optional suffix_generator As Func(Of SetKeyT, String) = Nothing)
    AddVars(into, name, domain, index, Function(i As SetKeyT) (lower_bound), upper_bound, suffix_generator)
  End Sub

  Public Sub AddVars(Of SetKeyT, IndexT)(into As IndexedSet(Of SetKeyT, DecisionVariable), name As String, domain As DecisionDomain, index As IEnumerable(Of IndexT),
                                       lower_bound As Func(Of SetKeyT, Double), upper_bound As Double,
                                       Optional suffix_generator As Func(Of SetKeyT, String) = Nothing)
    AddVars(into, name, domain, index, lower_bound, Function(i As SetKeyT) (upper_bound), suffix_generator)
  End Sub

  Public Sub AddVars(Of T1, T2, IndexT)(into As IndexedSet(Of T1, T2, DecisionVariable), name As String, domain As DecisionDomain, index As IEnumerable(Of IndexT),
                                     lower_bound As Func(Of T1, T2, Double), upper_bound As Func(Of T1, T2, Double),
                                     Optional suffix_generator As Func(Of Tuple(Of T1, T2), String) = Nothing)
    If String.IsNullOrEmpty(name) Then
      name = String.Empty
      suffix_generator = IndexStringGenerators.NullIndexGenerator(Of Tuple(Of T1, T2))()
    End If
    If (suffix_generator Is Nothing) Then
      suffix_generator = IndexStringGenerators.DefaultForType(Of Tuple(Of T1, T2))()
    End If
    For Each i In index
      ' Each element becomes a two-item tuple. The bound functions receive the unpacked items,
      ' while the suffix generator receives the whole tuple.
      Dim key As Tuple(Of T1, T2) = ConversionHelper.Convert(Of Tuple(Of T1, T2))(i)
      into.Add(key, AddVar(name & suffix_generator(key), domain, lower_bound(key.Item1, key.Item2), upper_bound(key.Item1, key.Item2)))
    Next
  End Sub

  Public Sub AddVars(Of T1, T2, IndexT)(into As IndexedSet(Of T1, T2, DecisionVariable), name As String, domain As DecisionDomain, index As IEnumerable(Of IndexT),
                                       lower_bound As Double, upper_bound As Func(Of T1, T2, Double),
                                       Optional suffix_generator As Func(Of Tuple(Of T1, T2), String) = Nothing)
    AddVars(into, name, domain, index, Function(a As T1, b As T2) (lower_bound), upper_bound, suffix_generator)
  End Sub

  Public Sub AddVars(Of T1, T2, IndexT)(into As IndexedSet(Of T1, T2, DecisionVariable), name As String, domain As DecisionDomain, index As IEnumerable(Of IndexT),
                                       lower_bound As Func(Of T1, T2, Double), Optional upper_bound As Double = Double.MaxValue,
                                       Optional suffix_generator As Func(Of Tuple(Of T1, T2), String) = Nothing)
    AddVars(into, name, domain, index, lower_bound, Function(a As T1, b As T2) (upper_bound), suffix_generator)
  End Sub

  Public Sub AddVars(Of T1, T2, IndexT)(into As IndexedSet(Of T1, T2, DecisionVariable), name As String, domain As DecisionDomain, index As IEnumerable(Of IndexT),
                                       Optional lower_bound As Double = 0, Optional upper_bound As Double = Double.MaxValue,
                                       Optional suffix_generator As Func(Of Tuple(Of T1, T2), String) = Nothing)
    AddVars(into, name, domain, index, Function(a As T1, b As T2) (lower_bound), Function(a As T1, b As T2) (upper_bound), suffix_generator)
  End Sub

  Public Sub AddVars(Of T1, T2, T3, IndexT)(into As IndexedSet(Of T1, T2, T3, DecisionVariable), name As String, domain As DecisionDomain, index As IEnumerable(Of IndexT),
                                     lower_bound As Func(Of T1, T2, T3, Double), upper_bound As Func(Of T1, T2, T3, Double),
                                     Optional suffix_generator As Func(Of Tuple(Of T1, T2, T3), String) = Nothing)
    If String.IsNullOrEmpty(name) Then
      name = String.Empty
      suffix_generator = IndexStringGenerators.NullIndexGenerator(Of Tuple(Of T1, T2, T3))()
    End If
    If (suffix_generator Is Nothing) Then
      suffix_generator = IndexStringGenerators.DefaultForType(Of Tuple(Of T1, T2, T3))()
    End If
    For Each i In index
      ' Three-part version of the same step: bounds take Item1 to Item3 separately, and the suffix
      ' uses the tuple.
      Dim key As Tuple(Of T1, T2, T3) = ConversionHelper.Convert(Of Tuple(Of T1, T2, T3))(i)
      into.Add(key, AddVar(name & suffix_generator(key), domain, lower_bound(key.Item1, key.Item2, key.Item3), upper_bound(key.Item1, key.Item2, key.Item3)))
    Next
  End Sub

  Public Sub AddVars(Of T1, T2, T3, IndexT)(into As IndexedSet(Of T1, T2, T3, DecisionVariable), name As String, domain As DecisionDomain, index As IEnumerable(Of IndexT),
                                       Optional lower_bound As Double = 0, Optional upper_bound As Double = Double.MaxValue,
                                       Optional suffix_generator As Func(Of Tuple(Of T1, T2, T3), String) = Nothing)
    AddVars(into, name, domain, index, Function(a As T1, b As T2, c As T3) (lower_bound), Function(a As T1, b As T2, c As T3) (upper_bound), suffix_generator)
  End Sub

  ''' <summary>
  ''' Goes into the permanent list, which ClearRemoveableConstraints never touches.
  ''' </summary>
  Public Function AddConstraint(expr As ConstraintExpression) As Constraint
    Dim newConstraint As Constraint = New Constraint(expr)
    _myConstraints.Add(newConstraint)
    Return newConstraint
  End Function

  Public Function AddConstraints(Of IndexT)(index As IEnumerable(Of IndexT)) As IndexedSet(Of IndexT, Constraint)
    ' The pattern returns Nothing for every index, so each Constraint is built from a Nothing
    ' expression, one per index, in both the returned set and the model.
    Return AddConstraints(index, Function(i As IndexT) (Nothing))
  End Function

  Public Function AddConstraints(Of IndexT)(index As IEnumerable(Of IndexT), pattern As Func(Of IndexT, ConstraintExpression)) As IndexedSet(Of IndexT, Constraint)
    Dim result As IndexedSet(Of IndexT, Constraint) = New IndexedSet(Of IndexT, Constraint)
    For Each i As IndexT In index
      ' The pattern is called exactly once per index element. The same Constraint object is stored
      ' in the returned set and in the model list, so both refer to one instance.
      Dim newConstraint As Constraint = New Constraint(pattern(i))
      result.SetValue(i, newConstraint)
      _myConstraints.Add(newConstraint)
    Next
    Return result
  End Function

  ''' <summary>
  ''' Unlike the indexed overload, this keeps no handle to the created Constraint objects.
  ''' </summary>
  Public Sub AddConstraints(expressions As IEnumerable(Of ConstraintExpression))
    For Each expr As ConstraintExpression In expressions
      _myConstraints.Add(New Constraint(expr))
    Next
  End Sub

  ''' <summary>
  ''' An immutable description of a power relation between two variables plus an option string, kept
  ''' apart from ordinary constraints.
  ''' </summary>
  Public Structure PowerConstraintDef
    ''' <summary>
    ''' Both variables are Nothing and the power is 0. AddPowerConstraints skips any definition
    ''' whose PowerVar is Nothing, so a pattern can return NoConstraint to leave an index out.
    ''' </summary>
    Private Shared _NoConstraint As PowerConstraintDef = New PowerConstraintDef(Nothing, Nothing, 0.0, "")
    Public Shared ReadOnly Property NoConstraint As PowerConstraintDef
      Get
        Return _NoConstraint
      End Get
    End Property

    Public Sub New(resultVar As DecisionVariable, powerVar As DecisionVariable, power As Double, Optional optionsString As String = Nothing)
      Me.ResultVar = resultVar
      Me.PowerVar = powerVar
      Me.Power = power
      ' A Nothing option string is stored as String.Empty, so definitions built through this
      ' constructor never hold Nothing there. A default-initialized structure skips this
      ' constructor and keeps Nothing.
      Me.OptionsString = If(optionsString, String.Empty)
    End Sub
    Public ReadOnly ResultVar As DecisionVariable
    Public ReadOnly PowerVar As DecisionVariable
    Public ReadOnly Power As Double
    Public ReadOnly OptionsString As String
  End Structure

  Public Sub AddPowerConstraint(result_var As DecisionVariable, power_var As DecisionVariable, power As Double, Optional options_string As String = Nothing)
    ' This single-item form adds the definition even when power_var is Nothing; only the indexed
    ' form filters.
    _myPowerConstraints.Add(New PowerConstraintDef(result_var, power_var, power, options_string))
  End Sub

  Public Sub AddPowerConstraints(Of IndexT)(index As IEnumerable(Of IndexT), pattern As Func(Of IndexT, PowerConstraintDef))
    For Each i As IndexT In index
      Dim newdef = pattern(i)
      ' The pattern result is checked before it is stored. Definitions with a Nothing PowerVar,
      ' such as NoConstraint, are silently dropped.
      If (newdef.PowerVar IsNot Nothing) Then _myPowerConstraints.Add(newdef)
    Next
  End Sub

  ''' <summary>
  ''' Removeable constraints live in their own list, so they can be dropped as a group without
  ''' disturbing permanent constraints.
  ''' </summary>
  Public Function AddRemoveableConstraint(expr As ConstraintExpression) As Constraint
    Dim newConstraint As Constraint = New Constraint(expr)
    _myRemoveableConstraints.Add(newConstraint)
    Return newConstraint
  End Function

  Public Function AddRemoveableConstraints(Of IndexT)(index As IEnumerable(Of IndexT), pattern As Func(Of IndexT, ConstraintExpression)) As IndexedSet(Of IndexT, Constraint)
    Dim result As IndexedSet(Of IndexT, Constraint) = New IndexedSet(Of IndexT, Constraint)
    For Each i As IndexT In index
      Dim newConstraint As Constraint = New Constraint(pattern(i))
      result.SetValue(i, newConstraint)
      _myRemoveableConstraints.Add(newConstraint)
    Next
    Return result
  End Function

  Public Sub AddRemoveableConstraints(expressions As IEnumerable(Of ConstraintExpression))
    For Each expr As ConstraintExpression In expressions
      _myRemoveableConstraints.Add(New Constraint(expr))
    Next
  End Sub

  Public Sub ClearRemoveableConstraints()
    ' The clear and the count reset belong together. Without the reset, a bookmark count larger
    ' than the new list would make RemoveableConstraintsSinceBookmark skip constraints added after
    ' the clear.
    _myRemoveableConstraints.Clear()
    _removeablesClearedSinceBookmark = True
    _bookmarkedRemoveableCount = 0
  End Sub

  Public Sub SetObjective(sense As OptimizationSense, expr As LinearExpression)
    ' A linear objective is wrapped in a DecisionExpression so both overloads store one type. Each
    ' call replaces any earlier objective and sense.
    _myObjective = New DecisionExpression(expr)
    _objectiveSense = sense
  End Sub

  Public Sub SetObjective(sense As OptimizationSense, expr As DecisionExpression)
    _myObjective = expr
    _objectiveSense = sense
  End Sub

  Public Sub Bookmark()
    ' The bookmark counts are taken together, so all four SinceBookmark views refer to the same
    ' moment. The cleared flag is reset at the same moment.
    _bookmarkedVarCount = _myVars.Count
    _bookmarkedConstraintCount = _myConstraints.Count
    _bookmarkedRemoveableCount = _myRemoveableConstraints.Count
    _bookmarkedPowerConstraintCount = _myPowerConstraints.Count
    _removeablesClearedSinceBookmark = False
  End Sub

  ''' <summary>
  ''' Calling this adds real content to this model: 2 binary variables for sites 1 and 3, 4 for the
  ''' site-product pairs, and 8 constraints.
  ''' </summary>
  Public Sub Example()

    Dim numSpecies As Integer = (New Integer() {1, 3, 5}).Sum()

    ' Variables
    Dim siteIsActive As IndexedSet(Of Integer, DecisionVariable)

    Dim sites() As Integer = {1, 3}

    Dim products() As Integer

    ' Variables
    siteIsActive = AddVars(Of Integer)("siteIsActive", DecisionDomain.Binary, sites)

    ' Constraints
    siteIsActive.Sum()
    ' These Sum calls show ways to build expressions; their results are discarded and add nothing
    ' to the model.
    siteIsActive.Sum()
    Call (From site In siteIsActive Select 1 - CType(site, ExpressionTerm)).Sum()
    siteIsActive.Sum(Function(site As ExpressionTerm) (1 - site))

    ' Mix linq with non-linq
    Call (From i In sites Select 1 - CType(siteIsActive(i), ExpressionTerm)).Sum()

    products = {2, 4}
    ' The index is the cross product of sites and products, giving the pairs (1,2), (1,4), (3,2),
    ' (3,4), each as an anonymous object.
    Dim productIsAtSite = AddVars("ProductIsAtSite", DecisionDomain.Binary, sites.SelectMany(Function(s) (products), Function(s, p) (New With {s, p})))

    ' AddConstraints
    For Each p In products
      ' For each product, the site variables must sum to 1. This loop and the three forms below
      ' each add the same 2 constraints again, which makes the 8 in total.
      AddConstraint(sites.Sum(Function(s) productIsAtSite(s, p)) = 1)
    Next

    ' AddConstraints
    AddConstraints(products, Function(p) (sites.Sum(Function(s) productIsAtSite(s, p)) = 1))

    ' Select is deferred, so these expressions are built only when AddConstraints enumerates the
    ' sequence.
    Dim iteratorCons As IEnumerable(Of ConstraintExpression) = products.Select(Function(p) (sites.Sum(Function(s) productIsAtSite(s, p)) = 1))
    AddConstraints(iteratorCons)

    AddConstraints(products.Select(Function(p) (sites.Select(Function(s) productIsAtSite(s, p)).Sum() = 1)))
  End Sub

  '
  ' Utility functions to evaluate an expression
  '
  Function Evaluate(expr As LinearExpression) As Double
    ' Starts from the constant term and adds each variable's CurrentValue times its coefficient.
    ' Example: constant 2 and coefficient 3 on a variable whose CurrentValue is 4 gives 2 + 12 =
    ' 14.
    Dim result As Double = expr.NumericTerm
    For Each pr In expr.VariableCoefficients
      result += pr.Key.CurrentValue * pr.Value
    Next
    Return result
  End Function

  Function Evaluate(expr As ExpressionTerm) As Double
    ' Same evaluation as the LinearExpression overload, applied to an ExpressionTerm's constant
    ' and coefficients.
    Dim result As Double = expr.NumericTerm
    For Each pr In expr.VariableCoefficients
      result += pr.Key.CurrentValue * pr.Value
    Next
    Return result
  End Function

  Public Structure KeyType
    Public A As Integer
    Public Nested As Nested
  End Structure

  Public Structure Nested
    Public X As Integer
    Public Y As Integer
  End Structure

End Class
