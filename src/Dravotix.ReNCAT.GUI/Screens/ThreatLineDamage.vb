' Builds a grid screen in which each row is an active power line and the columns are its hardening
' cost, its hardened power source and one Boolean column per active threat profile. Line fields
' are read from and written to the line table reached through the PowerLineID foreign key. Each
' threat cell is derived from whether an active row linking that line and that threat exists in
' the damage table, and editing the cell adds or deletes that row. RowUpdated events from the line
' and threat tables are turned into row, cell and column notifications so the grid follows edits
' made elsewhere.
Namespace Screens
Module ThreatLineDamage
    Public Function CreateLineDamageForm(dataSet As DBEngine.DBDataSet) As UIForm
        ' The dataset must hold "iThreatLineDamage" with PowerLineID and ThreatProfileID
        ' foreign-key columns, because both the constructor and the column builder resolve the
        ' line and threat tables through them.
        Dim view = New LineDamageView(dataSet.Tables("iThreatLineDamage"))
        Return New frmSingleEntityGrid(view) With {.Text = "Power Line Damage and Hardening"}
    End Function

    Private Class LineDamageView
        Inherits AbstractEntityView

        Private ReadOnly _table As DBEngine.DBTable

        Public Sub New(table As DBEngine.DBTable)
            ' The base constructor runs before any field is set, so the column list is built by a
            ' shared function that takes the table as an argument instead of using _table or
            ' _lineTable.
            MyBase.New(CreateInitialColumns(table))
            _table = table
            ' Assigning the WithEvents fields here is what hooks up the RowUpdated handlers
            ' further down.
            _lineTable = _table.Columns("PowerLineID").ForeignKeyColumn.Table
            _threatTable = _table.Columns("ThreatProfileID").ForeignKeyColumn.Table

            CanAddRemoveEntities = False
            CanChangeEntityOrder = False
            FixedColumnCount = 1
            ExtendFinalColumn = False
            ' Rows are ordered by the line table's SortOrder field, not by their ID keys.
            SortingComparer = New DBEntityUI.FieldRowComparer(_lineTable, "SortOrder")
            Caption = "Line Damage Profiles"
        End Sub

        ''' <summary>
        ''' The fixed columns use negative keys because threat columns are keyed by the profile ID,
        ''' and only positive keys are treated as threat columns.
        ''' </summary>
        Private Enum ColKeys
            PowerLine = -1
            HardenCost = -2
            HardenedPowerSource = -3
        End Enum

        Public Overrides ReadOnly Property RowKeys As IEnumerable(Of Object)
            Get
                ' The row keys are line IDs, so a line gets a row even when it has no damage
                ' links.
                Return From row In DbUtilities.ActiveRows(_lineTable) Select row("ID")
            End Get
        End Property

        Public Overrides Sub DeleteEntity(rkey As Object)
            Throw New NotImplementedException()
        End Sub

        Public Overrides Sub BeginModificationSet()
            _table.DataSet.BeginUndoGrouping()
        End Sub

        Public Overrides Sub EndModificationSet()
            _table.DataSet.EndUndoGrouping()
        End Sub

        Public Overrides Function GetCellValue(rkey As Object, ckey As Object) As Object
            Select Case CInt(ckey)
                Case ColKeys.PowerLine
                    Return rkey
                Case ColKeys.HardenCost
                    Return _lineTable.Lookups(CInt(rkey))("HardenCost")
                Case ColKeys.HardenedPowerSource
                    Return _lineTable.Lookups(CInt(rkey))("HardenedPowerSource")
                Case Else
                    If CInt(ckey) > 0 Then
                        Dim line_id As Integer = CInt(rkey)
                        Dim threat_id As Integer = CInt(ckey)
                        Return DbUtilities.ActiveRows(_table).Any(
                        Function(row)
                            Return row("PowerLineID") = line_id AndAlso row("ThreatProfileID") = threat_id
                        End Function)
                    End If
            End Select

            Return Nothing
        End Function

        ''' <summary>
        ''' The result is True when the key was handled. The PowerLine column and any other
        ''' non-positive key return False, so the read-only line column is never written.
        ''' </summary>
        Public Overrides Function SetCellValue(rkey As Object, ckey As Object, value As Object) As Boolean
            Dim line_id As Integer = CInt(rkey)
            Select Case CInt(ckey)
                Case ColKeys.HardenCost
                    With _lineTable.Lookups(line_id)
                        .UpdateRow(New DBEngine.DBColumnValues From {
                        {_lineTable.Columns("HardenCost").Index, value}
                    })
                    End With
                    Return True
                Case ColKeys.HardenedPowerSource
                    With _lineTable.Lookups(line_id)
                        .UpdateRow(New DBEngine.DBColumnValues From {
                        {_lineTable.Columns("HardenedPowerSource").Index, value}
                    })
                    End With
                    Return True
                Case Else
                    If CInt(ckey) > 0 Then
                        Dim threat_id As Integer = CInt(ckey)
                        Dim is_enabled As Boolean = CBool(value)
                        Console.WriteLine($"Looking for line {line_id} in threat {threat_id}")
                        For Each row In DbUtilities.ActiveRows(_table)
                            Console.WriteLine($"  Existing row: line {row("PowerLineID")} threat {row("ThreatProfileID")}")
                        Next
                        Dim row_to_update = DbUtilities.ActiveRows(_table).FirstOrDefault(
                            Function(row)
                                Return CInt(row("PowerLineID")) = line_id AndAlso CInt(row("ThreatProfileID")) = threat_id
                            End Function)
                        ' A row is added or deleted only when the stored state differs from the
                        ' requested one. Enabling an existing link or disabling a missing one
                        ' still returns True and never creates a duplicate link row.
                        If is_enabled AndAlso row_to_update Is Nothing Then
                            ' Only the two key columns are set, so the other columns of the new
                            ' link row keep whatever NewRow gives them.
                            Dim row = _table.NewRow
                            row("PowerLineID") = line_id
                            row("ThreatProfileID") = threat_id
                            _table.AddRow(row)
                        ElseIf Not is_enabled AndAlso row_to_update IsNot Nothing Then
                            row_to_update.DeleteRow()
                        End If
                        Return True
                    End If
            End Select
            Return False
        End Function

        Public Overrides Function AddNewEntity() As Object
            Throw New NotImplementedException()
        End Function

        Private Shared Function CreateThreatProfileColumn(threat_row As DBEngine.DBRow) As IEntityView.Column
            Return New ColumnDefBase With {
            .GroupName = "Threat Profiles",
            .Caption = CStr(threat_row("Name")),
            .DataType = GetType(Boolean),
            .Description = "Whether the line must be hardened to avoid damage by this threat",
            .Key = threat_row("ID")
        }
        End Function

        ''' <summary>
        ''' As an iterator, this yields columns in the order line, cost, source, then one column per
        ''' threat profile sorted by SortOrder. Only profiles that are active when it is enumerated
        ''' are included.
        ''' </summary>
        Private Shared Iterator Function CreateInitialColumns(table As DBEngine.DBTable) As IEnumerable(Of IEntityView.Column)
            Dim line_table As DBEngine.DBTable

            ' Power Line name column
            Dim line_col As DBEngine.DBColumn = table.Columns("PowerLineID")
            line_table = line_col.ForeignKeyColumn.Table
            Yield New DBEntityUI.TableEntityView.DBColumnDef(line_col) With {
                .AllowEditing = False,
                .Key = ColKeys.PowerLine
            }

            ' Hardening cost column
            Yield New DBEntityUI.TableEntityView.DBColumnDef(line_table.Columns("HardenCost")) With {
                .Key = ColKeys.HardenCost
            }

            Yield New DBEntityUI.TableEntityView.DBColumnDef(line_table.Columns("HardenedPowerSource")) With {
                .Key = ColKeys.HardenedPowerSource
            }

            Dim threat_table As DBEngine.DBTable = table.Columns("ThreatProfileID").ForeignKeyColumn.Table

            ' Append a column for each threat profile
            For Each threat_row In From r In DbUtilities.ActiveRows(threat_table) Order By CInt(r("SortOrder"))
                Yield CreateThreatProfileColumn(threat_row)
            Next
        End Function

        Private WithEvents _lineTable As DBEngine.DBTable
        Private WithEvents _threatTable As DBEngine.DBTable

        ''' <summary>
        ''' Line adds and removes become grid rows, and every update refreshes all three
        ''' line-derived cells whichever field changed.
        ''' </summary>
        Private Sub OnLineTableRowChanged(sender As Object, e As DBEngine.DBRowUpdateEventArgs) Handles _lineTable.RowUpdated
            Dim lineID As Object = e.Row("ID")
            Select Case e.Action
                Case DBEngine.eRowAction.Add
                    OnEntityAdded(lineID)
                Case DBEngine.eRowAction.Remove
                    OnEntityDeleted(lineID)
                Case DBEngine.eRowAction.Update
                    OnCellModified(lineID, ColKeys.PowerLine)
                    OnCellModified(lineID, ColKeys.HardenCost)
                    OnCellModified(lineID, ColKeys.HardenedPowerSource)
            End Select
        End Sub


        ''' <summary>
        ''' Threat profile changes reshape the grid. A new profile appends a column, a removed
        ''' profile drops the column found by its ID key, and an update syncs the caption.
        ''' </summary>
        Private Sub OnThreatTableRowChanged(sender As Object, e As DBEngine.DBRowUpdateEventArgs) Handles _threatTable.RowUpdated
            Dim profileID As Object = e.Row("ID")
            Select Case e.Action
                Case DBEngine.eRowAction.Add
                    AddColumnDef(CreateThreatProfileColumn(e.Row))
                Case DBEngine.eRowAction.Remove
                    RemoveColumnDef(GetColumn(profileID))
                Case DBEngine.eRowAction.Update
                    Dim col As ColumnDefBase = DirectCast(GetColumn(profileID), ColumnDefBase)
                    ' The caption is written only when the name differs, but OnColumnModified is
                    ' raised on every update.
                    If CStr(e.Row("Name")) <> col.Caption Then
                        col.Caption = CStr(e.Row("Name"))
                    End If
                    OnColumnModified(profileID)
            End Select
        End Sub
    End Class
End Module
End Namespace
