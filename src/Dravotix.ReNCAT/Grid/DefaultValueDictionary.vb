Namespace Grid
    ''' <summary>
    ''' A dictionary whose missing keys take the value the factory computes for them. The computed
    ''' value is stored, so later reads of that key return the same object.
    ''' </summary>
    Friend Class DefaultValueDictionary(Of KeyT, ValueT)
        Private ReadOnly _values As New Dictionary(Of KeyT, ValueT)
        Private ReadOnly _factory As Func(Of KeyT, ValueT)

        Public Sub New(factory As Func(Of KeyT, ValueT))
            _factory = factory
        End Sub

        Default Public ReadOnly Property Item(key As KeyT) As ValueT
            Get
                Dim value As ValueT = Nothing
                If Not _values.TryGetValue(key, value) Then
                    value = _factory(key)
                    _values(key) = value
                End If
                Return value
            End Get
        End Property
    End Class
End Namespace
