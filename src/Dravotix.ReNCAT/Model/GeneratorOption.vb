' Describes one generator choice by its cost and capacity, with an optional name and tag. When a
' tag is set it alone decides equality and hashing; otherwise cost and capacity do.
Namespace Model
    Public Structure GeneratorOption
        Implements IEquatable(Of GeneratorOption)

        Public ReadOnly Cost As Decimal
        Public ReadOnly GenerationCapacity As Double
        Private _name As String
        Public ReadOnly Tag As Object

        ''' <summary>
        ''' With an empty name and no tag, Name falls back to the capacity text and equality
        ''' compares cost and capacity.
        ''' </summary>
        Public Sub New(cost As Decimal, capacity As Double)
            Me.New(String.Empty, cost, capacity, Nothing)
        End Sub

        Public Sub New(name As String, cost As Decimal, capacity As Double, tag As Object)
            Me.Cost = cost
            Me.GenerationCapacity = capacity
            Me._name = name
            Me.Tag = tag
        End Sub

        Public ReadOnly Property Name As String
            Get
                ' Example: no name and a capacity of 250 gives "250 kW".
                If Not String.IsNullOrEmpty(_name) Then Return _name
                Return $"{GenerationCapacity} kW"
            End Get
        End Property


        Public Shared Operator =(opt1 As GeneratorOption, opt2 As GeneratorOption) As Boolean
            ' An untagged option equals only another untagged option with the same cost and
            ' capacity.
            If opt1.Tag Is Nothing Then
                Return opt2.Tag Is Nothing AndAlso
                        opt1.Cost = opt2.Cost AndAlso
                        opt1.GenerationCapacity = opt2.GenerationCapacity
            End If

            ' Tagged options compare by tag alone, ignoring cost and capacity, and a tagged option
            ' never equals an untagged one.
            Return (opt2.Tag IsNot Nothing) AndAlso opt1.Tag.Equals(opt2.Tag)
        End Operator

        Public Shared Operator <>(opt1 As GeneratorOption, opt2 As GeneratorOption) As Boolean
            Return Not (opt1 = opt2)
        End Operator

        Public Overloads Function Equals(other As GeneratorOption) As Boolean Implements IEquatable(Of GeneratorOption).Equals
            Return Me = other
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is GeneratorOption AndAlso CType(obj, GeneratorOption) = Me
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' The hash follows the same rule as equality, the tag's hash when tagged and otherwise
            ' the hash of the cost and capacity pair, so equal options hash alike.
            Return If(Tag?.GetHashCode(),
                    (Cost, GenerationCapacity).GetHashCode())
        End Function
    End Structure
End Namespace
