' Saves, exports and upgrades project files, validates input, starts optimization runs and manages
' the bottom dock tabs and status bar for the main window. FileSave and FileSaveAs both go through
' CanSaveFile, which calls ValidateInput. ValidateInput runs a fresh DBModelValidator whose events
' fill the fgError grid and step sbProgress, and it returns a logger that callers count by
' severity. SimulationInitRun closes open screens, then calls SimulationInitTrial, which uses the
' same validation to refuse or confirm a run. msFilePath, mbNewFile, moDataSet, moDataModel and
' the status bar controls are shared by all of these methods.
Imports System.ComponentModel
Imports System.Threading
Imports OutlookStyle
Imports Dravotix.MADS
Imports Dravotix.MADS.ApplicationUtils.Validation
Imports ReNCAT.JEGA
Imports ReNCAT.Burden

Partial Public Class frmMainMDI
  Inherits System.Windows.Forms.Form

  'Required by the Windows Form Designer

  Private WithEvents fgNavResults As NavigationMenu

#Region "Save and Open File"

  ''' <summary>
  ''' Save file by the saved filename
  ''' </summary>
  Private Function FileSave() As Boolean
    Dim udtFile As New System.IO.FileInfo(msFilePath)

    ' Or evaluates both sides, so the file attribute and the data set's read-only mode are both
    ' checked. Either one turns a plain save into an offer to Save As under another name.
    If udtFile.IsReadOnly Or moDataSet.IsReadOnly Then
      If MessageBox.Show(Me, String.Format(Message.FileSaveReadOnly, msFilePath), _
                         Application.ProductName, MessageBoxButtons.YesNo, _
                         MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
        Return FileSaveAs()
      Else
        Return False
      End If
    End If

    ' Validation errors here only ask for confirmation, while SimulationInitTrial refuses to run
    ' with any error.
    If Not CanSaveFile() Then Return False

    Dim liTime As Long = Now.Ticks

    Me.Cursor = Cursors.WaitCursor
    ' DoEvents lets the wait cursor and the status text repaint before SaveFile blocks the UI
    ' thread.
    Application.DoEvents()

    sbMain.Text = String.Format("Saving '{0}'...", msFilePath)
    Application.DoEvents()

    moDataModel.SaveFile()

    ' Close child data screen and results
    For Each oForm As Form In Me.MdiChildren
      ' Input screens stay open, and every other UIForm is unregistered and closed. Forms that are
      ' not UIForm are skipped by the TypeOf test.
      If TypeOf oForm Is UIForm AndAlso CType(oForm, UIForm).Category <> eFormCategory.Input Then
        RemoveMDIChild(oForm)
        oForm.Close()
      End If
    Next
    fgNavResults.CloseAllScreens()

    ' Clearing this flag makes the next Save As propose the current path instead of the default
    ' new file name.
    mbNewFile = False

    UpdateMainMenu(False)
    UpdateChildMenuState()

    sbMain.Text = "Ready"
    Me.Cursor = Cursors.Default
    ' Ticks are 100 ns units, so dividing by TimeSpan.TicksPerMillisecond (10000) gives
    ' milliseconds. For example, 25,000,000 ticks shows as 2500.
    sbTime.Text = String.Format("File Save time: {0}", (Now.Ticks - liTime) / TimeSpan.TicksPerMillisecond)

    Return True
  End Function

  Private Function FileSaveAs() As Boolean
    If mbNewFile Then
      ' A new file proposes the default name in the dialog's initial directory, and an existing
      ' file proposes its own path.
      FileSaveAsDlg.FileName = FileSaveAsDlg.InitialDirectory & GlobalSettings.DefaultNewFileName
    Else
      FileSaveAsDlg.FileName = msFilePath
    End If

    If FileSaveAsDlg.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Return False

    Dim sNewFile As String = FileSaveAsDlg.FileName

    ' Validation runs after the dialog, so declining it returns before msFilePath is changed.
    If Not CanSaveFile() Then Return False

    'Disallow saving to the current file if it is either set to read-only or the app is in read-only mode
    Dim udtNewFile As New System.IO.FileInfo(sNewFile)
    If (udtNewFile.Exists AndAlso udtNewFile.IsReadOnly) Or (sNewFile = msFilePath AndAlso moDataSet.IsReadOnly) Then
      MessageBox.Show(Me, Message.FileSaveAsReadOnly, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      Return False
    End If

    ' The comparison ignores case and is taken before msFilePath is overwritten, so "C:\A.db"
    ' against "c:\a.DB" counts as the same file and uses SaveFile rather than SaveFileAs.
    Dim bSameFile As Boolean = (msFilePath.ToLower = sNewFile.ToLower)
    msFilePath = sNewFile
    ' The title is the text after the last backslash; with no backslash LastIndexOf gives -1, so
    ' the whole path becomes the title.
    msFileTitle = sNewFile.Substring(sNewFile.LastIndexOf("\") + 1)

    Dim liTime As Long = Now.Ticks

    Me.Cursor = Cursors.WaitCursor
    Application.DoEvents()

    sbMain.Text = String.Format("Saving '{0}'...", msFilePath)
    Application.DoEvents()

    If bSameFile Then
      moDataModel.SaveFile()
    Else
      moDataModel.SaveFileAs(msFilePath)
    End If
    ' The recent-files list gets the new path whether the file was saved in place or under a new
    ' name.
    moAppSetting.MRUAddItem(msFilePath)

    ' Close child data screen and results
    For Each oForm As UIForm In Me.MdiChildren
      If oForm.Category <> eFormCategory.Input Then
        RemoveMDIChild(oForm)
        oForm.Close()
      End If
    Next
    fgNavResults.CloseAllScreens()

    mbNewFile = False

    Me.Text = msFileTitle & " - " & Application.ProductName
    sbFile.Text = msFileTitle
    sbFile.ToolTipText = sNewFile
    sbMain.Text = "Ready"
    Me.Cursor = Cursors.Default
    sbTime.Text = String.Format("File Save time: {0}", (Now.Ticks - liTime) / TimeSpan.TicksPerMillisecond)

    Return True
  End Function

  ''' <summary>
  ''' Writes all parameters out to JSON file.
  ''' </summary>
  Public Sub ExportData()
    Dim saveDlg As New SaveFileDialog()
    saveDlg.Filter = "JSON file|*.json"
    saveDlg.FileName = "rencat_export.json"
    saveDlg.OverwritePrompt = True
    ' Only Cancel stops the export, and the dialog is shown without an owner window.
    Dim result As DialogResult = saveDlg.ShowDialog()
    If (result = System.Windows.Forms.DialogResult.Cancel) Then
      Exit Sub
    End If
    Dim sNewFile As String = saveDlg.FileName

    'Disallow saving to the current file if it is either set to read-only or the app is in read-only mode
    Dim udtNewFile As New System.IO.FileInfo(sNewFile)
    ' This is the same read-only guard as in FileSaveAs, checking both the target file's attribute
    ' and the open file's read-only mode.
    If (udtNewFile.Exists AndAlso udtNewFile.IsReadOnly) Or (sNewFile = msFilePath AndAlso moDataSet.IsReadOnly) Then
      MessageBox.Show(Me, "Cannot save on top of the currently open file", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      Exit Sub
    End If

    ' FileMode.Create truncates an existing file, and FileShare.None keeps others out while
    ' writing. Using closes the stream even if the writer throws.
    Using stream As New IO.FileStream(sNewFile, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)
      Json.RencatJsonWriter.WriteAllRencatData(stream, moDataModel.DataSet, moDataModel.Results)
    End Using

    MessageBox.Show("Export Complete", "Export Results to JSON", MessageBoxButtons.OK, MessageBoxIcon.Information)
  End Sub

  Public Sub FileUpdateProgress(ByVal sender As Object, ByVal e As DBEngine.DBProgressEventArgs) Handles moDataSet.ProgressUpdate
    sbMain.Text = e.Message
    ' Percent is treated as a fraction of 1: a Percent of 0.25 with a Maximum of 200 sets the bar
    ' to 50.
    sbProgress.Value = CInt(e.Percent * sbProgress.Maximum)
    Application.DoEvents()
  End Sub

  Public Sub DataModelLoadProgressUpdate(ByVal sender As Object, ByVal e As DbModel.DbLoadProgressEventArgs) Handles moDataModel.LoadingProgressReport
    sbMain.Text = e.Message
    Application.DoEvents()
  End Sub


  ''' <summary>
  ''' Both arguments are ByRef, and sFile is rewritten to the path the user picked, so the caller
  ''' continues with the upgraded copy.
  ''' </summary>
  Private Function FileUpdateMDBVersion(ByRef sFile As String, ByRef oFileVersion As FileVersionManager) As Boolean
    Dim sFileTitle As String = sFile.Substring(sFile.LastIndexOf("\") + 1)

    FileSaveAsDlg.FileName = sFile
    If FileSaveAsDlg.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Return False

    Dim udtNewFile As New System.IO.FileInfo(FileSaveAsDlg.FileName)

    ' The loop repeats until the chosen target is missing or writable. Answering No or cancelling
    ' the dialog returns False without changing sFile.
    While udtNewFile.Exists AndAlso udtNewFile.IsReadOnly
      If MessageBox.Show(Me, Message.FileUpdateReadonly, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then Return False
      If FileSaveAsDlg.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Return False

      udtNewFile = New System.IO.FileInfo(FileSaveAsDlg.FileName)
    End While

    ' sFileTitle is reused to hold the original path for the copy below.
    sFileTitle = sFile
    sFile = FileSaveAsDlg.FileName

    Me.Cursor = Cursors.WaitCursor
    Application.DoEvents()

    'Only make a copy of the original file if we are saving to a new file name
    If sFileTitle <> sFile Then
      ' The original is copied to the new name first, so the version update acts on the copy and
      ' leaves the source file untouched.
      FileCopy(sFileTitle, sFile)
    End If

    Return oFileVersion.UpdateFileVersion(sFile)
  End Function
#Region " Save "
  Private Function CanSaveFile() As Boolean
    fgNavInput.Focus()

    Dim logger As ValidationLogger(Of DBEngine.DBDataSet) = ValidateInput()

    ' Only Error-severity issues count here; warnings never prompt on save.
    Dim iErrorCount As Integer = logger.IssuesBySeverity(ValidationIssue.SeverityLevel.[Error]).Count

    If iErrorCount > 0 Then
      Dim sMsg As String = Message.VerifyFileSaveWithOneError
      ' One error uses the singular message, and more than one fills the count into the plural
      ' message.
      If iErrorCount > 1 Then sMsg = String.Format(Message.VerifyFileSaveWithMultipleErrors, iErrorCount)

      If MessageBox.Show(Me, sMsg, Application.ProductName, _
                         MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Return False
    End If

    Return True
  End Function

#End Region
#End Region

#Region "Simulation Commands"

  '''
  ''' handle the first time starting a simulation
  '''
  Private Function SimulationInitRun(ByVal do_warm_start As Boolean) As Boolean
    Me.Cursor = Cursors.WaitCursor

    If ApplicationState.ResultsExist() Then
      If MessageBox.Show(Me, Message.RunPreviousResults, _
                         Application.ProductName, MessageBoxButtons.YesNo, _
                         MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then Return False
      ' A warm start keeps the previous results; otherwise they are cleared once the user agrees
      ' to rerun.
      If Not do_warm_start Then moDataModel.ClearResults()
    End If

    ' Close all child data screen
    For Each oForm As UIForm In moNavInputFormRowMap.Keys
      ' The navigation row's column 3 stops referring to the form before the form is closed.
      moNavInputFormRowMap(oForm).Item(3) = Nothing

      oForm.Close()
    Next
    ' The map is cleared after the loop because removing keys while enumerating them would throw.
    moNavInputFormRowMap.Clear()

    fgNavInput.Row = 0

    ' Close all result screen
    fgNavResults.CloseAllScreens()

    ' The map was just cleared, so this is always True at this point.
    mbFirstChildMDI = (moNavInputFormRowMap.Count = 0)
    ' Display Simulation Tab
    OutlookPanel1.SelectedIndex = MenuPanelIndex.Results

    sbMain.Text = "Initializing optimization run..."
    Application.DoEvents()

    ' The result is only the validation verdict; no optimization is started here.
    Return SimulationInitTrial()
  End Function

  Private Sub BeginSimulationTrial(ByVal do_warm_start As Boolean)
  End Sub

  '''
  ''' Optimization end for reason other than Stop clicked
  '''
  Private Sub OnSimulationEnd(ByVal success As Boolean)
    If success Then
      sbMain.Text = "Optimization run succeeded"
    Else
      sbMain.Text = "Optimization run failed"
    End If

    Me.Cursor = Cursors.Default

    ' After a Pause the menus and Paused state stay as they are. Any other end returns to Editing
    ' and hides the progress bar.
    If ApplicationState.RunState <> ApplicationState.eRunState.Paused Then
      ' Stopped if not after a Pause
      ApplicationState.RunState = ApplicationState.eRunState.Editing
      sbProgress.Visible = False

      UpdateMainMenu(True)
    End If
  End Sub

  Private Sub SimulationPause()
    ' do not set to default cursor

    Application.DoEvents()

    ApplicationState.RunState = ApplicationState.eRunState.Paused

    UpdateMainMenu(True)
  End Sub

  Private Sub SimulationSingleStep()
  End Sub

  '''
  ''' Callback method for Simulation End
  '''
  Private Sub SimulationStop()
  End Sub

  '''
  ''' handle Run and Resume if it is not the same trial
  '''
  Private Function SimulationInitTrial() As Boolean
    Dim oLogger As ValidationLogger(Of DBEngine.DBDataSet) = ValidateInput()

    Dim iErrorCount As Integer = oLogger.IssuesBySeverity(ValidationIssue.SeverityLevel.[Error]).Count

    ' Flag input has error
    If iErrorCount > 0 Then
      ' Any error blocks the run outright, while warnings below only ask Yes/No. With 3 errors the
      ' text reads "There are 3 errors in the input".
      Dim errorCountText = If(iErrorCount = 1, "is 1 error", String.Format("are {0} errors", iErrorCount))
      MessageBox.Show(Me, String.Format("There {0} in the input. Please correct all errors before running the optimization.", errorCountText), _
                      Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
      Return False
    Else
      Dim warningIssues = oLogger.IssuesBySeverity(ValidationIssue.SeverityLevel.Warning)
      If warningIssues.Count > 0 Then
        Dim warningCountText = If(warningIssues.Count = 1, "is 1 warning", String.Format("are {0} warnings", warningIssues.Count))

        Return MessageBox.Show(Me, String.Format("There {0} in the input. Do you want to run the optimization anyway?", warningCountText), _
                               Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes
      End If
    End If


    Return True
  End Function

  Private Function SimulationRunTrialAsync() As Task(Of Boolean)
    Dim _cancelSource As CancellationTokenSource = New CancellationTokenSource()

    ' Progress(Of T) captures the UI synchronization context when it is built here, so status
    ' reports reach the status form on the UI thread.
    Dim progress As Progress(Of OptimizationManager.StatusReport) = New Progress(Of OptimizationManager.StatusReport)()
    Dim optMgr As OptimizationManager = New OptimizationManager()
    ' The status form shares the same CancellationTokenSource whose token goes to
    ' RunOptimizationAsync, so it can cancel the run.
    Dim frmExecStatus = New frmOptimizationExecution(optMgr, progress, _cancelSource)
    Util.CenterControl(frmExecStatus, Me)
    frmExecStatus.Show(Me)
    ' The task is returned without awaiting, and the status form is shown modeless, so the caller
    ' decides how to await the result.
    Return optMgr.RunOptimizationAsync(Me.moDataSet, Me.moDataModel.Results, progress, _cancelSource.Token)
  End Function

#End Region

#Region "Dock Window"
  Private Sub ShowTab(ByRef oTab As C1.Win.C1Command.C1DockingTabPage)
    If oTab IsNot Nothing Then
      Me.C1DockBottom.Show()
      oTab.TabVisible = True

      Dim oDockingTab As C1.Win.C1Command.C1DockingTab = oTab.Parent

      ' A tab that has left every dock, or whose dock has lost its own parent, is put back into
      ' the bottom docking tab.
      If oDockingTab Is Nothing OrElse oDockingTab.Parent Is Nothing Then
        Me.C1DockingTabBottom.TabPages.Add(oTab)
        oDockingTab = Me.C1DockingTabBottom
      End If

      oDockingTab.Show()
      oDockingTab.SlideShowPage(oTab)
      ' Turning off auto-hide keeps the shown page pinned instead of sliding away.
      oDockingTab.AutoHiding = False
      oTab.Focus()
    End If
  End Sub

  ''' <summary>
  ''' One handler serves all three tabs and resyncs every View menu check, whichever tab changed.
  ''' </summary>
  Private Sub tbPageError_TabVisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbPageError.TabVisibleChanged, tbEditHistory.TabVisibleChanged, tbDiagnostic.TabVisibleChanged
    tsViewChangeHistory.Checked = tbEditHistory.TabVisible
    tsViewErrors.Checked = tbPageError.TabVisible
    tsViewDiagnosticResults.Checked = tbDiagnostic.TabVisible
  End Sub
#End Region

#Region "Check Integrity"
  Public Function ValidateInput() As ValidationLogger(Of DBEngine.DBDataSet)
    fgError.ExtendLastCol = True
    fgError.Redraw = False
    ' A row count of 1 keeps only the header row and drops issues from the previous run. Redraw
    ' stays off until all rows are added.
    fgError.Rows.Count = 1

    Dim validator As New DBModelValidator()
    sbMain.Text = "Checking project for errors..."
    Application.DoEvents()
    Me.Cursor = Cursors.WaitCursor
    ' The maximum equals the validator's step count, and OnProgress calls PerformStep on each
    ' completed step.
    sbProgress.Maximum = validator.ValidationStepCount()
    sbProgress.Value = 0
    sbProgress.Visible = True

    ' Handlers are attached to this validator only for the duration of the checks and removed
    ' afterwards, while the logger collects the same issues for the callers.
    AddHandler validator.ValidationIssueDetected, AddressOf OnValidationIssue
    AddHandler validator.ValidationStepComplete, AddressOf OnProgress

    Dim logger As New ValidationLogger(Of DBEngine.DBDataSet)()
    logger.Attach(validator)

    validator.Validate(moDataSet)
    ' Validate and CheckIntegrity both report into the same grid and logger, so the counts cover
    ' both passes.
    validator.CheckIntegrity(moDataSet)

    RemoveHandler validator.ValidationIssueDetected, AddressOf OnValidationIssue
    RemoveHandler validator.ValidationStepComplete, AddressOf OnProgress

    logger.Detach(validator)

    sbProgress.Visible = False
    fgError.AutoSizeCols()
    fgError.Redraw = True

    tbPageError.CaptionText = GenerateValidationSummaryMessage(logger)

    sbMain.Text = "Ready"
    Me.Cursor = Cursors.Default

    ' The error tab opens for any issue of any severity, not only errors.
    If logger.AllIssues.Count > 0 Then
      ShowTab(tbPageError)
    End If

    Return logger
  End Function

  Private Function GenerateValidationSummaryMessage(ByVal logger As ValidationLogger(Of DBEngine.DBDataSet)) As String
    Dim iSize As Integer = logger.AllIssues.Count

    If iSize = 0 Then Return "No errors were found."

    Dim iErrorCount As Integer = logger.IssuesBySeverity(ValidationIssue.SeverityLevel.[Error]).Count
    Dim iWarningCount As Integer = logger.IssuesBySeverity(ValidationIssue.SeverityLevel.Warning).Count

    ' Each part is empty when its count is 0, and " and " appears only when both are present. For
    ' 2 errors and 1 warning the result is "2 errors and 1 warning were found."
    Dim sErrorCount As String = If(iErrorCount = 0, "", String.Format("{0} error{1}", iErrorCount, If(iErrorCount > 1, "s", "")))
    Dim sAnd As String = If(iErrorCount > 0 And iWarningCount > 0, " and ", "")
    Dim sWarningCount As String = If(iWarningCount = 0, "", String.Format("{0} warning{1}", iWarningCount, If(iWarningCount > 1, "s", "")))

    ' "was" or "were" depends on the total across all severities, including Information issues.
    Return String.Format("{0}{1}{2} {3} found.", sErrorCount, sAnd, sWarningCount, If(iSize > 1, "were", "was"))
  End Function

  Private Sub OnValidationIssue(ByVal validator As Object, ByVal model As DBEngine.DBDataSet, ByVal issue As ValidationIssue)
    fgError.Rows.Count += 1
    Dim row As C1.Win.C1FlexGrid.Row = fgError.Rows(fgError.Rows.Count - 1)

    row(0) = issue.Severity
    fgError.SetCellImage(fgError.Rows.Count - 1, 0, SeverityToImage(issue.Severity))
    row(1) = issue.Grouping
    row(2) = issue.ItemLabel
    ' Trailing whitespace is trimmed and line feeds become ", ", so "a\nb\n" shows as "a, b" in a
    ' single grid row.
    row(3) = issue.Message.TrimEnd().Replace(ControlChars.Lf, ", ")
  End Sub

  Private Function SeverityToImage(ByVal severity As ValidationIssue.SeverityLevel) As Drawing.Image
    Select Case severity
      Case ValidationIssue.SeverityLevel.[Error]
        Return My.Resources.ErrorSmall
      Case ValidationIssue.SeverityLevel.Warning
        Return My.Resources.WarningSmall
      Case ValidationIssue.SeverityLevel.Information
        Return My.Resources.InformationSmall
      Case Else
        ' Unknown severities get no image in the grid cell.
        Return Nothing
    End Select
  End Function


  ' Private variables

  Private Sub OnProgress(ByVal validator As Object, ByVal model As DBEngine.DBDataSet)
    sbProgress.PerformStep()
  End Sub

  Public Sub ProgressMax(ByVal iMax As Integer)
    miProgressMax = iMax
    sbProgress.Value = 0
    ' The bar is rescaled to 50 positions, and ProgressValue maps values from 0 to miProgressMax
    ' onto that range.
    sbProgress.Maximum = 50
  End Sub

  Public Sub ProgressValue(ByVal iVal As Integer)
    If iVal > miProgressMax Then iVal = miProgressMax
    ' With miProgressMax 200 and iVal 50, 50/200*50 is 12.5, and CInt rounds half to even, giving
    ' 12. The bar only ever moves forward.
    Dim iNewValue As Integer = CInt(iVal / miProgressMax * sbProgress.Maximum)
    If iNewValue > sbProgress.Value Then sbProgress.Value = iNewValue
  End Sub

  Private Sub tbDockingTab_TabPageClosing(ByVal sender As Object, ByVal e As C1.Win.C1Command.TabPageCancelEventArgs) _
                                           Handles C1DockingTabBottom.TabPageClosing
    ' Closing is cancelled and the page is hidden instead, so ShowTab can bring the same page back
    ' later.
    e.Cancel = True
    e.TabPage.TabVisible = False
  End Sub

  Private Sub frmMainMDI_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SystemColorsChanged
    AdjustTheme()
    ' System color changes reapply the theme to the main form and then to every MDI child.
    For Each oForm As UIForm In Me.MdiChildren
      oForm.AdjustThemeStyle()
    Next
  End Sub

#End Region

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

End Class
