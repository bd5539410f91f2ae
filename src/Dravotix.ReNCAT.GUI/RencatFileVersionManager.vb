''' <summary>
''' Upgrades a ReNCAT database file in place, through an open OleDbConnection, to the current
''' schema. PerformFileModifications holds one block per release threshold. Each block compares the
''' file's FileVersion, which this method never changes, against its own threshold, so an old file
''' runs every later block in ascending order. Later blocks alter tables that earlier blocks create
''' or rename. For that reason the blocks, and the steps inside each block, must stay in this order.
''' </summary>
Public Class RencatFileVersionManager : Inherits FileVersionManager

    Public Sub New(filePath As String)
        MyBase.New(filePath)
    End Sub

    ''' <summary>
    ''' Make all modifications to the file necessary to update it after version number is incremented
    ''' </summary>
    ''' <param name="dbConnection">An open OleDbConnection to the file to modify</param>
    ''' <returns>Boolean: True if successful, false otherwise</returns>
    ''' <remarks></remarks>
    Protected Overrides Function PerformFileModifications(dbConnection As OleDbConnection) As Boolean
        ' Example: a file at 2.1.4 skips the 1.1.0, 2.1.0 and 2.1.4 blocks, because none of those
        ' thresholds is above its version, and runs the 2.1.5, 2.1.6, 2.2.2 and 2.2.3 blocks.
        If (Me.FileVersion < FileVersionManager.GetVersionNumber(1, 1, 0)) Then
            ' Need to add results tables
            Me.SetStatusText("Updating database to version 1.1.0")
            ' The 2.1.5 block later alters and reads the output tables created here (oSolutions,
            ' oSubGrids, oGridSimpleSwitchStates, oGridFacilityConnection,
            ' oGridNonCriticalConnection) to work out solution cost. This block must therefore
            ' come first for files older than 1.1.0.
            Me.ExecuteSQL(dbConnection, "CREATE TABLE oSolutions (" & _
                                   "ID LONG PRIMARY KEY, " & _
                                   "GridID LONG, " & _
                                   "Burden DOUBLE)", 20)
            Me.ExecuteSQL(dbConnection, "CREATE TABLE oGrids (" & _
                                   "ID LONG PRIMARY KEY, " & _
                                   "GridID LONG)", 20)
            Me.ExecuteSQL(dbConnection, "CREATE TABLE oSubGrids (" & _
                                   "ID LONG PRIMARY KEY, " & _
                                   "ParentGridID LONG, " & _
                                   "NewGenerationCost DECIMAL, " & _
                                   "NewGenerationCapacity DOUBLE)", 20)
            Me.ExecuteSQL(dbConnection, "CREATE TABLE oGridSimpleSwitchStates (" & _
                                   "ID LONG PRIMARY KEY, " & _
                                   "GridID LONG, " & _
                                   "SwitchID LONG, " & _
                                   "SwitchStateID LONG)", 20)
            Me.ExecuteSQL(dbConnection, "CREATE TABLE oGridFacilityConnection (" & _
                                   "ID LONG PRIMARY KEY, " & _
                                   "GridID LONG, " & _
                                   "FacilityID LONG, " & _
                                   "IsDisconnected BIT)", 20)
            Me.ExecuteSQL(dbConnection, "CREATE TABLE oGridNonCriticalConnection (" & _
                                   "ID LONG PRIMARY KEY, " & _
                                   "GridID LONG, " & _
                                   "LineID LONG, " & _
                                   "IsDisconnected BIT)", 20)
            Me.ExecuteSQL(dbConnection, "CREATE TABLE oSubGridLines (" & _
                                   "ID LONG PRIMARY KEY, " & _
                                   "SubGridID LONG, " & _
                                   "LineID LONG)", 20)
        End If

        If (Me.FileVersion < FileVersionManager.GetVersionNumber(2, 1, 0)) Then
            ' Need to add service weight and count-varying effort table
            Me.SetStatusText("Updating database to version 2.1.0")

            ' Nothing here fills Weight for existing service rows. Compare the 2.2.2 block, which
            ' explicitly sets its new flag to FALSE.
            Me.AddColumn(dbConnection, "iFacilityServices", "Weight", "DOUBLE")
            Me.ExecuteSQL(dbConnection, "CREATE TABLE iCountVaryingEffort (" & _
                                   "ID LONG PRIMARY KEY, " & _
                                   "FacilityCategoryID LONG, " & _
                                   "FacilityCount LONG, " & _
                                   "ZeroDistanceEffort DOUBLE, " & _
                                   "EffortPerFootDistance DOUBLE)", 20)
            
        End If

        If (Me.FileVersion < FileVersionManager.GetVersionNumber(2, 1, 4)) Then
            ' Need to add line hardening data
            Me.AddColumn(dbConnection, "iPowerLines", "HardenCost", "DECIMAL")
            ' These are the two columns VerifyLineHardening in DBModelValidator reads. Nothing
            ' here fills them for existing lines.
            Me.AddColumn(dbConnection, "iPowerLines", "HardenedPowerSource", "LONG")
        End If

        If Me.FileVersion < FileVersionManager.GetVersionNumber(2, 1, 5) Then
            ' solver name
            Me.AddColumn(dbConnection, "iAlgorithmOptions", "SolverName", "TEXT")
            ' Every existing algorithm options row gets 'CBC' as its solver, so no upgraded row is
            ' left without a solver name.
            Me.ExecuteSQL(dbConnection, "UPDATE iAlgorithmOptions SET SolverName = 'CBC'", 20)

            ' rename iBenefitMap.BenefitLevelID to iBenefitMap.BenefitLevel
            ' Rencat tries to auto-detect and set up ID columns in DBDataSet so need to change name to avoid conflict
            Me.RenameColumn(dbConnection, "iBenefitMap", "BenefitLevelID", "BenefitLevel", 30)
            
            ' Handle generation purchases
            Me.ExecuteSQL(dbConnection, "CREATE TABLE oGenPurchases (" &
                                   "ID LONG PRIMARY KEY, " &
                                   "SubGridID LONG, " &
                                   "GeneratorID LONG, " &
                                   "Quantity INTEGER)", 20)

            ' Convert boolean switch enums to boolean values for open/closed status
            Me.AddColumn(dbConnection, "oGridSimpleSwitchStates", "IsClosed", "BIT")
            ' This has to run before the next line drops SwitchStateID. A state ID of 1 becomes
            ' closed (True), and any other ID becomes open (False).
            Me.ExecuteSQL(dbConnection, "UPDATE oGridSimpleSwitchStates SET IsClosed = (SwitchStateID = 1)", 20)
            Me.RemoveColumn(dbConnection, "oGridSimpleSwitchStates", "SwitchStateID")

            ' Handle the addition of objective value cost
            Me.AddColumn(dbConnection, "oSolutions", "Cost", "DECIMAL")

            ' For each grid, Cost is the summed new generation cost of its subgrids, plus the
            ' DisconnectCost of its disconnected facilities and non-critical lines, plus each
            ' switch's ClosedCost or OpenCost by state. For example, 100 + 20 + 5 + 3 = 128. A grid
            ' with no subgrids gets no TempTable row; missing facility, line or switch costs count
            ' as zero.
            Dim groupByQuery =
            "
SELECT SG.ParentGridID as GridID, GenCost+IIF(FacilityCost IS NULL, 0, FacilityCost)+IIF(LineCost IS NULL, 0, LineCost)+IIF(SwitchCost IS NULL, 0, SwitchCost) as Cost
INTO TempTable
FROM (((
	SELECT SG.ParentGridID, SUM(SG.NewGenerationCost) as GenCost
	FROM oSubGrids as SG
	GROUP BY SG.ParentGridID
) as SG
LEFT JOIN (
	SELECT FC.GridID, SUM(DisconnectCost) as FacilityCost
	FROM oGridFacilityConnection as FC
	INNER JOIN iFacilities as F
	ON FC.FacilityID = F.ID
	WHERE FC.IsDisconnected = TRUE
	GROUP BY FC.GridID
) as FC
ON SG.ParentGridID = FC.GridID)
LEFT JOIN (
	SELECT NC.GridID, SUM(DisconnectCost) as LineCost
	FROM oGridNonCriticalConnection as NC
	INNER JOIN iPowerLines as L
	ON NC.LineID = L.ID
	WHERE NC.IsDisconnected = TRUE
	GROUP BY NC.GridID
) AS NC
ON SG.ParentGridID = NC.GridID)
LEFT JOIN (
	SELECT SS.GridID, SUM(IIF(SS.IsClosed=TRUE, Sw.ClosedCost, Sw.OpenCost)) as SwitchCost
	FROM oGridSimpleSwitchStates as SS
	INNER JOIN iSimpleSwitches as Sw
	ON SS.SwitchID = Sw.ID
	GROUP BY SS.GridID
) AS SC
ON SG.ParentGridID = SC.GridID
"
' TempTable is built with SELECT ... INTO, so it must not already exist. The UPDATE below joins on
' it, and the DROP after that removes it. The query reads IsClosed, so it must follow the
' switch-state conversion above.
Me.ExecuteSQL(dbConnection, groupByQuery, 20)
            ' Only solutions whose GridID has a TempTable row get a Cost; all other solutions keep
            ' the new Cost column unset. Example: if a grid's TempTable Cost is 128, every
            ' oSolutions row with that GridID gets 128.
            Me.ExecuteSQL(
                        dbConnection,
                        "UPDATE oSolutions as S
                                         INNER JOIN TempTable as TT
                                         ON S.GridID = TT.GridID
                                         SET S.Cost = TT.Cost", 20)
            ' Dropping the table here keeps it out of the upgraded file, so a later SELECT ...
            ' INTO TempTable does not run into an existing table.
            Me.ExecuteSQL(dbConnection, "DROP TABLE TempTable", 20)

            ' Rename iFacilityInclusionProfiles -> iThreatProfiles
            Me.RenameTable(dbConnection, "iFacilityInclusionProfiles", "iThreatProfiles", 30)

            ' Add Threat profile "Include" field, threat profile damage weights table, new grid result tables
            Me.AddColumn(dbConnection, "iThreatProfiles", "Include", "BIT")
            ' Include and Weight are added only after the rename above, because they name the new
            ' iThreatProfiles table. Nothing here fills Include, which DBModelValidator's threat
            ' profile rule reads.
            Me.AddColumn(dbConnection, "iThreatProfiles", "Weight", "DOUBLE")

            Me.RenameTable(dbConnection, "iFacilityExclusions", "iThreatFacilityExclusions", 30)
            ' The column is renamed after its table, so this call uses the table's new name.
            Me.RenameColumn(dbConnection, "iThreatFacilityExclusions", "FacilityInclusionProfileID", "ThreatProfileID", 30)

            ' Change reference name in iAlgorithmOptions to iThreatProfiles
            Me.RenameColumn(dbConnection, "iAlgorithmOptions", "InclusionProfileID", "ThreatProfileID", 30)

            ' iThreatLineDamage pairs threat profiles with power lines. The tables that follow
            ' hold per-grid results keyed by GridID, and some are also keyed by ThreatProfileID.
            Me.ExecuteSQL(dbConnection, "CREATE TABLE iThreatLineDamage" &
                                   "(ID LONG PRIMARY KEY, ThreatProfileID LONG, PowerLineID LONG)", 20)
            Me.ExecuteSQL(dbConnection, "CREATE TABLE oGridLineHardening (" &
                                   "ID LONG PRIMARY KEY, " &
                                   "GridID LONG, " &
                                   "LineID LONG)", 20)
            Me.ExecuteSQL(dbConnection, "CREATE TABLE oDisabledSubGrids (" &
                                   "ID LONG PRIMARY KEY, " &
                                   "GridID LONG, " &
                                   "ThreatProfileID LONG, " &
                                   "SubGridID LONG)", 20)
            Me.ExecuteSQL(dbConnection, "CREATE TABLE oReconnectedFacilities (" &
                                   "ID LONG PRIMARY KEY, " &
                                   "GridID LONG, " &
                                   "ThreatProfileID LONG, " &
                                   "FacilityID LONG)", 20)
            Me.ExecuteSQL(dbConnection, "CREATE TABLE oReconnectedNonCritLoads (" &
                                   "ID LONG PRIMARY KEY, " &
                                   "GridID LONG, " &
                                   "ThreatProfileID LONG, " &
                                   "LineID LONG)", 20)
        End If

        If Me.FileVersion < FileVersionManager.GetVersionNumber(2, 1, 6) Then
            ' Add non-grid facility tables and data, remove unused id field from algorithm options
            Me.ExecuteSQL(dbConnection, "CREATE TABLE iNonGridFacilities (" &
                                   "ID LONG PRIMARY KEY, " &
                                   "Name STRING, " &
                                   "FacilityCategoryID LONG, " &
                                   "Latitude DOUBLE, " &
                                   "Longitude DOUBLE, " &
                                   "ActivationCost DECIMAL, " &
                                   "SortOrder LONG, " &
                                   "ZeroDistanceEffort DOUBLE, " &
                                   "EffortPerFootDistance DOUBLE)", 20)
            Me.AddColumn(dbConnection, "iFacilityCategories", "IsNonGrid", "BIT")
            ' Existing categories are set to FALSE explicitly, so rows that predate non-grid
            ' facilities carry a definite value in the new flag.
            Me.ExecuteSQL(dbConnection, "UPDATE iFacilityCategories SET IsNonGrid=FALSE", 20)
            Me.ExecuteSQL(dbConnection, "CREATE TABLE iThreatNonGridFacilityExclusions (" &
                                   "ID LONG PRIMARY KEY, " &
                                   "ThreatProfileID LONG, " &
                                   "FacilityID LONG)", 20)
            Me.ExecuteSQL(dbConnection, "CREATE TABLE oNonGridInvestments (" &
                                   "ID LONG PRIMARY KEY, " &
                                   "GridID LONG, " &
                                   "NonGridFacilityID LONG)", 20)
            ' This drops the ThreatProfileID column that the 2.1.5 block renamed from
            ' InclusionProfileID. A file upgraded from before 2.1.5 therefore renames the column
            ' and then removes it in the same pass.
            Me.RemoveColumn(dbConnection, "iAlgorithmOptions", "ThreatProfileID")
        End If

        If Me.FileVersion < FileVersionManager.GetVersionNumber(2, 2, 2) Then
            ' Add line upgrade data
            Me.AddColumn(dbConnection, "iPowerLines", "Capacity", "DOUBLE")
            Me.ExecuteSQL(dbConnection, "CREATE TABLE iPowerLineUpgrades (" &
                                   "ID LONG PRIMARY KEY, " &
                                   "PowerLineID LONG, " &
                                   "Capacity DOUBLE, " &
                                   "UpgradeCost DECIMAL)", 20)
            Me.ExecuteSQL(dbConnection, "CREATE TABLE oGridLineUpgrades (" &
                                   "ID LONG PRIMARY KEY, " &
                                   "GridID LONG, " &
                                   "LineUpgradeID LONG)", 20)
            Me.AddColumn(dbConnection, "iFacilityServices", "HasPerBlockWeights", "BIT")
            ' As with IsNonGrid above, existing services start with per-block weights switched
            ' off.
            Me.ExecuteSQL(dbConnection, "UPDATE iFacilityServices SET HasPerBlockWeights=FALSE", 20)
            Me.ExecuteSQL(dbConnection, "CREATE TABLE iBlockServiceWeights (" &
                                   "ID LONG PRIMARY KEY, " &
                                   "ServiceID LONG, " &
                                   "BlockID LONG, " &
                                   "Weight DOUBLE)", 20)
            Me.AddColumn(dbConnection, "iFacilities", "ActivationCost", "Decimal")
            ' Every existing facility's new ActivationCost is set to NULL explicitly.
            Me.ExecuteSQL(dbConnection, "UPDATE iFacilities SET ActivationCost=NULL", 20)
        End If
        
        ' A file already at 2.2.3 or newer runs none of the blocks and only gets the success
        ' message below.
        If Me.FileVersion < FileVersionManager.GetVersionNumber(2, 2, 3) Then
            ' Add "facility activation" bool selection field to grid facility connection table
            Me.AddColumn(dbConnection, "oGridFacilityConnection", "IsActivated", "BIT")
        End If
        
        Me.SetStatusText("Database version updated successfully")
        ' Nothing in this method returns False. True comes back once every block that applies has
        ' run.
        Return True
    End Function
    
    ''' <summary>
    ''' Copies each row's ID into its SortOrder, so rows sort in ID order; for example, the row with
    ''' ID 7 gets SortOrder 7. The table name is concatenated into the SQL, so it must be a plain
    ''' table name for a table that has a SortOrder column.
    ''' </summary>
    Private Sub AddSortOrderData(dbConnection As OleDbConnection, tableName As String)
        Me.ExecuteSQL(
            dbConnection, "UPDATE " & tableName & " SET SortOrder = ID", 20)

    End Sub

End Class
