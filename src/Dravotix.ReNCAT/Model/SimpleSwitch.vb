Imports System.Diagnostics
Imports Dravotix.MADS.GeoCoordinates

Namespace Model
''' <summary>
''' Represents a switch which may connect two power lines, allowing current flow between the two networks.
''' </summary>
<DebuggerDisplay("SimpleSwitch: Name={Name}, Lines={Line1.Name},{Line2.Name}")>
Public Class SimpleSwitch
    ''' <summary>
    ''' The constructor is public, but a switch built here is in no Domain's index or per-line
    ''' lists; only Domain.AddSimpleSwitch records it there.
    ''' </summary>
    Public Sub New(line1 As PowerLine, line2 As PowerLine, costWhenClosed As Decimal, costWhenOpen As Decimal, Optional tag As Object = Nothing)
        ' Name starts as an empty string, not Nothing. Coordinates are left unset.
        Name = ""
        Me.Line1 = line1
        Me.Line2 = line2
        Me.CostWhenClosed = costWhenClosed
        Me.CostWhenOpen = costWhenOpen
        Me.Tag = tag
    End Sub

    ''' <summary>
    ''' Gets or sets any custom data for this switch.
    ''' </summary>
    Public Property Tag As Object

    ''' <summary>
    ''' Gets or sets the name of this switch.
    ''' </summary>
    Public Property Name As String

    ''' <summary>
    ''' Gets or sets one of the lines to which this switch may connect when closed.
    ''' </summary>
    Public Property Line1 As PowerLine

    ''' <summary>
    ''' Gets or sets one of the lines to which this switch may connect when closed.
    ''' </summary>
    Public Property Line2 As PowerLine

    ''' <summary>
    ''' Gets or sets the coordinates of this switch
    ''' </summary>
    Public Property Coordinates As GeoCoordinate

    ''' <summary>
    ''' The cost of the switch in the closed state
    ''' </summary>
    Public Property CostWhenClosed As Decimal

    ''' <summary>
    ''' The cost of the switch in the open state
    ''' </summary>
    Public Property CostWhenOpen As Decimal

    ''' <summary>
    ''' True selects the closed-state cost and False selects the open-state cost, matching the
    ''' meaning of isClosed in GetStateDisplayName.
    ''' </summary>
    Public Function GetCostOfState(isClosed As Boolean) As Decimal
        If isClosed Then
            Return CostWhenClosed
        Else
            Return CostWhenOpen
        End If
    End Function

    ''' <summary>
    ''' Returns fixed English labels for the two states, using the same isClosed meaning as
    ''' GetCostOfState.
    ''' </summary>
    Public Function GetStateDisplayName(isClosed As Boolean) As String
        If isClosed Then
            Return "Closed"
        Else
            Return "Open"
        End If
    End Function

    Private Enum State
        Open = 0
        Closed = 1
    End Enum
End Class
End Namespace
