' Presents a table as a read-only list of names: it builds column definitions from the table, then
' turns off the base view's editing, adding, removing and reordering options.
Imports DBEngine

Namespace DBEntityUI

    Public Class NameOnlyView
        Inherits TableEntityView
        Public Sub New(table As DBTable)
            MyBase.New(table, GenerateDefaultColumnDefs(table))

            ExtendFinalColumn = True
            CanAddRemoveEntities = False
            CanModifyEntities = False
            CanChangeEntityOrder = False
            FixedColumnCount = 0
        End Sub

        ''' <summary>
        ''' Yields definitions only for columns named Name or SortOrder, in the table's own column
        ''' order. Both are non-editable, and SortOrder is included but hidden, so no other column
        ''' is shown.
        ''' </summary>
        Protected Shared Iterator Function GenerateDefaultColumnDefs(table As DBTable) As IEnumerable(Of DBColumnDef)
            Dim ls As New List(Of DBColumnDef)
            For Each dbcol As DBColumn In table.Columns
                If dbcol.Name = "Name" Or dbcol.Name = "SortOrder" Then
                    Dim newcoldef = New DBColumnDef(dbcol)
                    newcoldef.AllowEditing = False
                    If dbcol.Name = "SortOrder" Then
                        newcoldef.Visible = False
                    End If
                    Yield newcoldef
                End If
            Next
        End Function

    End Class


End Namespace
