''' <summary>
''' This model extends DbModel to
''' provide functions that are specific to
''' application-level tasks.
''' </summary>
Public Class RencatDbModel
    Inherits DbModel

    ''' <summary>
    ''' The instance of IResultsStateProvider that will be used by
    ''' the application.
    ''' </summary>
    Dim _resultsStateProvider As ResultsStateProvider

    ''' <summary>
    ''' The provider is created once over the base model's Results, so every caller of
    ''' ResultsStateProvider shares this one instance.
    ''' </summary>
    Public Sub New()
        _resultsStateProvider = New ResultsStateProvider(Results)
    End Sub

    ''' <summary>
    ''' Return the instance of IResultsStateProvider that will be used
    ''' by the application.
    ''' </summary>
    Public Overrides ReadOnly Property ResultsStateProvider As IResultsStateProvider
        Get
            Return _resultsStateProvider
        End Get
    End Property

    ''' <summary>
    ''' The base tables are filled first, then the application tables. The application tables get
    ''' one row each, fixed benefit levels and a default threat profile.
    ''' </summary>
    Protected Overrides Sub CreateStaticData()

        ' Create any application-specific data required
        ' to make the program usable.

        ' Create any static data for static tables in DbModel's data set.
        MyBase.CreateStaticData()

        ' Create single row in application specific tables
        Me.EnsureOneRow(DataSet.Tables("iAlgorithmOptions"))
        ' These tables hold one settings record each, so EnsureOneRow gives the screens a row to
        ' bind to in a new model.
        Me.EnsureOneRow(DataSet.Tables("iStudyRegion"))
        Me.EnsureOneRow(DataSet.Tables("iContinuousGenerators"))

        ' Add benefit levels for BenefitLevels table.
        Me.AddBenefitLevels()

        ' Create a default threat profile
        Me.AddDefaultThreatProfile()

    End Sub

    ''' <summary>
    ''' After a file bae is loaded then we may need to adjust the data a bit if
    ''' the database schema changed in the file.
    ''' </summary>
    Protected Overrides Sub AdjustLoadedData()
        ' The base adjustment runs first so that the tables below are in their loaded state before
        ' they are touched here.
        MyBase.AdjustLoadedData()

        ' Add any benefit levels in the file
        Me.AddBenefitLevels()

        ' Make sure that we have the continuous generator record
        Me.EnsureOneRow(DataSet.Tables("iContinuousGenerators"))

        ' There was a bug that allowed the user to create a threat facility exclusion for a
        ' facility that was not a grid facility.  Now we have to create those records because
        ' the later validate() expects every facility record to be found in iFacilities.
        For Each row As DBEngine.DBRow In DataSet.Tables("iThreatFacilityExclusions").Rows
            ' The check below uses only iFacilities lookups. An exclusion that points to a
            ' non-grid facility ID is removed, even if that ID exists in iNonGridFacilities.
            Dim facilityID As Integer = CInt(row("FacilityID"))
            If (Not DataSet.Tables("iFacilities").Lookups.ContainsKey(facilityID)) Then
                row.DeleteRow()
            End If
        Next

        ' Build the iResults table now because it requires the BenefitLevel values
        ' that would have been added in the prev. If-Block
        ' Currently cannot modify iResults or it's children static table so should be able to synchronize
        ' data just once.
        OnLoadingProgress(New DbModel.DbLoadProgressEventArgs("Loading results data..."))
        ' The results build runs once per load, between the two progress messages, after the
        ' benefit levels have been rebuilt above.
        DBDataSetModelBuilder.BuildResultsSet(DataSet, Results)
        OnLoadingProgress(New DbModel.DbLoadProgressEventArgs("Loading results data...done"))

    End Sub

    ''' <summary>
    ''' Each TableSynchronizer watches one parent table. Deleting a parent row deletes the rows in
    ''' AutoDelete columns that reference it and clears the values in AutoClear columns.
    ''' </summary>
    Protected Overrides Sub SetupTableSynchronizers()

        ' Add any monitors that are required to the base monitors
        MyBase.SetupTableSynchronizers()

        ' Add monitor to the iFacilityServices to manage the iBenefitMap
        Dim serviceSync As New TableSynchronizer(DataSet.Tables("iFacilityServices"))
        ' iBenefitMap is tied to both iFacilityServices here and iFacilityCategories below. Each
        ' side passes the other side's key as the extra column, so the map follows changes to
        ' either table.
        serviceSync.AddSynchronizedTable(DataSet.Tables("iBenefitMap"), "ServiceID", New String() {"FacilityCategoryID"})
        ' Add all column in the weights table as the weights table must only contain
        ' rows when the services table has a row i.e. deleting a row in the services
        ' table must cascade to the weights table even if the service is NOT a block
        ' service.
        serviceSync.AddAutoDeleteColumn(DataSet.Tables("iBlockServiceWeights").Columns("ServiceID"))

        ' A synchronizer has no effect until it is registered here.
        AddTableMonitor(serviceSync)

        ' This version of ReNCAT has a service type that needs to be monitored.
        ' Other versions will not need this monitor.ata
        Dim serviceCustomSync As New ServiceTableCustomMonitor(DataSet)
        ' This monitor is given the whole data set rather than one table.
        AddTableMonitor(serviceCustomSync)

        ' Add monitor to the iServiceCategories to manage the iBenefitMap
        Dim serviceCategorySync As New TableSynchronizer(DataSet.Tables("iFacilityCategories"))
        ' This is the category side of the iBenefitMap pairing set up for services above.
        serviceCategorySync.AddSynchronizedTable(DataSet.Tables("iBenefitMap"), "FacilityCategoryID", New String() {"ServiceID"})
        ' When a service category is deleted then all facilities referencing that category could 
        ' be deleted as well. 
        serviceCategorySync.AddAutoDeleteColumn(DataSet.Tables("iFacilities").Columns("FacilityCategoryID"))
        ' Deleting a category removes both grid and non-grid facilities of that category.
        serviceCategorySync.AddAutoDeleteColumn(DataSet.Tables("iNonGridFacilities").Columns("FacilityCategoryID"))
        AddTableMonitor(serviceCategorySync)

        ' Add a table monitor for iFacilities.
        Dim facilitySync As New TableSynchronizer(DataSet.Tables("iFacilities"))
        ' Deleting a facility cascades to iThreatFacilityExclusions. This is the same rule the
        ' load step enforces for old files.
        facilitySync.AddAutoDeleteColumn(DataSet.Tables("iThreatFacilityExclusions").Columns("FacilityID"))
        AddTableMonitor(facilitySync)

        ' Add a table monitor for non-grid facilities
        Dim nonGridFacilitySync As New TableSynchronizer(DataSet.Tables("iNonGridFacilities"))
        ' Non-grid exclusions follow iNonGridFacilities, not iFacilities.
        nonGridFacilitySync.AddAutoDeleteColumn(DataSet.Tables("iThreatNonGridFacilityExclusions").Columns("FacilityID"))
        AddTableMonitor(nonGridFacilitySync)

        ' Add a table monitor for iThreatProfiles.
        Dim threatProfileSync As New TableSynchronizer(DataSet.Tables("iThreatProfiles"))
        ' Every table keyed by ThreatProfileID loses its rows when a profile is deleted.
        threatProfileSync.AddAutoDeleteColumn(DataSet.Tables("iThreatFacilityExclusions").Columns("ThreatProfileID"))
        threatProfileSync.AddAutoDeleteColumn(DataSet.Tables("iThreatNonGridFacilityExclusions").Columns("ThreatProfileID"))
        threatProfileSync.AddAutoDeleteColumn(DataSet.Tables("iThreatLineDamage").Columns("ThreatProfileID"))
        AddTableMonitor(threatProfileSync)

        ' Add a table monitor for iPowerLines.
        Dim powerLineSync As New TableSynchronizer(DataSet.Tables("iPowerLines"))
        ' Capacity upgrades cannot exist without their line, so they are deleted with it.
        powerLineSync.AddAutoDeleteColumn(DataSet.Tables("iPowerLineUpgrades").Columns("PowerLineID"))
        ' 1) When a power line is deleted then a switch referencing that line must be cleared (set to Null).
        ' 2) We do not want a value of 0 to appear in the Table Switches
        ' It is assumed that no power line will ever have an ID of 0 as long
        ' as the schema requires that the ID field in the PowerLines table 
        ' is an autoincrement field.  Apparently, and as of 11/17/2014,
        ' two databases exist in the field in which the power line ID field
        ' in the Power Lines table DOES NOT increment automatically.  
        ' Given these findings, it is NOT necessarily true that no power 
        ' line will ever have an ID of 0 (another chip in the database schema).
        ' 3) This also applies to facilities
        ' 4) This also applies to power sources.
        powerLineSync.AddAutoClearColumn(DataSet.Tables("iSimpleSwitches").Columns("PowerLineID1"))
        ' Switches, facilities and power sources keep their rows when a line goes away; only the
        ' reference is emptied.
        powerLineSync.AddAutoClearColumn(DataSet.Tables("iSimpleSwitches").Columns("PowerLineID2"))
        powerLineSync.AddAutoClearColumn(DataSet.Tables("iFacilities").Columns("PowerLineID"))
        powerLineSync.AddAutoClearColumn(DataSet.Tables("iPowerSources").Columns("PowerLineID"))
        AddTableMonitor(powerLineSync)

        ' Add monitor to the iPopulationBlocks to manage weight rows
        Dim popBlockSync As New TableSynchronizer(DataSet.Tables("iPopulationBlocks"))
        ' A weight row is removed when either its block (here) or its service (above) is deleted.
        popBlockSync.AddAutoDeleteColumn(DataSet.Tables("iBlockServiceWeights").Columns("BlockID"))
        AddTableMonitor(popBlockSync)

    End Sub

    ''' <summary>
    ''' ClearData runs first because this method is called both when a model is created and after a
    ''' file loads, and a second call must not duplicate the levels.
    ''' </summary>
    Private Sub AddBenefitLevels()
        ' Add benefit levels - give the name of the tables field containing
        ' the index and then list in order by index of the benefit levels.

        Dim table As DBEngine.DBTable = DataSet.Tables("sBenefitLevels")
        ' The array position becomes the ID. For example, "None" is 0 and "Very High" is 5, so
        ' reordering or inserting names renumbers every stored level.
        Dim benefitLevels As String() = New String() {"None", "Very Low", "Low", "Medium", "High", "Very High"}
        table.ClearData()
        ' Rows are added in ascending ID order, so position and ID always match.
        For index As Integer = 0 To benefitLevels.Length - 1

            Dim row As DBEngine.DBRow = table.NewRow()
            ' Use index as value and also id as it must be a Byte or SmallInteger field.
            row("ID") = index
            row("Name") = benefitLevels(index)

            ' Add the row at index because audit records are aggregated
            ' by log and then all non-audit records (the add level records)
            ' must come first. Adding the records in order without adding a
            ' a log guarantees the records go first.
            table.AddRow(row, index)
        Next

    End Sub

    ''' <summary>
    ''' The default profile has ID 1 and SortOrder 0. Exclusions and line damage refer to it by
    ''' ThreatProfileID, so deleting it cascades to them.
    ''' </summary>
    Private Sub AddDefaultThreatProfile()
        Dim table As DBEngine.DBTable = DataSet.Tables("iThreatProfiles")
        Dim row As DBEngine.DBRow = table.NewRow()

        row("ID") = 1
        row("Name") = "default"
        row("SortOrder") = 0
        ' Use index as value and also id as it must be a Byte or SmallInteger field.
        ' Add the row at index because audit records are aggregated
        ' by log and then all non-audit records (the add level records)
        ' must come first. Adding the records in order without adding a
        ' a log guarantees the records go first.
        table.AddRow(row, 1)

    End Sub

End Class
