' Translates between the model's DecisionVariable objects and the integer-indexed form an ISolver
' works with. SolverPopulator.PopulateSolver numbers the model's variables in iteration order. It
' sends the variables, constraints, power constraints, removeable constraints and objective to the
' solver, then returns the variable-to-index map. UpdateSolver extends an existing map with only
' what the model holds since its bookmark. After solving, ResultsExtractor uses the same map to
' read values back by index, into the variables or into a dictionary, and can evaluate expressions
' from that dictionary.
Imports System
Imports System.Collections.Generic
Imports Dravotix.ANOMLE.SolverInterface

Public Class ResultsExtractor
	''' <summary>
	''' Read results from the solver_interface and save them to the {Var, Parameter, ...}.CurrentValue values.
	''' </summary>
	''' <param name="model">
	''' the Model object
	''' </param>
	''' <param name="solver">
	''' the solver_interface
	''' </param>
	''' <param name="variableMap">
	''' index of each variable to its index in the solver.
	''' </param>
	''' <remarks>
	''' If solver.HasResults is false, nothing happens.
	''' </remarks>
	Public Shared Sub SaveResultsToVariables(ByVal model As Model, ByVal solver As Dravotix.ANOMLE.SolverInterface.ISolver, ByVal variableMap As IReadOnlyDictionary(Of DecisionVariable, Integer))
		If solver.HasResults Then
			For Each var In model.Variables
				' Every model variable must be a key in variableMap or the lookup throws; a map
				' from PopulateSolver covers all of them.
				var.CurrentValue = solver.Evaluate(variableMap(var))
			Next
		End If
	End Sub

	''' <summary>
	''' Read results from the solver_interface and save them to valueMap
	''' </summary>
	''' <param name="solver">
	''' The solver interface
	''' </param>
	''' <param name="variableMap">
	''' mapping of variable to its index in the solver
	''' </param>
	''' <param name="valueMap">
	''' a dictionary (brand-new or to be updated) that maps each decision variable to its value in the solver
	''' </param>
	''' <remarks>
	''' If solver.HasResults is false, nothing happens.
	''' </remarks>
	Public Shared Sub SaveResultsToMap(ByVal solver As Dravotix.ANOMLE.SolverInterface.ISolver, ByVal variableMap As IReadOnlyDictionary(Of DecisionVariable, Integer), ByVal valueMap As IDictionary(Of DecisionVariable, Double))
		If solver.HasResults Then
			' Iterates the map rather than the model, so only mapped variables are written.
			' Existing entries in valueMap are overwritten and other entries are left as they
			' were.
			For Each kvp In variableMap
				valueMap(kvp.Key) = solver.Evaluate(kvp.Value)
			Next
		End If
	End Sub

	''' <summary>
	''' Calculate a LinearExpression's value using a dictionary value map
	''' </summary>
	''' <param name="expr">
	''' The expression
	''' </param>
	''' <param name="valueMap">
	''' Values for all of the decision variables in the expression.
	''' </param>
	''' <returns>
	''' The expression's value
	''' </returns>
	Public Shared Function EvaluateExpressionFromMap(ByVal expr As LinearExpression, ByVal valueMap As IDictionary(Of DecisionVariable, Double)) As Double
		' Starts from the constant term and adds coefficient times value for each variable. For
		' example, NumericTerm 2 with coefficients {x:3} and x=4 gives 2+3*4=14. A variable
		' missing from valueMap throws.
		Dim value As Double = expr.NumericTerm
		For Each kvp In expr.VariableCoefficients
			value += valueMap(kvp.Key) * kvp.Value
		Next
		Return value
	End Function
End Class

