' Shows each generated design as one read-only grid row, and adds commands to copy the grid with
' headers and to export all data to JSON. Columns are built once from the first design's base grid
' and from the model's generator options. Their keys are strings, switch and field-name tuples,
' facilities, lines or generator options. GetCellValue dispatches on the key's type to read each
' cell from the row's design. CreateForm checks for results before any of this is built.
Imports DBEngine
Imports Dravotix.ReNCAT.GUI.DBEntityUI
Imports Dravotix.ReNCAT.Evaluation.Burden
Imports Dravotix.ReNCAT.GUI.Json
Imports Dravotix.ReNCAT.Model
Imports Dravotix.ReNCAT.Results
Imports Dravotix.ReNCAT.GUI.UIFormDefinitions

Namespace Screens
    Public Module ResultsTable

        Public Function CreateForm(dataset As DBDataSet, results As ResultsSet) As UIForm
            ' This check has to come before View is built, because the column builder reads the
            ' first design from AllDesigns.
            If Not results.HasResults Then
                MessageBox.Show("This screen can't be viewed until results have been generated.", "Solution Table", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return Nothing
            End If

            Dim frm As New View(dataset, results)
            frm.ExtendFinalColumn = False

            ' The grid form is created before the operations are added so the copy lambda can
            ' capture it. The lambda reads frmGrid.Grid when the command runs.
            Dim frmGrid As New frmSingleEntityGrid(frm)

            frm.AddNonStandardOperation("Copy Grid with Headers", "Copy column headers for data columns", Sub() CopyFullGrid(frmGrid.Grid))
            frm.AddNonStandardOperation("Export Results...", "Export results data to a JSON file", Sub() ExportResults(dataset, results))

            Return frmGrid

        End Function

        Private Class View
            Inherits AbstractReadOnlyEntityView

            Private _results As ResultsSet

            Public Sub New(dataset As DBDataSet, results As ResultsSet)
                MyBase.New(GenerateInitialColumns(dataset, results))
                ' Pins the first column, the candidate name, so each row stays identifiable while
                ' scrolling across the many switch and facility columns.
                Me.FixedColumnCount = 1
                _results = results
            End Sub

            Private Shared Function GenerateInitialColumns(dataset As DBDataSet, results As ResultsSet) As IEnumerable(Of IEntityView.Column)
                Dim rVal As New List(Of ColumnDefBase)()

                ' Columns come from this first design only. Every other design's cells are looked
                ' up with these same switch, facility and line objects as keys.
                Dim firstSolution As Solution = results.AllDesigns(0)

                rVal.Add(New ColumnDefBase() With {
                         .Caption = "Candidate Grid",
                         .Key = "CandidateGrid",
                         .DataType = GetType(String)
                         })

                rVal.Add(New ColumnDefBase() With {
                         .Caption = "# Subgrids",
                         .Key = "SubgridCount",
                         .DataType = GetType(Integer)
                         })

                rVal.Add(New ColumnDefBase() With {
                         .GroupName = "Objectives",
                         .Caption = "Burden",
                         .Key = "Burden",
                         .DataType = GetType(Double),
                         .Format = "F1"
                         })

                rVal.Add(New ColumnDefBase() With {
                         .GroupName = "Objectives",
                         .Caption = "Cost",
                         .Key = "Cost",
                         .DataType = GetType(Double),
                         .Format = "C0"
                         })


                ' Switches with a Tag of zero or more get a State and a Cost column each, while
                ' negative tags are handled by the hardening loop below. The two passes keep each
                ' group's columns side by side.
                For Each sw As SimpleSwitch In firstSolution.MultiGrid.BaseGrid.AllSwitches
                    If CInt(sw.Tag) >= 0 Then
                        ' The tuple's string must match one tested in GetCellValue ("State",
                        ' "Cost" or "Hardened"), or the cell comes back empty.
                        rVal.Add(New ColumnDefBase() With {
                                 .GroupName = "Switches",
                                 .Caption = sw.Name,
                                 .Key = (sw, "State")
                                 })

                        rVal.Add(New ColumnDefBase() With {
                                 .GroupName = "Switches",
                                 .Caption = sw.Name,
                                 .Key = (sw, "Cost"),
                                 .DataType = GetType(Double),
                                 .Format = "C0"
                                 })
                    End If
                Next

                For Each sw As SimpleSwitch In firstSolution.MultiGrid.BaseGrid.AllSwitches
                    ' Negative-tag switches are shown as line hardening. Their Hardened column
                    ' reads from the same switch-closed state used for ordinary switches.
                    If CInt(sw.Tag) < 0 Then
                        rVal.Add(New ColumnDefBase() With {
                                 .GroupName = "Line Hardening",
                                 .Caption = sw.Name,
                                 .Key = (sw, "Hardened")
                                 })

                        rVal.Add(New ColumnDefBase() With {
                                 .GroupName = "Line Hardening",
                                 .Caption = sw.Name,
                                 .Key = (sw, "Cost"),
                                 .DataType = GetType(Double),
                                 .Format = "C0"
                                 })
                    End If
                Next

                ' Facility keys give a Boolean cell: whether that facility is in service in the
                ' row's design.
                For Each fac In firstSolution.MultiGrid.BaseGrid.AllFacilities
                    rVal.Add(New ColumnDefBase() With {
                         .GroupName = "Facilities",
                         .Caption = fac.Name,
                         .Key = fac,
                         .DataType = GetType(Boolean)
                         })
                Next

                For Each line In firstSolution.MultiGrid.BaseGrid.AllLines
                    Dim currentLimit As Double? = line.Capacity_kW
                    ' A line gets a column only if its capacity has a value here. A line with no
                    ' capacity in the first design gets no column, whatever the other designs
                    ' hold.
                    If currentLimit.HasValue Then
                        rVal.Add(New ColumnDefBase() With {
                                 .GroupName = "Line Capacity",
                                 .Caption = line.Name,
                                 .Key = line,
                                 .DataType = GetType(Double)
                                 })
                    End If
                Next

                ' Generator columns come from the assessment model rather than the first design,
                ' so every purchasable option appears even if no design buys it.
                For Each genOption In results.Model.AssessmentModel.NewGeneratorOptions.GetGenerationOptions()
                    rVal.Add(New ColumnDefBase() With {
                             .GroupName = "Generator Purchases",
                             .Caption = genOption.Name,
                             .Key = genOption,
                             .DataType = GetType(Integer)
                             })
                Next

                Return rVal
            End Function

            Public Overrides ReadOnly Property RowKeys() As IEnumerable(Of Object)
                Get
                    ' The designs themselves are the row keys, so GetCellValue receives a Solution
                    ' and rows follow AllDesigns order.
                    Return _results.AllDesigns
                End Get
            End Property

            Public Overrides Function GetCellValue(rkey As Object, ckey As Object) As Object
                If rkey Is Nothing Then
                    Return Nothing
                End If

                Dim design As Solution = CType(rkey, Solution)

                ' Typed keys are tested first, so the string comparisons at the end are reached
                ' only by the string keys from the first four columns.
                If TypeOf ckey Is Facility Then
                    Dim fac As Facility = CType(ckey, Facility)

                    Return CType(design.MultiGrid.BaseGrid, IFacilityServiceContext).IsFacilityInService(fac)
                ElseIf TypeOf ckey Is PowerLine Then
                    Dim line As PowerLine = CType(ckey, PowerLine)

                    ' Capacity is read per design, so the same line column can differ between
                    ' rows. A design with no value gives an empty cell.
                    Dim currentLimit As Double? = design.MultiGrid.BaseGrid.GetLineCapacity_kW(line)

                    If currentLimit.HasValue Then
                        Return currentLimit.Value
                    Else
                        Return Nothing
                    End If
                ElseIf TypeOf ckey Is (SimpleSwitch, String) Then
                    Dim select_sw_str As (SimpleSwitch, String) = CType(ckey, (SimpleSwitch, String))

                    ' A tuple with any other field name drops out of this branch and returns
                    ' Nothing at the end.
                    If select_sw_str.Item2 = "State" Then
                        Return select_sw_str.Item1.GetStateDisplayName(design.MultiGrid.BaseGrid.IsSwitchClosed(select_sw_str.Item1))
                    ElseIf select_sw_str.Item2 = "Cost" Then
                        Return design.MultiGrid.BaseGrid.GetSwitchCost(select_sw_str.Item1)
                    ElseIf select_sw_str.Item2 = "Hardened" Then
                        ' A closed hardening switch shows "Hardened", and an open one shows an
                        ' empty string rather than Nothing.
                        Return If(design.MultiGrid.BaseGrid.IsSwitchClosed(select_sw_str.Item1), "Hardened", "")
                    End If
                ElseIf TypeOf ckey Is GeneratorOption Then
                    ' Adds up the purchase counts for this option across all subgrids. For
                    ' example, 2 units in one subgrid and 1 in another give 3. Options are matched
                    ' by value (their = operator).
                    Dim countNewGensThisGO As Integer = design.MultiGrid.BaseGrid.SubGrids.SelectMany(Function(subg) subg.NewlyAddedGenerators, Function(subg, purchase) New With {.subg = subg, .purchase = purchase}).
                    Where(Function(c) c.purchase.Item1 = CType(ckey, GeneratorOption)).Select(Function(c) c.purchase.Item2).Sum()

                    ' CObj gives the If an Object type, so a zero count returns Nothing and shows
                    ' blank. Without it, Nothing would convert to the Integer 0.
                    Return If(countNewGensThisGO > 0, CObj(countNewGensThisGO), Nothing)

                ElseIf ckey = "CandidateGrid" Then
                    ' Numbering is the zero-based position in AllDesigns, so the third design
                    ' shows "Solution 2". The list is rebuilt and searched for each cell, so this
                    ' costs more as designs grow.
                    Return "Solution " & _results.AllDesigns.ToList().IndexOf(design)
                ElseIf ckey = "Burden" Then
                    Return design.Burden
                ElseIf ckey = "Cost" Then
                    Return design.Cost
                ElseIf ckey = "SubgridCount" Then
                    Return design.MultiGrid.BaseGrid.SubGrids.Count
                End If

                Return Nothing
            End Function

        End Class

        Private Sub CopyFullGrid(grid As EntityGrid)
            grid.CopyAllWithColumnHeaders()
        End Sub

        Private Sub ExportResults(dataSet As DBDataSet, results As ResultsSet)
            Dim dialog As New SaveFileDialog() With {
                .Filter = "JSON file|*.json",
                .FileName = "rencat_results.json",
                .OverwritePrompt = True
            }

            ' Any result other than Cancel goes ahead with the write.
            If dialog.ShowDialog() <> DialogResult.Cancel Then
                ' File.Create replaces an existing file, which the dialog has already confirmed.
                ' Using closes the stream even if the writer throws, and in that case the
                ' completion message is skipped.
                Using fileStream As IO.FileStream = IO.File.Create(dialog.FileName)
                    RencatJsonWriter.WriteAllRencatData(fileStream, dataSet, results)
                End Using

                MessageBox.Show("Export Complete", "Export Results to JSON", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Sub

    End Module
End Namespace
