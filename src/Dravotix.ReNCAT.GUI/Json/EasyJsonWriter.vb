' Extends the Newtonsoft JSON text writer with helpers that write a property name and its value in
' one call, for emitting objects field by field. The "UnlessNull" variants write nothing at all
' when the value is absent, so the property is left out rather than written as null. The named
' start helpers write the property name and then open a nested object or array, which the caller
' must still close with the base end methods.
Imports Newtonsoft.Json

Namespace Json
''' <summary>
''' Convenience routines that Output standard Json. See https://www.newtonsoft.com/json/help/html/Properties_T_Newtonsoft_Json_JsonConvert.htm
''' </summary>
Public Class EasyJsonWriter
  Inherits JsonTextWriter

  Public Sub New(writer As IO.TextWriter)
    MyBase.New(writer)
  End Sub

  Public Sub WriteNumber(propName As String, value As Double)
    WritePropertyName(propName) : WriteValue(value)
  End Sub

  Public Sub WriteDoubleUnlessNull(propName As String, value As Double?)
    ' In a single-line If, both colon-separated statements are under the condition, so the
    ' property name is skipped along with the value.
    If value.HasValue Then WritePropertyName(propName) : WriteValue(value)
  End Sub

  Public Sub WriteNumber(propName As String, value As Integer)
    WritePropertyName(propName) : WriteValue(value)
  End Sub

  Public Sub WriteIntegerUnlessNull(propName As String, value As Integer?)
    If value.HasValue Then WritePropertyName(propName) : WriteValue(value)
  End Sub

  Public Sub WriteNumber(propName As String, value As Decimal)
    WritePropertyName(propName) : WriteValue(value)
  End Sub

  Public Sub WriteDecimalUnlessNull(propName As String, value As Decimal?)
    If value.HasValue Then WritePropertyName(propName) : WriteValue(value)
  End Sub

  Public Sub WriteBoolean(propName As String, value As Boolean)
    WritePropertyName(propName) : WriteValue(value)
  End Sub

  Public Sub WriteString(propName As String, value As String)
    WritePropertyName(propName) : WriteValue(value)
  End Sub

  Public Sub WriteStringUnlessNull(propName As String, value As String)
    If value IsNot Nothing Then WritePropertyName(propName) : WriteValue(value)
  End Sub

  ''' <summary>
  ''' Overloads keeps the base parameterless WriteStartObject usable alongside this named form.
  ''' </summary>
  Public Overloads Sub WriteStartObject(name As String)
    WritePropertyName(name)
    WriteStartObject()
  End Sub

  Public Overloads Sub WriteStartArray(name As String)
    WritePropertyName(name)
    WriteStartArray()
  End Sub
End Class
End Namespace
