Imports System.Diagnostics

Namespace Model
''' <summary>
''' Represents a portion of the power distribution grid which is unbroken by a power switch.
''' </summary>
<DebuggerDisplay("Name={Name}")>
Public Class PowerLine
    ''' <summary>
    ''' Gets or sets any custom data for this power line.
    ''' </summary>
    Public Property Tag As Object

    ''' <summary>
    ''' Gets or sets the name of this power line.
    ''' </summary>
    Public Property Name As String

    ''' <summary>
    ''' Gets or sets the minimum power required for the grid connection.
    ''' </summary>
    ''' <remarks>Grid connection requires CLN kW or more, but will be specified as CL kW.
    ''' <para>CLD kW consists of minimum power required for hospitals, first responders, military, and other critical services that cannot be disconnected.</para></remarks>
    Public Property AdditionalCriticalLoad_kW As Double

    ''' <summary>
    ''' Gets or sets the minimum power required for the purpose of returning grid connectivity, but may be disconnected for the purposes of protecting or hardening the primary electric supply.
    ''' </summary>
    ''' <remarks>CLD kW consists of minimum power required for hospitals, first responders, military, and other critical services but can be disconnected for the benefit of the network overall.</remarks>
    Public Property NonCriticalLoad_kW As Double

    ''' <summary>
    ''' Gets or sets whether or not NCLD kW quantity of load can be disconnected from the grid.
    ''' </summary>
    Public Property NonCriticalDisconnectEligible As Boolean = False

    ''' <summary>
    ''' Gets or sets the cost, per unit, to disconnect NonCriticalLoad_kW units
    ''' </summary>
    Public Property NonCriticalDisconnectCost As Decimal

    ''' <summary>
    ''' Gets or sets, if specified, the capacity of the line.
    ''' </summary>
    ''' <remarks>In the event of isolated failure of the primary systems, Traction Energy Resource Generators or Generators may be connected with a given power line. Such capacity on energy power resources is limited by the energy capacity of the lines. Setting a non-nothing value for the power capacity effectively sets the capacity constraint that all loads, power generators, and power sources attached to the power line must sum to a nonpositive value.</remarks>
    Public Property Capacity_kW As Double?

    ''' <summary>
    ''' Gets or sets the cost of hardening this power line, if it can be hardened.
    ''' </summary>
    ''' <seealso cref="CanBeHardened"/>
    Public Property HardeningCost As Decimal?

    ''' <summary>
    ''' Gets whether or not this power line is eligible to be hardened, based on the cost of hardening.
    ''' </summary>
    ''' <seealso cref="HardeningCost"/>
    Public ReadOnly Property CanBeHardened As Boolean
        Get
            ' A line counts as hardenable only with a cost that is present and nonzero. A cost of
            ' 0 reads the same as no cost, so free hardening cannot be expressed. A negative cost
            ' still counts as hardenable.
            Return HardeningCost.HasValue AndAlso HardeningCost.Value <> 0D
        End Get
    End Property
End Class
End Namespace
