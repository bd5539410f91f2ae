' Converts an object to a requested type by reflection, working recursively. A value that is
' already assignable passes through unchanged. Otherwise the value is split into parts (array
' elements, or public property values), each part is converted in turn, and the target is built
' from those parts. TypeConstructor decides how a target is built and which part types it needs,
' while PropertySplitter reads the parts from a source. Both are cached per Type in module-level
' dictionaries that also keep Nothing for types that can't be handled.
Option Strict On
Imports System.Reflection

Public Module ConversionHelper
    Private _propSplitters As New Dictionary(Of Type, PropertySplitter)
    Private _typeConstructors As New Dictionary(Of Type, TypeConstructor)

    Private Function GetValueSplitter(type As Type) As PropertySplitter
        Dim ps As PropertySplitter = Nothing

        If Not _propSplitters.TryGetValue(type, ps) Then
            Dim props = type.GetProperties()
            If props.Length > 0 Then
                ps = New PropertySplitter(props)
            End If
            ' Stored even when Nothing, so a type without public properties is found in the cache
            ' next time and still yields Nothing.
            _propSplitters(type) = ps
        End If

        Return ps
    End Function

    Private Function GetTypeConstructor(target_type As Type) As TypeConstructor
        Dim tc As TypeConstructor = Nothing

        If Not _typeConstructors.TryGetValue(target_type, tc) Then
            ' Create may return Nothing; that result is cached too, so SplitType and
            ' ConstructFromArgs both see Nothing for the type.
            tc = TypeConstructor.Create(target_type)
            _typeConstructors(target_type) = tc
        End If

        Return tc
    End Function

    Private Function GetTypeSplitter(type As Type) As TypeConstructor
        ' Returns the same cached object as GetTypeConstructor, so the argument types read in
        ' SplitType and the construction in ConstructFromArgs come from one TypeConstructor.
        Return GetTypeConstructor(type)
    End Function


    ''' <summary>
    ''' Returns the default of T when TryConvert fails or when arg is Nothing; a failure is not
    ''' signalled in any other way.
    ''' </summary>
    Public Function Convert(Of T)(arg As Object) As T
        Dim conv_val As T = Nothing

        If TryConvert(GetType(T), arg) Then
            conv_val = CType(arg, T)
        End If

        Return conv_val
    End Function

    ''' <summary>
    ''' arg is ByRef: on success it holds the converted object, which is how Convert and the
    ''' recursive calls on split_args(i) receive their results. Returns False when the target can't
    ''' be built, the source can't be split, or the part counts differ.
    ''' </summary>
    Private Function TryConvert(target_type As Type, ByRef arg As Object) As Boolean
        ' Nothing is passed through as is; GetType on it would throw.
        If arg Is Nothing Then
            Return True
        End If
        If target_type.IsAssignableFrom(arg.GetType()) Then
            Return True ' No conversion necesary
        End If

        Dim types As Type() = SplitType(target_type)
        If types Is Nothing Then
            Return False ' fail out
        End If

        ' construct conversion object from arguments
        Dim split_args = SplitValue(arg)

        If split_args Is Nothing Then
            Return False
        End If

        Dim num_args As Integer = types.Length
        ' Parts pair with argument types by position only, so the i-th element or property value
        ' must suit the i-th constructor parameter or writable property.
        If split_args.Length <> num_args Then
            Return False
        End If

        ' recursively convert split arguments to appropriate types
        For i As Integer = 0 To num_args - 1
            ' Passing split_args(i) ByRef replaces each element in place, so the array given to
            ' ConstructFromArgs holds converted parts. Example: {1, "a"} to Tuple(Of Integer,
            ' String) gives types {Integer, String}, both parts pass as assignable, and the tuple
            ' constructor receives them.
            If Not TryConvert(types(i), split_args(i)) Then
                Return False ' fail out
            End If
        Next

        arg = ConstructFromArgs(target_type, split_args)
        Return True
    End Function

    Private Function ConstructFromArgs(target_type As Type, args As Object()) As Object
        Dim tc As TypeConstructor = GetTypeConstructor(target_type)
        If tc Is Nothing Then
            Return Nothing
        End If

        Return tc.ConstructFromArguments(args)
    End Function

    Private Function SplitType(type As Type) As Type()
        Dim splitter As TypeConstructor = GetTypeSplitter(type)
        If splitter Is Nothing Then
            Return Nothing
        End If

        Return splitter.ArgumentTypes()
    End Function

    Private Function SplitValue(val As Object) As Object()
        ' Arrays are split into their elements, copied into an Object array in index order,
        ' instead of by their properties.
        If val.GetType().IsArray Then ' special case for arrays
            Dim arr As Array = DirectCast(val, Array)
            Dim n_elem As Integer = arr.Length
            Dim vals(0 To n_elem - 1) As Object
            For i As Integer = 0 To n_elem - 1
                vals(i) = arr.GetValue(i)
            Next
            Return vals
        End If

        ' Any other value is split by all public properties of its runtime type, in the order
        ' GetProperties returns them.
        Dim splitter As PropertySplitter = GetValueSplitter(val.GetType())
        If splitter Is Nothing Then
            Return Nothing
        End If

        Return splitter.Split(val)
    End Function

    Private Class PropertySplitter
        Private _props() As PropertyInfo

        Public Sub New(props() As PropertyInfo)
            _props = props
        End Sub

        ''' <summary>
        ''' Reads every stored property from in_obj into an array of the same length and order; a
        ''' splitter is only created for types with at least one property.
        ''' </summary>
        Public Function Split(in_obj As Object) As Object()
            Dim n_args As Integer = _props.Length - 1
            Dim out_obj(0 To n_args) As Object

            For i As Integer = 0 To n_args
                out_obj(i) = _props(i).GetValue(in_obj)
            Next

            Return out_obj
        End Function
    End Class

    Private Class TypeConstructor
        Private _type As Type
        Private _ctor As TypeConstructionDelegate
        Private _subTypes() As Type

        Private _properties() As PropertyInfo

        ''' <summary>
        ''' Prefers the first public constructor that takes parameters. Only when there is none does
        ''' it fall back to writable, non-indexed properties set after a parameterless creation.
        ''' Returns Nothing when neither is available, which makes TryConvert fail.
        ''' </summary>
        Public Shared Function Create(type As Type) As TypeConstructor
            Dim ctors = type.GetConstructors()
            Dim best_ctor = ctors.FirstOrDefault(
                Function(c)
                    Return c.GetParameters().Length > 0
                End Function)

            If best_ctor IsNot Nothing Then
                Return New TypeConstructor(type, best_ctor)
            End If

            Dim props = type.GetProperties().Where(
                Function(p) p.CanWrite AndAlso p.GetIndexParameters().Length = 0).ToArray()
            If props.Length > 0 Then
                Return New TypeConstructor(type, props)
            End If

            Return Nothing
        End Function

        ' constructor for constructor-based construction
        Private Sub New(type As Type, ctor As ConstructorInfo)
            _type = type
            With ctor
                _subTypes = .GetParameters().Select(
                    Function(p) p.ParameterType).ToArray()
                ' ConstructorInfo.Invoke(Object()) matches TypeConstructionDelegate, so
                ' construction becomes a direct call with the converted parts as parameters.
                _ctor = AddressOf .Invoke
            End With
        End Sub

        ' constructor for property-based vaue-type construction
        Private Sub New(type As Type, props() As PropertyInfo)
            _type = type
            _properties = props
            With props
                _subTypes = .Select(
                    Function(p)
                        Return p.PropertyType
                    End Function).ToArray()
            End With

            If type.IsValueType() Then
                _ctor = AddressOf InvokeStructPropertyPseudoConstructor
            Else
                _ctor = AddressOf InvokeClassPropertyPseudoConstructor
            End If
        End Sub

        Public Function ArgumentTypes() As Type()
            Return _subTypes
        End Function

        Private Delegate Function TypeConstructionDelegate(obj_array() As Object) As Object

        Public Function ConstructFromArguments(args() As Object) As Object
            Return _ctor(args)
        End Function

        Private Function InvokeStructPropertyPseudoConstructor(obj_array() As Object) As Object
            ' The struct is kept boxed as ValueType so each SetValue changes that same box and the
            ' returned value carries every property.
            Dim vt As ValueType = DirectCast(Activator.CreateInstance(_type), ValueType)
            Dim n_elem = _properties.Length() - 1
            For i As Integer = 0 To n_elem
                _properties(i).SetValue(vt, obj_array(i))
            Next

            Return vt
        End Function

        Private Function InvokeClassPropertyPseudoConstructor(obj_array() As Object) As Object
            ' Activator.CreateInstance(Type) requires the class to have a public parameterless
            ' constructor.
            Dim obj As Object = Activator.CreateInstance(_type)
            Dim n_elem = _properties.Length() - 1
            For i As Integer = 0 To n_elem
                _properties(i).SetValue(obj, obj_array(i))
            Next

            Return obj
        End Function
    End Class

End Module
