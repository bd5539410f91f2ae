' Event arguments that carry a line's integer index as Line, in a plain form and in a cancellable
' form based on CancelEventArgs. Only code inside the assembly can create them.
Imports System.ComponentModel

Public Class LineEventArgs
    Inherits EventArgs
    Private _index As Integer
    Public ReadOnly Property Line As Integer
        Get
            Return _index
        End Get
    End Property
    Friend Sub New(index As Integer)
        _index = index
    End Sub
End Class

Public Class LineCancelEventArgs
    Inherits CancelEventArgs
    Private _index As Integer
    Public ReadOnly Property Line As Integer
        Get
            Return _index
        End Get
    End Property
    Friend Sub New(index As Integer)
        _index = index
    End Sub
End Class
