' Describes one way to raise a power line's capacity for a cost, where an optional tag, when set,
' alone decides equality.
Namespace Model
    Public Structure LineUpgradeOption
        Public Line As PowerLine
        Public Cost As Decimal
        Public Capacity As Double
        Public Tag As Object

        Public Sub New(line As PowerLine, cost As Decimal, capacity As Double)
            Me.Line = line
            Me.Cost = cost
            Me.Capacity = capacity
        End Sub

        Public Sub New(line As PowerLine, cost As Decimal, capacity As Double, tag As Object)
            ' Chains to the three-argument constructor and then sets the tag; without this
            ' overload Tag stays Nothing.
            Me.New(line, cost, capacity)
            Me.Tag = tag
        End Sub

        Public Shared Operator =(opt1 As LineUpgradeOption, opt2 As LineUpgradeOption) As Boolean
            If opt1.Tag Is Nothing Then
                ' For untagged options the line is matched by reference, so two different line
                ' objects never match even when their cost and capacity agree.
                Return opt2.Tag Is Nothing AndAlso
                        opt1.Line Is opt2.Line AndAlso
                        opt1.Cost = opt2.Cost AndAlso
                        opt1.Capacity = opt2.Capacity
            End If

            ' Tagged options compare by tag only, so even the line is ignored.
            Return (opt2.Tag IsNot Nothing) AndAlso opt1.Tag.Equals(opt2.Tag)
        End Operator

        Public Shared Operator <>(opt1 As LineUpgradeOption, opt2 As LineUpgradeOption) As Boolean
            Return Not (opt1 = opt2)
        End Operator
    End Structure
End Namespace