Public Class SolverPopulator
	''' <summary>
	''' Lets the solver read a LinearExpression keyed by integer index instead of DecisionVariable
	''' without copying its coefficients.
	''' </summary>
	Private Class IndexedLinearExpression
		Implements ILinearExpression
		Private _expr As LinearExpression
		Private _map As IReadOnlyDictionary(Of DecisionVariable, Integer)

		Public Sub New(ByVal expr As LinearExpression, ByVal indexMap As IReadOnlyDictionary(Of DecisionVariable, Integer))
			_expr = expr
			_map = indexMap
		End Sub

		Public ReadOnly Property NumericTerm As Double Implements ILinearExpression.NumericTerm
			Get
				Return _expr.NumericTerm
			End Get
		End Property

		Public ReadOnly Property VariableCoefficients As IEnumerable(Of KeyValuePair(Of Integer, Double)) Implements ILinearExpression.VariableCoefficients
			Get
				' The query is deferred, so index lookups run each time the solver enumerates the
				' coefficients. By then, every variable in the expression must be in the map or
				' enumeration throws.
				Return From kvp In _expr.VariableCoefficients
					   Let index = _map(kvp.Key)
					   Select New KeyValuePair(Of Integer, Double)(index, kvp.Value)
			End Get
		End Property
	End Class

	''' <summary>
	''' Same adaptation as IndexedLinearExpression, applied to an ExpressionTerm.
	''' </summary>
	Private Class IndexedExpressionTerm
		Implements ILinearExpression
		Private _expr As ExpressionTerm
		Private _map As IReadOnlyDictionary(Of DecisionVariable, Integer)

		Public Sub New(ByVal expr As ExpressionTerm, ByVal indexMap As IReadOnlyDictionary(Of DecisionVariable, Integer))
			_expr = expr
			_map = indexMap
		End Sub

		Public ReadOnly Property NumericTerm As Double Implements ILinearExpression.NumericTerm
			Get
				Return _expr.NumericTerm
			End Get
		End Property

		Public ReadOnly Property VariableCoefficients As IEnumerable(Of KeyValuePair(Of Integer, Double)) Implements ILinearExpression.VariableCoefficients
			Get
				Return From kvp In _expr.VariableCoefficients
					   Let index = _map(kvp.Key)
					   Select New KeyValuePair(Of Integer, Double)(index, kvp.Value)
			End Get
		End Property
	End Class

	Public Shared Function PopulateSolver(ByVal model As Model, ByVal solver As Dravotix.ANOMLE.SolverInterface.ISolver) As IDictionary(Of DecisionVariable, Integer)
		' Indices follow model.Variables iteration order: the first variable gets 0, the second 1,
		' and so on. This matches the order in which they are added to the solver, so the solver's
		' position n and the map agree.
		Dim indexMap As New Dictionary(Of DecisionVariable, Integer)(model.Variables.Count)
		' Each group is bracketed by Begin/End calls. Variables come first, so that every
		' constraint and the objective can refer to indices that already exist in the solver.
		solver.DecisionVariablesBegin(model.Variables.Count)
		Dim index As Integer = 0
		For Each var In model.Variables
			solver.AddDecisionVariable(var.Domain, var.Name, var.LowerBound, var.UpperBound, var.CurrentValue)
			indexMap.Add(var, index)
			index += 1
		Next
		solver.DecisionVariablesEnd()
		solver.ConstraintsBegin()
		For Each constr In model.Constraints
			solver.AddConstraint(New IndexedLinearExpression(constr.Expression.LeftExpression, indexMap), constr.Expression.Sense, New IndexedLinearExpression(constr.Expression.RightExpression, indexMap))
		Next
		For Each constr In model.PowerConstraints
			' Power constraints pass two variable indices plus the power and options directly,
			' rather than an indexed expression.
			solver.AddPowerConstraint(indexMap(constr.ResultVar), indexMap(constr.PowerVar), constr.Power, constr.OptionsString)
		Next
		solver.ConstraintsEnd()
		solver.RemoveableConstraintsBegin()
		For Each constr In model.RemoveableConstraints
			solver.AddRemoveableConstraint(New IndexedLinearExpression(constr.Expression.LeftExpression, indexMap), constr.Expression.Sense, New IndexedLinearExpression(constr.Expression.RightExpression, indexMap))
		Next
		solver.RemoveableConstraintsEnd()
		solver.SetObjective(New IndexedLinearExpression(model.ObjectiveExpression, indexMap), model.ObjectiveSense)
		Return indexMap
	End Function

	''' <summary>
	''' Incremental counterpart of PopulateSolver: new variables are numbered from the map's current
	''' Count. For example, a map with 5 entries gives the next new variable index 5. This assumes
	''' the map holds exactly the variables already in the solver, numbered 0 to Count-1. The
	''' caller's dictionary is mutated and returned; Nothing starts an empty map.
	''' </summary>
	Public Shared Function UpdateSolver(ByVal model As Model, ByVal solver As Dravotix.ANOMLE.SolverInterface.ISolver, ByVal variableIndexMap As Dictionary(Of DecisionVariable, Integer)) As IDictionary(Of DecisionVariable, Integer)
		If (variableIndexMap Is Nothing) Then
			variableIndexMap = New Dictionary(Of DecisionVariable, Integer)()
		End If
		solver.DecisionVariablesBegin(0)
		Dim index As Integer = variableIndexMap.Count
		For Each var In model.VariablesSinceBookmark
			solver.AddDecisionVariable(var.Domain, var.Name, var.LowerBound, var.UpperBound, var.CurrentValue)
			' Add throws if a variable since the bookmark is already in the map.
			variableIndexMap.Add(var, index)
			index += 1
		Next
		solver.DecisionVariablesEnd()
		' Clearing happens before the new removeable constraints are added, so those added since
		' the bookmark are the ones left in the solver.
		If model.RemoveableConstraintsClearedSinceBookmark Then
			solver.ClearRemoveableConstraints()
		End If
		solver.ConstraintsBegin()
		For Each constr In model.ConstraintsSinceBookmark
			solver.AddConstraint(New IndexedLinearExpression(constr.Expression.LeftExpression, variableIndexMap), constr.Expression.Sense, New IndexedLinearExpression(constr.Expression.RightExpression, variableIndexMap))
		Next
		For Each constr In model.PowerConstraintsSinceBookmark
			solver.AddPowerConstraint(variableIndexMap(constr.ResultVar), variableIndexMap(constr.PowerVar), constr.Power, constr.OptionsString)
		Next
		solver.ConstraintsEnd()
		solver.RemoveableConstraintsBegin()
		For Each constr In model.RemoveableConstraintsSinceBookmark
			solver.AddRemoveableConstraint(New IndexedLinearExpression(constr.Expression.LeftExpression, variableIndexMap), constr.Expression.Sense, New IndexedLinearExpression(constr.Expression.RightExpression, variableIndexMap))
		Next
		solver.RemoveableConstraintsEnd()
		' The objective is sent again on every update, whether or not it changed.
		solver.SetObjective(New IndexedLinearExpression(model.ObjectiveExpression, variableIndexMap), model.ObjectiveSense)
		Return variableIndexMap
	End Function

	''' <summary>
	''' Lets callers build solver expressions with the same index map, for example for extra
	''' constraints.
	''' </summary>
	Public Shared Function ToSolverExpression(ByVal expr As LinearExpression, ByVal indexMap As IReadOnlyDictionary(Of DecisionVariable, Integer)) As ILinearExpression
		Return New IndexedLinearExpression(expr, indexMap)
	End Function

	Public Shared Function ToSolverExpression(ByVal expr As ExpressionTerm, ByVal indexMap As IReadOnlyDictionary(Of DecisionVariable, Integer)) As ILinearExpression
		Return New IndexedExpressionTerm(expr, indexMap)
	End Function
End Class
