Imports System.Drawing

Namespace OptionGroups

''' <summary> An option within an <see cref="IOptionGroup" /> </summary>
Public Interface IOption
    ''' <summary>
    ''' Read-only. An option exposes only its name, text color and tooltip text.
    ''' </summary>
    ReadOnly Property Name As String
    ReadOnly Property TextColor As Color
    ReadOnly Property ToolTipTitle As String
    ReadOnly Property ToolTipBody As String
End Interface
End Namespace
