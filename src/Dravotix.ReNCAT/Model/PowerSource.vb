Imports System.Diagnostics

Namespace Model
''' <summary>
''' Represents an electric generator which can provide power when attached to the grid.
''' </summary>
<DebuggerDisplay("Name={Name}")>
Public Class PowerSource
    ''' <summary>
    ''' Gets or sets any custom data for this power source.
    ''' </summary>
    Public Property Tag As Object

    ''' <summary>
    ''' Gets or sets the name of this power source.
    ''' </summary>
    Public Property Name As String

    ''' <summary>
    ''' Gets or sets the maximum power which can be provided to any grid it is attached at any time.
    ''' </summary>
    Public Property GenerationCapacity_kW As Double

    ''' <summary>
    ''' Gets or sets the power line to which this source can be attached.
    ''' </summary>
    Public Property AssociatedLine As PowerLine
End Class
End Namespace
