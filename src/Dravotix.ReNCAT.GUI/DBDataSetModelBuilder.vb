Imports System.Threading.Tasks
Imports Dravotix.ANOMLE.SolverInterface
Imports Dravotix.ReNCAT.Grid
Imports Dravotix.ReNCAT.Model
Imports Dravotix.ReNCAT.Construction
Imports Dravotix.ReNCAT.Construction.DbBuilder
Imports Dravotix.ReNCAT.Results
Imports Dravotix.ReNCAT.JEGA

''' <summary>
''' Drives creation of a <see cref="ReNCAT.Model.Model"/> object from a database file.
''' Also builds <see cref="ISolutionProvider">solutions</see> from such a file.
''' </summary>
''' <remarks>
''' Proper usage is merely to call <see cref="DBDataSetModelBuilder.BuildModel(DBEngine.DBDataSet)"/>
'''	with a valid data file for const return object.
''' </remarks>
Public Class DBDataSetModelBuilder

#Region "Private Classes"

	''' <summary>
	''' Feeds the model builder from the input tables, reading only the rows
	''' DbUtilities.ActiveRows returns.
	''' </summary>
	Private Class ModelDataProvider
		Implements IModelDataProvider(Of Integer)

#Region "Private Properties"

		Private ReadOnly Property DataSet As DBEngine.DBDataSet

#End Region

		Public Sub New(ByVal dataSet As DBEngine.DBDataSet)

			_DataSet = dataSet

			Dim algorithmOptionsRow =
					(From row In DbUtilities.ActiveRows(dataSet.Tables("iAlgorithmOptions"))).First()

		End Sub

#Region "Override Methods"

