' Builds one Solution for each active row of the oSolutions table. Each row is wrapped with the
' domain, data set and threats in a DBSolutionDataProvider, turned into a multi-grid by the
' GridBuilder, and paired with the row's Burden.
Imports DBEngine
Imports Dravotix.ReNCAT.Construction
Imports Dravotix.ReNCAT.Grid
Imports Dravotix.ReNCAT.Model
Imports Dravotix.ReNCAT.Results

Public Class DBResultsSetBuilder
	Implements ISolutionProvider

	Sub New(dataSet As DBDataSet, domain As Domain, builder As GridBuilder)
		_dataSet = dataSet
		_builder = builder
		_domain = domain
	End Sub

	Private ReadOnly _dataSet As DBDataSet
	Private ReadOnly _domain As Domain
	Private ReadOnly _builder As GridBuilder

	''' <summary>
	''' Rows are read and grids built lazily, one Solution at a time as the caller enumerates.
	''' </summary>
	Public Iterator Function GetSolutions(threats As IReadOnlyCollection(Of IThreatProfile)) As IEnumerable(Of Solution) Implements ISolutionProvider.GetSolutions
		'Get the mgr data from the table
		For Each row In DbUtilities.ActiveRows(_dataSet.Tables("oSolutions"))
			Dim solutionProvider As New DBSolutionDataProvider(_domain, row, _dataSet, threats)

			Dim multiGrid = _builder.BuildMultiGridFromProviderData(solutionProvider)
			Dim burden = CDbl(row("Burden"))
			Yield New Solution(multiGrid, burden)
		Next
	End Function
End Class
