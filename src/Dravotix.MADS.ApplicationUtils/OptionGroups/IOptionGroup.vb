Imports System.Collections.Generic

Namespace OptionGroups

''' <summary> Represents a possible value for one or more properties on an item </summary>
Public Interface IOptionGroup

    ReadOnly Property Name As String
    ''' <summary>
    ''' Read-only. The group offers no way to add or remove options.
    ''' </summary>
    ReadOnly Property Options As IEnumerable(Of IOption)

End Interface

End Namespace