#Region "IModelDataProvider Members"

		Public Sub AddPowerLines(ByVal builder As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddPowerLines

			For Each line In DbUtilities.ActiveRows(DataSet.Tables("iPowerLines"))

				Dim hardenCost As Decimal? = _
						If(CType(line("HardenCost"), Boolean), _
							CType(line("HardenCost"), Decimal?), Nothing)

				builder.AddPowerLine(CInt(line("ID")), _
														 CStr(line("Name")), _
														 CType(line("NonCriticalLoad"), Double), _
														 CType(line("DisconnectEligible"), Boolean), _
														 CType(line("DisconnectCost"), Decimal), _
														 hardenCost, _
														 CType(line("AdditionalLoad"), Double?), _
														 CType(line("Capacity"), Double?))

			Next


		End Sub

		Public Sub AddPowerSources(ByVal builder As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddPowerSources

			For Each source In DbUtilities.ActiveRows(DataSet.Tables("iPowerSources"))

				builder.AddPowerSource(CInt(source("ID")), _
															 CStr(source("Name")), _
															 CType(source("Capacity"), Double), _
															 CInt(source("PowerLineID")))
			Next

		End Sub

		Public Sub AddSwitches(ByVal builder As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddSwitches

			For Each switch In DbUtilities.ActiveRows(DataSet.Tables("iSimpleSwitches"))

				builder.AddSimpleSwitch(CInt(switch("ID")), _
																CStr(switch("Name")), _
																CInt(switch("PowerLineID1")), _
																CInt(switch("PowerLineID2")), _
																CType(switch("ClosedCost"), Decimal), _
																CType(switch("OpenCost"), Decimal))

			Next

			Dim powerSourceTable =
					DataSet.Tables("iPowerSources")

			' This loop runs after the plain switches, so the hardening switches are added to
			' the builder after every iSimpleSwitches row.
			For Each line In DbUtilities.ActiveRows(DataSet.Tables("iPowerLines"))
				If (line("HardenedPowerSource") IsNot Nothing AndAlso _
						line("HardenCost") IsNot Nothing) Then

					Dim source =
							powerSourceTable.Lookups(CInt(line("HardenedPowerSource")))

					builder.AddSimpleSwitch(-CInt(line("ID")), _
						String.Format("Harden {0}", CStr(line("Name"))), _
						CInt(line("ID")), _
						CInt(source("PowerLineID")), _
						CType(line("HardenCost"), Decimal), _
						0)

				End If
			Next

		End Sub

		Public Sub AddFacilityCategories(ByVal builder As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddFacilityCategories

			For Each categoryRow In DbUtilities.ActiveRows(DataSet.Tables("iFacilityCategories"))
				builder.AddFacilityCategory(CInt(categoryRow("ID")), _
																		CStr(categoryRow("Name")), _
																		Not CType(categoryRow("IsNonGrid"), Boolean))
			Next

		End Sub

		Public Sub AddFacilities(ByVal builder As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddFacilities

			For Each facilityRow In DbUtilities.ActiveRows(DataSet.Tables("iFacilities"))

				Dim id = CInt(facilityRow("ID"))
				Dim name = CStr(facilityRow("Name"))
				Dim categoryID = CInt(facilityRow("FacilityCategoryID"))
				Dim latitude = CDbl(facilityRow("Latitude"))
				Dim longitude = CDbl(facilityRow("Longitude"))
				Dim lineID = CInt(facilityRow("PowerLineID"))
				Dim load = CDbl(facilityRow("Load"))
				Dim activationCost = CDec(facilityRow("ActivationCost"))

				builder.AddFacility(id, _
														name, _
														categoryID, _
														latitude, _
														longitude, _
														lineID, _
														load, _
														CType(facilityRow("CanDisconnect"), Boolean), _
														CType(facilityRow("DisconnectCost"), Decimal), _
														activationCost)

			Next

		End Sub

		Public Sub AddNonGridFacilities(ByVal builder As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddNonGridFacilities

			For Each facilityRow In DbUtilities.ActiveRows(DataSet.Tables("iNonGridFacilities"))

				Dim id = CInt(facilityRow("ID"))
				Dim name = CStr(facilityRow("Name"))
				Dim categoryID = CInt(facilityRow("FacilityCategoryID"))
				Dim latitude = CDbl(facilityRow("Latitude"))
				Dim longitude = CDbl(facilityRow("Longitude"))
				Dim activationCost = CDec(facilityRow("ActivationCost"))

				builder.AddNonGridFacility(id, _
														 name, _
														 categoryID, _
														 latitude, _
														 longitude, _
														 activationCost)

			Next

		End Sub

		Public Sub AddServiceCategories(ByVal builder As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddServiceCategories

			For Each serviceRow In DbUtilities.ActiveRows(DataSet.Tables("iFacilityServices"))

				Dim id = CInt(serviceRow("ID"))
				Dim name = CStr(serviceRow("Name"))
				Dim weightObject = serviceRow("Weight")
				' A missing Weight gives the service a weight of 1.
				Dim weight = If(weightObject Is Nothing, 1, CDbl(weightObject))

				builder.AddServiceCategory(id, name, weight)

			Next

		End Sub

		Public Sub SetBenefitLevels(ByVal builder As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).SetBenefitLevels

			For Each benefitRow In DbUtilities.ActiveRows(DataSet.Tables("iBenefitMap"))

				Dim categoryID = CInt(benefitRow("FacilityCategoryID"))
				Dim serviceCategoryID = CInt(benefitRow("ServiceID"))
				Dim benefitLevel = CDbl(benefitRow("BenefitLevel"))

				builder.SetBenefitLevel(categoryID, _
																serviceCategoryID, _
																benefitLevel)

			Next

		End Sub

		Public Sub AddPopulationBlocks(ByVal builder As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddPopulationBlocks

			For Each blockRow In DbUtilities.ActiveRows(DataSet.Tables("iPopulationBlocks"))

				Dim id = CInt(blockRow("ID"))
				Dim name = CStr(blockRow("Name"))
				Dim latitude = CDbl(blockRow("CentroidLatitude"))
				Dim longitude = CDbl(blockRow("CentroidLongitude"))
				Dim attainmentFactor = CDbl(blockRow("AttainmentFactor"))
				Dim population = CDbl(blockRow("Population"))

				builder.AddPopulationBlock(id, _
																	 name, _
																	 latitude, _
																	 longitude, _
																	 attainmentFactor, _
																	 population)

			Next

		End Sub

		Public Sub AddNewPowerSourceOptions(ByVal builder As ModelBuilder(Of Integer)) _
		 Implements IModelDataProvider(Of Integer).AddNewPowerSourceOptions

			' Options are added in SortOrder order rather than table order, so the order the
			' builder receives them follows SortOrder.
			For Each discreteGenerationRow In DbUtilities.ActiveRows(_DataSet.Tables("iDiscreteGenerators")).OrderBy(Function(r) CInt(r("SortOrder")))

				builder.AddNewPowerSourceOption(CStr(discreteGenerationRow("Name")), _
																				CInt(discreteGenerationRow("ID")), _
																				CDec(discreteGenerationRow("Cost")), _
																				CDbl(discreteGenerationRow("Capacity")))

			Next

		End Sub

		Public Sub SetBurdenParameters(ByVal builder As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).SetBurdenParameters

			' Each facility table is paired with its own setter so that grid and non-grid
			' facilities share one loop. IDs are passed separately for each table, and the
			' setter picks the facility kind.
			Dim facilityBurdenFunctions =
					{(DataSet.Tables("iFacilities"), New Action(Of Integer, Double, Double)(AddressOf builder.SetGridFacilityBurdenParameters)), _
					 (DataSet.Tables("iNonGridFacilities"), New Action(Of Integer, Double, Double)(AddressOf builder.SetNonGridFacilityBurdenParameters))}

			For Each burdenFunction In facilityBurdenFunctions

				For Each facilityRow In DbUtilities.ActiveRows(burdenFunction.Item1)

					Dim id = CInt(facilityRow("ID"))
					Dim name = CStr(facilityRow("Name"))
					Dim zeroDistanceEffort = CDbl(facilityRow("ZeroDistanceEffort"))
					Dim effortPerFoot = CDbl(facilityRow("EffortPerFootDistance"))

					burdenFunction.Item2.Invoke(id, _
															 zeroDistanceEffort, _
															 effortPerFoot)


				Next

			Next

		End Sub

		''' <summary>
		''' Overrides are keyed by facility category and facility count. Each row supplies
		''' burden parameters for that category at that count.
		''' </summary>
		Public Sub AddCountBasedBurdenParameterOverrides(ByVal builder As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddCountBasedBurdenParameterOverrides

			For Each parameterRow In DbUtilities.ActiveRows(DataSet.Tables("iCountVaryingEffort"))
				Dim categoryID = CInt(parameterRow("FacilityCategoryID"))
				Dim facilityCount = CInt(parameterRow("FacilityCount"))
				Dim zeroDistanceEffort = CDbl(parameterRow("ZeroDistanceEffort"))
				Dim effortPerFoot = CDbl(parameterRow("EffortPerFootDistance"))

				builder.AddFacilityCountEffortOverride(categoryID, _
																							 facilityCount, _
																							 zeroDistanceEffort, _
																							 effortPerFoot)
			Next

		End Sub

		Public Function ProvideLinearSolverFactory() As Func(Of ISolver) Implements IModelDataProvider(Of Integer).ProvideLinearSolverFactory

			' Only the first active iAlgorithmOptions row decides the solver. Any SolverName
			' other than "Gurobi" or "CBC" uses HiGHS. First() throws if there are no active
			' rows.
			Select Case DbUtilities. _
											 ActiveRows(DataSet.Tables("iAlgorithmOptions")). _
											 First()("SolverName")

				Case "Gurobi"

					Return Function() New Dravotix.ANOMLE.GurobiSolver.GurobiSolver()

				Case "CBC"

					Return Function()

								 Dim pathVariable =
									 System.Environment.GetEnvironmentVariable("PATH", EnvironmentVariableTarget.Process)

								 ' The factory runs once for each solver created. Checking the
								 ' end of PATH stops repeated calls from appending the cbc
								 ' folder again and again. After the first call PATH ends with
								 ' "<assembly dir>\cbc".
								 If Not pathVariable.EndsWith("cbc") Then

									 Dim assemblyDir =
										 IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)

									 pathVariable = String.Format("{0}{1}{2}", pathVariable,
																								IO.Path.PathSeparator,
																								IO.Path.Combine(assemblyDir, "cbc"))

									 System.Environment.SetEnvironmentVariable("PATH", pathVariable, EnvironmentVariableTarget.Process)

								 End If

								 ' The solver is created after PATH is updated, so any lookup
								 ' through PATH done by the CBC solver already sees the
								 ' bundled folder.
								 Return New Dravotix.ANOMLE.CbcSolver.CbcSolver()

							 End Function

				Case Else

					Return Function() New Dravotix.ANOMLE.HighsSolver.HighsSolver()

			End Select

		End Function

		Public Sub AddThreats(ByVal builder As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddThreats

			Dim facilityExclustionTable =
					DataSet.Tables("iThreatFacilityExclusions")

			Dim nonGridFacilityExclustionTable =
					DataSet.Tables("iThreatNonGridFacilityExclusions")

			Dim lineDamageTable =
					DataSet.Tables("iThreatLineDamage")

			For Each threatRow In DbUtilities.ActiveRows(DataSet.Tables("iThreatProfiles"))

				' Threats not marked Include are skipped entirely, so their exclusion and
				' line-damage rows never reach the model.
				If CType(threatRow("Include"), Boolean) Then

					Dim threatID = DirectCast(threatRow("ID"), Integer)
					' A missing Weight counts as 1.0.
					Dim threatWeight = If(threatRow("Weight") Is Nothing, 1.0, CDbl(threatRow("Weight")))

					' The three queries are lazy. They scan their tables whenever AddThreat
					' enumerates them. DirectCast needs the boxed values to be exactly
					' Integer, so a column of another numeric type throws
					' InvalidCastException.
					builder.AddThreat(threatID,
														threatWeight,
														(From row In DbUtilities.ActiveRows(facilityExclustionTable)
														 Where DirectCast(row("ThreatProfileID"), Integer) = threatID
														 Select DirectCast(row("FacilityID"), Integer)),
														(From row In DbUtilities.ActiveRows(nonGridFacilityExclustionTable)
														 Where DirectCast(row("ThreatProfileID"), Integer) = threatID
														 Select DirectCast(row("FacilityID"), Integer)),
														(From row In DbUtilities.ActiveRows(lineDamageTable)
														 Where DirectCast(row("ThreatProfileID"), Integer) = threatID
														 Select DirectCast(row("PowerLineID"), Integer)))
				End If

			Next

		End Sub

		Public Sub AddLineCapacityUpgrades(ByVal builder As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).AddLineCapacityUpgrades

			For Each upgradeRow In DbUtilities.ActiveRows(DataSet.Tables("iPowerLineUpgrades"))

				builder.AddLineCapacityUpgrade(CInt(upgradeRow("ID")),
																			 CInt(upgradeRow("PowerLineID")),
																			 CDec(upgradeRow("UpgradeCost")),
																			 CDbl(upgradeRow("Capacity")))

			Next

		End Sub

		Public Sub SetBlockServiceWeights(builder As ModelBuilder(Of Integer)) Implements IModelDataProvider(Of Integer).SetBlockServiceWeights

			For Each weightRow In DbUtilities.ActiveRows(DataSet.Tables("iBlockServiceWeights"))

				' Rows with a weight of exactly 1.0 are skipped, so only weights other than 1
				' reach the builder.
				If CDbl(weightRow("Weight")) <> 1.0 Then

					builder.SetBlockServiceWeight( _
						CInt(weightRow("BlockID")),
						CInt(weightRow("ServiceID")),
						CDbl(weightRow("Weight")))

				End If

			Next

		End Sub

#End Region

#End Region

	End Class

	''' <summary>
	''' A <see cref="IModelProvider"/> to use when building the
	''' model for a JEGA operation.
	''' </summary>
	Private Class JegaModelProvider
		Implements IModelProvider

		Private _model As ReNCAT.Model.Model

		''' <summary>
		''' Holds the given model so that GetModel hands back this same instance on every call.
		''' </summary>
		Public Sub New(ByVal model As ReNCAT.Model.Model)
			_model = model
		End Sub

		''' <summary>
		''' Performs the work of getting a <see cref="ReNCAT.Model.Model"/> object from
		''' an internal instance.
		''' </summary>
		''' <returns>The <see cref="ReNCAT.Model.Model"/> object to use for the JEGA run.</returns>
		Public Function GetModel() As ReNCAT.Model.Model Implements IModelProvider.GetModel
			Return _model
		End Function

	End Class

#End Region

#Region "Public Methods"

	''' <summary>
	''' Creates and returns a <see cref="ReNCAT.Model.Model"/> object
	''' from the given database table.
	''' </summary>
	''' <param name="dataSet">The <see cref="DBEngine.DBDataSet"/> containing
	''' the data from which the <see cref="ReNCAT.Model.Model"/> will be
	''' constructed.</param>
	''' <returns>A new <see cref="ReNCAT.Model.Model"/> object.</returns>
	Public Shared Function BuildModel(ByVal dataSet As DBEngine.DBDataSet) As ReNCAT.Model.Model

		Return ReNCAT.Construction.ModelBuilder.FromProvider(Of Integer)(New ModelDataProvider(dataSet))

	End Function

	''' <summary>
	''' Asynchronously creates and returns a <see cref="ReNCAT.Model.Model"/> object
	''' from the given database table.
	''' </summary>
	''' <param name="dataSet">The <see cref="DBEngine.DBDataSet"/> containing
	''' the data from which the <see cref="ReNCAT.Model.Model"/> will be
	''' constructed.</param>
	''' <returns>A task that returns a new <see cref="ReNCAT.Model.Model"/> object.</returns>
	Public Shared Function BuildModelAsync(ByVal dataSet As DBEngine.DBDataSet) As Task(Of ReNCAT.Model.Model)

		' BuildModel runs on a thread-pool thread, and the caller continues while the data set
		' is being read.
		Return Task.Run(Function() BuildModel(dataSet))

	End Function

	''' <exclude />
	''' <summary>
	''' This method should only be called internally and as such is hidden
	''' wherever possible.
	''' </summary>
	Public Shared Sub BuildResultsSet(ByVal dataSet As DBEngine.DBDataSet, ByVal results As ResultsSet)

		' If there are no solutions, the method returns before building a model and leaves
		' results unchanged.
		If Not (From row In DbUtilities.ActiveRows(dataSet.Tables("oSolutions"))).Any() Then
			Return
		End If

		' The model is rebuilt from the current input tables. Output rows are interpreted
		' against this domain, so the inputs have to be the ones the stored solutions were
		' made from.
		Dim model = BuildModel(dataSet)

		Dim builder = New ReNCAT.Construction.GridBuilder(model.Domain, model.AssessmentModel.NewGeneratorOptions)

		Dim provider = New DBResultsSetBuilder(dataSet, model.Domain, builder)

		results.AddSolutions(provider, model)

	End Sub

	''' <summary>
	''' Saves a <see cref="ResultsSet"/> object to the specified Ms Access data file.
	''' </summary>
	''' <remarks>
	''' Note that the entire set of designs in the <see cref="ResultsSet"/> is added to
	''' the database.  This can very easily lead to a large amount of time waiting for the
	''' dialog to go away.
	''' </remarks>
	''' <param name="results">The <see cref="ResultsSet"/> to be saved.</param>
	Public Function SaveResultsSetToDataSet(ByVal results As ResultsSet, ByVal DataSet As DBEngine.DBDataSet) As Boolean

		' First, delete all rows from the MSAccess file for all of the
		' "output tables"

		'' Using the for each here is dodgy but I believe OK since the enumerators won't get invalidated.

		For Each table In (From t In DataSet.Tables.Values
									   Where t.TableType = DBEngine.eTableType.Output)

			For Each row In DbUtilities.ActiveRows(table)

				row.DeleteRow()

			Next

		Next

		'not currently exporting MILP analysis results

		' Then, iterate over the set of designs in the given results set and add them to
		' the database tables now that the database tables have been cleaned out

		For Each design As Solution In results.AllDesigns
			Dim solutionRow = DataSet.Tables("oSolutions").NewRow()
			Dim gridRow = DataSet.Tables("oGrids").NewRow()
			'setting the primary key from the grid table insertion will automatically update the 
			'associated foreign key of the solutions table insertion using the foreign key constraint
			DataSet.Tables("oGrids").AddRow(gridRow)

			' The grid row's primary key is read only after AddRow, so the key is already
			' assigned when it is copied into the solution row.
			solutionRow("GridID") = gridRow.PrimaryKey
			solutionRow("Burden") = design.Burden
			solutionRow("Cost") = design.Cost
			DataSet.Tables("oSolutions").AddRow(solutionRow)

			Dim subGridPKLookupDictionary As New Dictionary(Of ISubGrid, Integer)
			'To record the newly built subgrid keys so that we can assign subgrid lines 
			'when we loop through those separately below.

			Dim subGridRow As DBEngine.DBRow
			For Each subgrid In design.MultiGrid.BaseGrid.SubGrids
				subGridRow = DataSet.Tables("oSubGrids").NewRow
				subGridRow("ParentGridID") = gridRow.PrimaryKey
				subGridRow("NewGenerationCost") = subgrid.NewlyAddedGenerationCost
				subGridRow("NewGenerationCapacity") = subgrid.NewlyAddedGenerationCapacity_kW
				DataSet.Tables("oSubGrids").AddRow(subGridRow)
				' Add throws if the same subgrid object appears twice. The stored key is what
				' oDisabledSubGrids rows point to later.
				subGridPKLookupDictionary.Add(subgrid, CInt(subGridRow.PrimaryKey))
				'add the primary key of the subgrid row as the value 
				'and the subgrid object as the key

				For Each line In subgrid.PowerLines
					Dim subGridLineRow = DataSet.Tables("oSubGridLines").NewRow
					' Each line row points to the subgrid row just added, so that row's key
					' must already exist.
					subGridLineRow("SubGridID") = subGridRow.PrimaryKey
					subGridLineRow("LineID") = line.Tag
					DataSet.Tables("oSubGridLines").AddRow(subGridLineRow)
				Next

				For Each generator In subgrid.NewlyAddedGenerators
					Dim subGridGenerationPurchaseRow = DataSet.Tables("oGenPurchases").NewRow
					subGridGenerationPurchaseRow("SubGridID") = subGridRow.PrimaryKey
					subGridGenerationPurchaseRow("GeneratorID") = generator.Item1.Tag 'keys to the discrete generator types
					subGridGenerationPurchaseRow("Quantity") = generator.Item2 'values that represent the total number of discrete generators added of each type
					DataSet.Tables("oGenPurchases").AddRow(subGridGenerationPurchaseRow)
				Next
			Next

			' Every switch gets a row with its state, including the hardening switches added
			' during model building.
			For Each switch In design.MultiGrid.BaseGrid.AllSwitches
				Dim gridSimpleSwitchStateRow = DataSet.Tables("oGridSimpleSwitchStates").NewRow
				gridSimpleSwitchStateRow("GridID") = gridRow.PrimaryKey
				gridSimpleSwitchStateRow("SwitchID") = switch.Tag
				gridSimpleSwitchStateRow("IsClosed") = design.MultiGrid.BaseGrid.IsSwitchClosed(switch)
				DataSet.Tables("oGridSimpleSwitchStates").AddRow(gridSimpleSwitchStateRow)
			Next

			For Each gridFacility In design.MultiGrid.BaseGrid.GridFacilities
				Dim gridFacilityStateRow = DataSet.Tables("oGridFacilityConnection").NewRow
				gridFacilityStateRow("GridID") = gridRow.PrimaryKey
				gridFacilityStateRow("FacilityID") = gridFacility.Tag
				gridFacilityStateRow("IsDisconnected") = design.MultiGrid.BaseGrid.IsFacilityDisconnected(gridFacility)
				gridFacilityStateRow("IsActivated") = design.MultiGrid.BaseGrid.IsGridFacilityActivated(gridFacility)
				DataSet.Tables("oGridFacilityConnection").AddRow(gridFacilityStateRow)
			Next

			' Every line gets a row, whether or not its non-critical load is disconnected.
			For Each gridLine In design.MultiGrid.BaseGrid.AllLines
				Dim gridLineStateRow = DataSet.Tables("oGridNonCriticalConnection").NewRow
				gridLineStateRow("GridID") = gridRow.PrimaryKey
				gridLineStateRow("LineID") = gridLine.Tag
				gridLineStateRow("IsDisconnected") = design.MultiGrid.BaseGrid.IsLineNonCriticalLoadDisconnected(gridLine)
				DataSet.Tables("oGridNonCriticalConnection").AddRow(gridLineStateRow)
			Next

			' Only active non-grid facilities are written. A facility with no row here had no
			' investment in that grid.
			For Each nonGridFacility In design.MultiGrid.BaseGrid.ActiveNonGridFacilities
				Dim nonGridFacilityConnectionRow = DataSet.Tables("oNonGridInvestments").NewRow
				nonGridFacilityConnectionRow("GridID") = gridRow.PrimaryKey
				nonGridFacilityConnectionRow("NonGridFacilityID") = nonGridFacility.Tag
				DataSet.Tables("oNonGridInvestments").AddRow(nonGridFacilityConnectionRow)
			Next

			' Only the upgrades in AllLineCapacityUpgrades are written, so a line with no
			' upgrade has no row.
			For Each capacityUpgrade In design.MultiGrid.BaseGrid.AllLineCapacityUpgrades
				Dim capacityUpgradeStateRow = DataSet.Tables("oGridLineUpgrades").NewRow
				capacityUpgradeStateRow("GridID") = gridRow.PrimaryKey
				capacityUpgradeStateRow("LineUpgradeID") = capacityUpgrade.Tag
				DataSet.Tables("oGridLineUpgrades").AddRow(capacityUpgradeStateRow)
			Next

			' Each entry is one threat profile's variant of the grid. Every row below carries
			' both the grid key and the threat's Tag.
			For Each threatEntry In design.MultiGrid.GridVariants
				Dim threatID = threatEntry.Key.Tag

				Dim gridVariant = threatEntry.Value

				'not currently exporting disconnected nongrid facilities

				For Each gridFacility In gridVariant.ReconnectedFacilities
					'Note that reconnected facilities represent all facilities (initial connected and reconnected) suppiled by generation
					Dim facilitiesRow = DataSet.Tables("oReconnectedFacilities").NewRow
					facilitiesRow("GridID") = gridRow.PrimaryKey
					facilitiesRow("ThreatProfileID") = threatID
					facilitiesRow("FacilityID") = gridFacility.Tag
					DataSet.Tables("oReconnectedFacilities").AddRow(facilitiesRow)
				Next

				' These rows record which lines have their non-critical load reconnected under
				' this threat.
				For Each gridLine In gridVariant.ReconnectedNonCriticalLoads
					Dim nonCritLoadRow = DataSet.Tables("oReconnectedNonCritLoads").NewRow
					nonCritLoadRow("GridID") = gridRow.PrimaryKey
					nonCritLoadRow("ThreatProfileID") = threatID
					nonCritLoadRow("LineID") = gridLine.Tag
					DataSet.Tables("oReconnectedNonCritLoads").AddRow(nonCritLoadRow)
				Next

				For Each subGrid In gridVariant.DisabledSubGrids

					Dim disabledSubGridRow = DataSet.Tables("oDisabledSubGrids").NewRow
					disabledSubGridRow("GridID") = gridRow.PrimaryKey
					disabledSubGridRow("ThreatProfileID") = threatID
					' Every disabled subgrid must be one of the BaseGrid.SubGrids written
					' above. If it is not, this lookup throws KeyNotFoundException.
					disabledSubGridRow("SubGridID") = subGridPKLookupDictionary(subGrid)
					'Lookup the subgrid PrimaryKey in the subgridDictionary using the subgrid object 
					DataSet.Tables("oDisabledSubGrids").AddRow(disabledSubGridRow)
				Next
			Next
		Next

		' Every path that completes returns True. Failures while writing surface as exceptions
		' instead.
		Return True
	End Function

	''' <summary>
	''' Converts a <see cref="ReNCAT.Model.Model"/> to its JEGA equivalent.
	''' </summary>
	''' <param name="model">The model to convert.</param>
	''' <returns>An <see cref="IModelProvider"/> that will provide
	''' the given model to its client.</returns>
	Public Shared Function WrapModelForJega(ByVal model As ReNCAT.Model.Model) As IModelProvider

		Return New JegaModelProvider(model)

	End Function

#End Region

End Class
