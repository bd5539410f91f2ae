' Reads Gurobi constants and enum members by name through reflection, so code built against one
' Gurobi library can run against another whose fields differ. Each lookup returns a sentinel when
' the field is absent: Int32.MinValue for integers and enums, Double.MinValue for doubles, and
' Nothing for chars.
Imports Gurobi

Public Class VersionCompatibility

    ''' <summary>
    ''' Determine whether running gurobi can support particular constant.
    ''' </summary>
    Public Shared Function GetIntegerFieldValue(containingType As Type, name As String) As Integer
        Dim fi As Reflection.FieldInfo = containingType.GetField(name)
        If fi IsNot Nothing Then
            Return CInt(fi.GetValue(Nothing))
        Else
            Return Int32.MinValue
        End If
    End Function

    ''' <summary>
    ''' Also true when the field is missing, because the Int32.MinValue sentinel then differs from
    ''' value, unless value is itself Int32.MinValue.
    ''' </summary>
    Public Shared Function DidEnumValueChange(enumType As Type, name As String, value As Integer) As Boolean
        Return Not (GetIntegerFieldValue(enumType, name) = value)
    End Function

    Public Shared Function GetVersionSafeEnum(Of T As Structure)(fieldName As String) As T
        Dim fi As Reflection.FieldInfo = GetType(T).GetField(fieldName)
        If fi IsNot Nothing Then
            Return CType(fi.GetValue(Nothing), T)
        Else
            ' Boxing first lets the integer sentinel unbox into an enum type T whose underlying
            ' type is Int32.
            Return CType(CObj(Int32.MinValue), T)
        End If
    End Function


    Public Shared Function GetGrbIntConstant(constName As String) As Integer
        Return VersionCompatibility.GetIntegerFieldValue(GetType(Gurobi.GRB), constName)
    End Function

    Public Shared Function GetGrbDoubleConstant(constName As String) As Double
        Dim fi As Reflection.FieldInfo = GetType(Gurobi.GRB).GetField(constName)
        If fi IsNot Nothing Then
            Return CDbl(fi.GetValue(Nothing))
        Else
            Return Double.MinValue
        End If
    End Function

    Public Shared Function GetGrbCharConstant(constName As String) As Char
        Dim fi As Reflection.FieldInfo = GetType(Gurobi.GRB).GetField(constName)
        If fi IsNot Nothing Then
            Return CChar(fi.GetValue(Nothing))
        Else
            ' Nothing here becomes the Char with code zero.
            Return Nothing
        End If
    End Function

    Public Shared Function GetRunningGurobiVersion() As System.Version
        ' Unlike the lookups above, these fields are read without a null check, so a missing field
        ' throws here.
        Dim major As Integer = CInt(GetType(Gurobi.GRB).GetField("VERSION_MAJOR").GetValue(Nothing))
        Dim minor As Integer = CInt(GetType(Gurobi.GRB).GetField("VERSION_MINOR").GetValue(Nothing))
        Dim tech As Integer = CInt(GetType(Gurobi.GRB).GetField("VERSION_TECHNICAL").GetValue(Nothing))
        Return New System.Version(major, minor, tech)
    End Function
End Class
