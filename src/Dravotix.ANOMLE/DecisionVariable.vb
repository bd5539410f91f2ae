''' <summary>
''' A decision variable is a quantity that is set in a mathematical relationship
''' to affect the value of an objective function.
''' </summary>
<DebuggerDisplay("DecisionVariable:{Name}")> _
Public Class DecisionVariable
  Inherits ExpressionTerm
  ''' <summary>
  ''' Value indicating that this variable has not yet been assigned a
  ''' valid value.
  ''' </summary>
  Public Const NoAssignedValue As Double = Double.MaxValue


  ''' <summary>
  ''' Creates a decision variable with the given domain, lower bound, upper bound, and name.
  ''' </summary>
  ''' <param name="domain">The set of domains on which this variable may take a value.</param>
  ''' <param name="lower_bound">The numeric lower bound for this variable.</param>
  ''' <param name="upper_bound">The numeric upper bound for this variable.</param>
  ''' <param name="name">The unique name associated with this variable.
  ''' The model will reject a variable with the same name as any other associated
  ''' with it</param>
  Friend Sub New(ByVal domain As SolverInterface.DecisionDomain, ByVal lower_bound As Double, ByVal upper_bound As Double, Optional ByVal name As String = "")
    ' Double.MaxValue marks the variable as unsolved. Compare against NoAssignedValue rather
    ' than zero.
    Me.CurrentValue = DecisionVariable.NoAssignedValue

    ' Domain and bounds are stored as given. They stay settable after construction.
    Me.Domain = domain
    Me.LowerBound = lower_bound
    Me.UpperBound = upper_bound
    ' The name defaults to the empty string when none is passed.
    Me.Name = name
  End Sub

#Region "Solver properties"
  Public Property Domain() As SolverInterface.DecisionDomain
  Public Property LowerBound() As Double
  Public Property UpperBound() As Double

  ''' <summary>
  ''' The name associated with this variable in an exported lp/mps file for a solver.
  ''' </summary>
  Public Property Name() As String
#End Region


  ''' <summary>
  ''' The numeric term associated with this variable is zero.
  ''' </summary>
  Public Overrides ReadOnly Property NumericTerm() As Double
    Get
      ' A lone variable contributes no constant to an expression.
      Return 0
    End Get
  End Property

  ''' <summary>
  ''' Returns an enumeration iterating over a sequence containing this variable
  ''' and a 1 coefficient.
  ''' </summary>
  Public Overrides ReadOnly Property VariableCoefficients() As IEnumerable(Of KeyValuePair(Of DecisionVariable, Double))
    Get
      ' A new one-element array on every read, so the variable acts as the term 1·x.
      Return {New KeyValuePair(Of DecisionVariable, Double)(Me, 1)}
    End Get
  End Property

  ''' <summary>
  ''' Indicates the value that is assigned to this variable.
  ''' This value is mainly for user convenience, but is set by the
  ''' framework in the main executable when a model's variables are assigned.
  ''' </summary>
  Public Property CurrentValue As Double
End Class
