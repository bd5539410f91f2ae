' Builds a two-pane form with power lines shown by name on the left and their capacity upgrade
' options on the right.
Namespace Screens
Friend Module LineCapacityUpgrades

    ''' <summary>
    ''' Creates and returns a form for this entry type
    ''' </summary>
    Public Function CreateForm(dataSet As DBEngine.DBDataSet) As UIForm
        Dim linesView As New DBEntityUI.NameOnlyView(dataSet.Tables("iPowerLines"))


        Dim upgradesView As New DBEntityUI.TableEntityView(dataSet.Tables("iPowerLineUpgrades"))
        upgradesView.ExtendFinalColumn = False

        upgradesView.GetColumn("PowerLineID").Visible = False

        Dim frm As New frmDoubleEntityGrid(linesView, upgradesView)
        ' Upgrades are filtered to the selected line through the hidden PowerLineID column.
        frm.AddLeftSelectionFilter(upgradesView, upgradesView.GetColumn("PowerLineID").Key)

        frm.Text = "Power Line Capacity Upgrades"

        Return frm
    End Function
End Module
End Namespace
