''' <summary>
''' A monitor that maintains the integrity of the model service tables
''' </summary>
Public Class ServiceTableCustomMonitor
    Implements IDbMonitor

    ''' <summary>
    ''' Seeds the set with the active services whose HasPerBlockWeights flag is set, so later edits
    ''' can tell which services own weight rows.
    ''' </summary>
    Public Sub New(dataSet As DBEngine.DBDataSet)
        _serviceTable = dataSet.Tables("iFacilityServices")
        _weightTable = dataSet.Tables("iBlockServiceWeights")

        For Each row In DbUtilities.ActiveRows(_serviceTable)
            If CBool(row("HasPerBlockWeights")) Then
                _serviceIdsWithWeights.Add(CInt(row("ID")))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Assigning Nothing to the WithEvents field also detaches the RowUpdated handler.
    ''' </summary>
    Public Sub Close() Implements IDbMonitor.Close
        _serviceTable = Nothing
        _weightTable = Nothing
    End Sub

    Private WithEvents _serviceTable As DBEngine.DBTable
    Private _weightTable As DBEngine.DBTable
    ''' <summary>
    ''' IDs of services believed to have rows in the block weight table.
    ''' </summary>
    Private _serviceIdsWithWeights As New HashSet(Of Integer)

    Private Sub OnRowChanged(sender As Object, e As DBEngine.DBRowUpdateEventArgs) _
        Handles _serviceTable.RowUpdated
        ' Changes replayed by undo or redo are ignored, so neither the set nor the weight table is
        ' changed during them.
        If e.Row.Table.DataSet.IsProcessingUndoRedo Then Return

        Dim id = CInt(e.Row("ID"))

        Select Case e.Action
            Case DBEngine.eRowAction.RowRemoved
                If _serviceIdsWithWeights.Contains(id) Then
                    RemoveWeightsForService(id)
                End If

            ' When a service is added or edited with the flag cleared, its weight rows are deleted
            ' if the set listed it.
            Case DBEngine.eRowAction.RowAdded, DBEngine.eRowAction.ItemChanged
                If CBool(e.Row("HasPerBlockWeights")) Then
                    _serviceIdsWithWeights.Add(id)
                Else
                    If _serviceIdsWithWeights.Contains(id) Then
                        RemoveWeightsForService(id)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' The ID leaves the set before its weight rows with a matching ServiceID are deleted.
    ''' </summary>
    Private Sub RemoveWeightsForService(serviceID As Integer)
        _serviceIdsWithWeights.Remove(serviceID)
        For Each row In DbUtilities.ActiveRows(_weightTable) _
                .Where(Function(r) CInt(r("ServiceID")) = serviceID)
            row.DeleteRow()
        Next
    End Sub
End Class
