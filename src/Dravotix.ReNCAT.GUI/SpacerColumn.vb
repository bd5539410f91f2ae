''' <summary>
''' Non-editable separator column definition; it has no key.
''' </summary>
Public Class SpacerColumn
    Inherits ColumnDefBase

    Public Sub New()
        Me.Key = Nothing
        Me.IsSeparator = True
        Me.AllowEditing = False
    End Sub
End Class
