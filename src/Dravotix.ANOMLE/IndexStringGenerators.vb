Imports System.Collections.Generic
Imports System.Reflection
Imports System.Text

''' <summary>
''' Index generators turn a model key into a name string. Every generated piece starts with "#",
''' so pieces can be joined and still read apart.
''' </summary>
Public Module IndexStringGenerators
#Region "Implementation details"
  ' ----------------------------------------------
  ' We will implement this generic method by calling a
  ' non-generic one by way of the IntDataIndexGenerator class.
  ' There is an unbelievably irritating compiler bug in C# where
  ' a private nested generic class in a generic class cannot
  ' be instantiated based on the type information in the outer generic type.
  ' See https://connect.microsoft.com/VisualStudio/feedback/details/352847/private-nested-generic-class-cannot-be-instantiated-within-a-generic-method
  ' as of Visual Studio 2008.
  ' 
  ' Because I want this method to be generic to catch
  ' programmer errors like invoking this method on a class
  ' that does not contain int data, but I still want this to
  ' work, we have to work around the compiler bug by first invoking
  ' a nongeneric method to create the index generator.
  ' ----------------------------------------------

  ''' <summary>
  ''' Determines whether a given accessible type contains only
  ''' integer public instance properties and/or fields.
  ''' </summary>
  Private Function IsIntDataOnly(type As Type) As Boolean
    ' Integer and UInteger are the leaf cases that stop the recursion over tuple items and
    ' members.
    If (type Is GetType(Integer)) OrElse (type Is GetType(UInteger)) Then Return True
    ' Are we dealing with a tuple type?
    If type.IsGenericType Then
      ' Generic type names carry a backtick and an arity suffix, such as "Tuple`2". Cutting at
      ' the backtick matches tuples of any arity.
      Dim name As String = type.Name.Substring(0, type.Name.IndexOf("`"c))
      If name = "ValueTuple" OrElse name = "Tuple" Then
        ' Every type argument must itself be int data, so a tuple of Integer and String is
        ' rejected.
        For Each subType In type.GetGenericArguments
          If Not IsIntDataOnly(subType) Then Return False
        Next
        Return True
      End If
    End If
    ' Stays False for a type with no public instance data, which is then rejected and gets
    ' sequential indices.
    Dim foundProperty As Boolean = False
    For Each iProp In type.GetProperties()
      Dim accessors = iProp.GetAccessors()
      ' GetProperties() also returns static properties. Only those whose first accessor is an
      ' instance method count.
      If accessors.Length >= 1 AndAlso Not accessors.First.IsStatic Then
        foundProperty = True
        ' To be int data, it must look like it returns int data.
        If Not IsIntDataOnly(iProp.PropertyType) Then Return False
      End If
    Next
    ' Any public instance field counts as data, so ValueTuple, which exposes its items as
    ' fields, qualifies here.
    For Each iField In type.GetFields(BindingFlags.Public Or BindingFlags.Instance)
      foundProperty = True
      ' To be int data, it must look like it returns int data.
      If Not IsIntDataOnly(iField.FieldType) Then Return False
    Next
    ' there needs to be public instance data here, or no one bothers
    ' using this generator!

    Return foundProperty
  End Function

  ''' <summary>
  ''' Helper class to fill in type data for FromIntegerData
  ''' </summary>
  Private Class IntDataIndexGenerator(Of T)
    ''' <summary>
    ''' One Generator per closed type T, built on first use and shared by every function that
    ''' GeneratorFunction returns.
    ''' </summary>
    Private Shared _impl As New Generator(GetType(T))

    ''' <summary>
    ''' Mirrors the public instance members of a type recursively. An Integer member gets no
    ''' nested generator and is printed directly.
    ''' </summary>
    Private Class Generator
      Private _props As PropertyInfo()
      Private _propGenerators As Generator()
      Private _fields As FieldInfo()
      Private _fieldGenerators As Generator()
      Private _printSelf As Boolean = False

      Public Sub New(ByVal type As Type)
        ' Anything real?
        If type Is GetType(Integer) OrElse type Is GetType(UInteger) Then
          _printSelf = True
          Return
        End If

        ' deal with properties
        Dim props As PropertyInfo() = type.GetProperties(BindingFlags.Instance Or BindingFlags.Public)
        _props = props
        ' Parallel to _props by index. A Nothing entry means the member's value is printed
        ' directly.
        _propGenerators = New Generator(props.Length - 1) {}
        Dim ix As Integer = 0
        For Each prop In props
          If prop.PropertyType IsNot GetType(Integer) Then
            ' Non-Integer members get their own Generator, which recurses down to Integer
            ' leaves.
            _propGenerators(ix) = New Generator(prop.PropertyType)
          End If
          ix += 1
        Next

        ' deal with fields
        Dim fields As FieldInfo() = type.GetFields(BindingFlags.Instance Or BindingFlags.Public)
        _fields = fields
        _fieldGenerators = New Generator(fields.Length - 1) {}
        ix = 0
        For Each field In fields
          If field.FieldType IsNot GetType(Integer) Then
            _fieldGenerators(ix) = New Generator(field.FieldType)
          End If
          ix += 1
        Next
      End Sub

      ''' <summary>
      ''' Example: a Tuple(Of Integer, Integer) holding (3, 7) yields "#3#7", with the pieces
      ''' joined in reflection order.
      ''' </summary>
      Public Function MakeIndexString(ByVal obj As Object) As String
        If _printSelf Then
          Return "#" & obj.ToString()
        Else
          Dim sb As New StringBuilder()
          For i As Integer = 0 To _props.Length - 1
            Dim val = _props(i).GetValue(obj)
            Dim toappend As String = If(_propGenerators(i) IsNot Nothing AndAlso val IsNot Nothing,
                         _propGenerators(i).MakeIndexString(val),
                         If(val IsNot Nothing, "#" & val.ToString(), ""))
            ' A Nothing member gives an empty piece and adds no "#", so it leaves no trace in
            ' the string.
            If Not String.IsNullOrEmpty(toappend) Then
              sb.Append(toappend)
            End If
          Next

          For i As Integer = 0 To _fields.Length - 1
            Dim val = _fields(i).GetValue(obj)
            Dim toappend As String = If(_fieldGenerators(i) IsNot Nothing AndAlso val IsNot Nothing,
                         _fieldGenerators(i).MakeIndexString(val),
                         If(val IsNot Nothing, "#" & val.ToString(), ""))
            If Not String.IsNullOrEmpty(toappend) Then
              sb.Append(toappend)
            End If
          Next

          Return sb.ToString()
        End If
      End Function

    End Class

    Public Shared ReadOnly Property GeneratorFunction() As Func(Of T, String)
      Get
        ' Each call builds a new delegate, but all of them share the same cached _impl.
        Return Function(obj As T) _impl.MakeIndexString(obj)
      End Get
    End Property
  End Class
#End Region

#Region "Public Interface"
  ''' <summary>
  ''' Default index generator function for a model object type.  If the
  ''' type T is composed entirely of int data (including tuples of int data),
  ''' the index string is built from that data; otherwise sequential
  ''' indices are generated.
  ''' </summary>
  ''' <typeparam name="T">Object type to generate default for.</typeparam>
  Public Function DefaultForType(Of T)() As Func(Of T, String)
    ' Types that fail the int-data check fall back to numbering items in call order.
    If IsIntDataOnly(GetType(T)) Then Return FromIntegerData(Of T)()
    Return Sequential(Of T)()
  End Function

  ''' <summary>
  ''' Generates null index strings.
  ''' </summary>
  ''' <typeparam name="T">Object type to generate null index strings for.</typeparam>
  Public Function NullIndexGenerator(Of T)() As Func(Of T, String)
    ' Every object maps to the same empty string, so names from this generator never tell items
    ' apart.
    Return Function(obj As T) String.Empty
  End Function

  ''' <summary>
  ''' Generates new sequential numerical indices for each item enumerated by the
  ''' input enumerator.
  ''' </summary>
  ''' <typeparam name="T">Object type to generate default for.</typeparam>
  ''' <param name="start">The integer start value for the index sequence.  Defaults to 0.</param>
  Public Function Sequential(Of T)(Optional ByVal start As Integer = 0) As Func(Of T, String)
    ' The count keeps the last value below Int32.MaxValue. A start of 0 yields #0 through
    ' #2147483646.
    Dim cnt As IEnumerator(Of Integer) = Enumerable.Range(start, CInt(Math.Min(CLng(Int32.MaxValue) - start, CLng(Int32.MaxValue)))).GetEnumerator()
    ' The enumerator is captured, so each call advances one shared counter. Separate Sequential
    ' calls count independently. Once the counter runs out, every call gives "#err".
    Return CType(Function(obj) If(cnt.MoveNext(), String.Format("#{0}", cnt.Current), "#err"), Func(Of T, String))
  End Function

  ''' <summary>
  ''' Generates index string for item by calling its ToString() method.
  ''' </summary>
  ''' <typeparam name="T">Object type to generate default for.</typeparam>
  Public Function ToString(Of T)() As Func(Of T, String)
    ' Nothing maps to "##", so it differs from an object whose ToString is empty, which gives
    ' "#".
    Return Function(obj As T) If(obj Is Nothing, "##", String.Format("#{0}", obj))
  End Function

  ''' <summary>
  ''' Gets best index generator on a type that contains only integer data.
  ''' </summary>
  Public Function FromIntegerData(Of T)() As Func(Of T, String)
    ' Skips the IsIntDataOnly check that DefaultForType performs.
    Return IntDataIndexGenerator(Of T).GeneratorFunction
  End Function
#End Region
End Module
