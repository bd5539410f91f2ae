' Holds the application's database model: a DBDataSet shaped by a schema file and filled either
' with fresh static data or from a database file, plus an in-memory results set. New, open, save,
' save-as and close all go through this class, which keeps ApplicationState.FileState in step and
' tracks whether results differ from the file. NewFile and OpenFile both load the schema first and
' finish with AfterModelLoaded, which sets up sort-order monitors and resets the results flags.
' CloseFile closes those monitors again. Derived classes plug in through CreateStaticData,
' AdjustLoadedData, SetupTableSynchronizers and ResultsStateProvider.
Imports DBEngine

Public MustInherit Class DbModel

	Public Event LoadingProgressReport(sender As DbModel, e As DbLoadProgressEventArgs)

	''' <summary>
	''' Derived classes call this during loading to pass progress messages to listeners.
	''' </summary>
	Protected Sub OnLoadingProgress(e As DbLoadProgressEventArgs)
		RaiseEvent LoadingProgressReport(Me, e)
	End Sub

	Public Class DbLoadProgressEventArgs
		Inherits EventArgs

		Public ReadOnly Property Message As String
		Public Sub New(message As String)
			MyBase.New
			Me.Message = message
		End Sub
	End Class

       ''' <summary>
       ''' The underlying DB model
       ''' </summary>
       ''' <remarks>
       ''' The slightly curious naming of the data set is intended to thwart attempts 
       ''' to access the data set directly, instead deferring to model queries and commands
       ''' that handle any other context.
       ''' </remarks>
       Dim WithEvents _dataSet As New DBDataSet()

	Private _tableMonitors As New List(Of IDbMonitor)

	Private _results As New Results.ResultsSet

       Public ReadOnly Property DataSet As DBDataSet
           Get
               Return _dataSet
           End Get
       End Property

	Public ReadOnly Property Results As Results.ResultsSet
		Get
			Return _results
		End Get
	End Property

	Public MustOverride ReadOnly Property ResultsStateProvider As IResultsStateProvider

	' True if data (or results) have been modified after the last Save operation or
	' after the database was created
	Public ReadOnly Property IsDirty As Boolean
		Get
			' Example: after ClearResults on a file that held saved results, HasResults is false
			' but _resultsInFile and _resultsStale are true, so the model stays dirty until saved.
			Return _dataSet.IsDirty() Or (_resultsStale And (_resultsInFile Or _results.HasResults))
		End Get
	End Property

	Public Function NewFile() As Boolean
		LoadSchema()
		CreateStaticData()
		AfterModelLoaded()

		_dataSet.EnableUndoRedo = True

		ApplicationState.FileState = ApplicationState.eFileState.NewFile

		Return True
	End Function

	Public Function OpenFile(filePath As String) As Boolean
		LoadSchema()
           _dataSet.LoadData(New DbProviderMdb64(filePath))
           AfterModelLoaded()

		_dataSet.EnableUndoRedo = True

		ApplicationState.FileState = ApplicationState.eFileState.OpenFile

		Return True
	End Function

	Private Sub LoadSchema()
		Dim schemaPath = IO.Path.Combine(My.Application.Info.DirectoryPath, GlobalSettings.SchemaFile)
		_dataSet.LoadSchema(schemaPath)
	End Sub

	Public Sub CloseFile()
		ClearTableSynchronizers()
		_dataSet.Clear()
		_results.ClearAll()
		_clearedTables.Clear()
		_resultsStale = False
		_resultsInFile = False

		' Checked before FileState is reset below; a model from NewFile was never bound to a
		' database file.
		If ApplicationState.FileState = ApplicationState.eFileState.OpenFile Then
			_dataSet.CloseDatabase()
		End If

           ApplicationState.FileState = ApplicationState.eFileState.NoFile
	End Sub

	Public Function SaveFile() As Boolean
		' A model from NewFile has no file yet and must go through SaveFileAs.
		If ApplicationState.FileState <> ApplicationState.eFileState.OpenFile Then Return False

		' Must run before the flags are reset, because SaveResultsToDatabase only writes when
		' _resultsStale is set.
		PrepareDataForSave()

		_resultsStale = False
		_resultsInFile = _results.HasResults

		' Results tables emptied by ClearResults are also emptied in the file with SQL before the
		' data set is saved.
		For Each table In _clearedTables
			DataSet.Provider.ExecuteSql($"DELETE * FROM {table.Name}")
		Next
		_clearedTables.Clear()

		Return _dataSet.SaveDataSet()
	End Function

	Public Function SaveFileAs(filePath As String) As Boolean
		PrepareDataForSave()

           ' Three cases: the same path reuses the current provider; a different path copies the
           ' current file, closes it and opens the copy; no provider (a new file) creates a fresh
           ' database from the schema.
           Dim newFileProvider = GetProviderToLastSavedState(DataSet, filePath)

           newFileProvider.Open()

		For Each table In _clearedTables
			newFileProvider.ExecuteSql($"DELETE * FROM {table.Name}")
		Next
		_clearedTables.Clear()

		_dataSet.SaveDataAs(newFileProvider)

		_resultsStale = False
		_resultsInFile = _results.HasResults
		ApplicationState.FileState = ApplicationState.eFileState.OpenFile

		Return True
	End Function

	Public Sub ClearResults()
		' With no results held, nothing is marked stale and no tables are queued for deletion.
		If Not _results.HasResults Then Return

		_results.ClearAll()
		_resultsStale = True

		For Each table In _dataSet.Tables.Values
			If table.TableType = eTableType.Results Then
				table.ClearData()
				' Queued so the next save deletes these tables' rows in the file.
				_clearedTables.Add(table)
			End If
		Next
	End Sub

	Protected Overridable Sub CreateStaticData()
		SetVersionInformation()
	End Sub

	Private Sub SetVersionInformation()
		Dim info = EnsureOneRow(_dataSet.Tables("DatabaseVersionInfo"))

		DbUtilities.Update(info, "CreatorName", Application.ProductName)
		DbUtilities.Update(info, "DatabaseMajorVersion", GlobalSettings.CurrentDBMajorVersion)
		DbUtilities.Update(info, "DatabaseMinorVersion", GlobalSettings.CurrentDbMinorVersion)
		DbUtilities.Update(info, "Build", GlobalSettings.CurrentDbBuild)

		Dim version = Split(Application.ProductVersion, ".")
		DbUtilities.Update(info, "CreatorMajorVersion", Integer.Parse(version(0)))
		DbUtilities.Update(info, "CreatorMinorVersion", Integer.Parse(version(1)))
		DbUtilities.Update(info, "PrivateBuild", Integer.Parse(version(2)))
	End Sub

	Private Sub PrepareDataForSave()
		SetVersionInformation()
		SaveResultsToDatabase()
	End Sub

	Private Sub SaveResultsToDatabase()
		' Results are copied back into the data set only when they changed since the last load or
		' save.
		If _resultsStale Then
			Dim builder As New DBDataSetModelBuilder()
			builder.SaveResultsSetToDataSet(_results, DataSet)
		End If
	End Sub

       Private Shared Function GetProviderToLastSavedState(dataset As DBDataSet, filePath As String) As DBProvider
           Dim newFileProvider As DBProvider
           If dataset.Provider IsNot Nothing Then
               ' Full paths are compared so relative and absolute forms of one file count as the
               ' same.
               If IO.Path.GetFullPath(filePath) = IO.Path.GetFullPath(dataset.Provider.FilePath) Then
                   newFileProvider = dataset.Provider
               Else
                   dataset.Provider.CreateCopy(filePath)
                   dataset.Provider.Close()
                   newFileProvider = New DbProviderMdb64(filePath)
               End If
           Else
               newFileProvider = DbProviderMdb64.CreateNewDatabase(filePath, dataset.Schema)
           End If
           Return newFileProvider
       End Function

       Protected Function EnsureOneRow(table As DBTable) As DBRow
		' Only active rows count; a new row is added only when there are none, and the first
		' active row is returned.
		If Not DbUtilities.ActiveRows(table).Any Then
			Dim row = table.NewRow()
			table.AddRow(row)
		End If

		Return DbUtilities.ActiveRows(table).First()
	End Function

	Private Sub AfterModelLoaded()
		AdjustLoadedData()
		SetupSortOrders()
		SetupTableSynchronizers()
		_resultsStale = False
		' Freshly loaded results match the file, so they start out not stale.
		_resultsInFile = _results.HasResults
	End Sub

	Public Overridable Sub AfterResultsGenerated()
		' Marks results as unsaved, so IsDirty reports true and the next save writes them.
		_resultsStale = True
	End Sub

	Protected Overridable Sub AdjustLoadedData()
	End Sub

	Protected Overridable Sub SetupTableSynchronizers()
	End Sub

	Private Sub SetupSortOrders()
		For Each table In DataSet.Tables.Values
			' Each table with a SortOrder column gets a SortOrderManager monitor, which CloseFile
			' closes.
			If (table.Columns.ContainsName("SortOrder")) Then
				AddTableMonitor(New SortOrderManager(table))
			End If
		Next
	End Sub

	Protected Sub AddTableMonitor(monitor As IDbMonitor)
		_tableMonitors.Add(monitor)
	End Sub

	Private Sub ClearTableSynchronizers()
		For Each sync In _tableMonitors
			sync.Close()
		Next
		_tableMonitors.Clear()
	End Sub

       ''' <summary>
       ''' True when the in-memory results differ from what the file holds.
       ''' </summary>
       Private _resultsStale As Boolean
	''' <summary>
	''' True when the file held results at the last load or save.
	''' </summary>
	Private _resultsInFile As Boolean
	''' <summary>
	''' Results tables cleared in memory whose rows still need deleting in the file on the next
	''' save.
	''' </summary>
	Private _clearedTables As New HashSet(Of DBTable)
End Class
