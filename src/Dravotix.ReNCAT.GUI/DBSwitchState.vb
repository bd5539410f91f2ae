''' <summary>
''' The open or closed state of a switch.
''' </summary>
Friend Structure DBSwitchState

    ''' <summary>
    ''' Both fields are read-only, so a state is fixed once constructed.
    ''' </summary>
    Public ReadOnly SwitchID As Integer
    Public ReadOnly Closed As Boolean

    Public Sub New(switchID As Integer, isClosed As Boolean)
        Me.SwitchID = switchID
        Closed = isClosed
    End Sub

End Structure
