' Provides Define helpers that build a template or a set of decision variables and assign it to
' the caller's variable through ByRef, replacing whatever that variable held.
Imports Dravotix.ANOMLE.SolverInterface

Namespace ModelingTemplates
Public Module Extensions

    Public Sub Define(Of T)(
                                    ByRef expr As ExpressionTemplate(Of T),
                                    ByVal indices As ISet(Of T),
                                    ByVal pattern As Func(Of T, LinearExpression)
                                    )

        expr = New ExpressionTemplate(Of T)(indices, pattern)
    End Sub

    Public Sub Define(Of IndexT)(
                                ByRef variable_set As IndexedSet(Of IndexT, DecisionVariable),
                                ByVal name As String,
                                ByVal domain As DecisionDomain,
                                ByVal index As IEnumerable(Of IndexT),
                                ByVal lower_bound As Func(Of IndexT, Double),
                                ByVal upper_bound As Func(Of IndexT, Double),
                                Optional ByVal suffix_generator As Func(Of IndexT, String) = Nothing
                                )

        ' Without a suffix generator, the one returned by IndexStringGenerators.Sequential with
        ' argument 0 is used.
        If suffix_generator Is Nothing Then
            suffix_generator = IndexStringGenerators.Sequential(Of IndexT)(0)
        End If

        variable_set = New IndexedSet(Of IndexT, DecisionVariable)
        For Each t As IndexT In index
            ' Each index element gets its own variable named as name plus its suffix, with bounds
            ' computed from that element; the bound functions run once per element, in the order
            ' the index yields them.
            variable_set.SetValue(t, New DecisionVariable(domain, lower_bound(t), upper_bound(t), name & suffix_generator(t)))
        Next

    End Sub

End Module
End Namespace
