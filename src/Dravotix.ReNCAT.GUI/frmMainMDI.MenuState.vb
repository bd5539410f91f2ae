' Main MDI window state that keeps the menus, toolbar buttons and status bar in step with the open
' file, the application run state and the active child form. Load builds the settings, grid styles
' and captions, binds the data model's data set and results provider, and then runs both menu
' passes. UpdateMainMenu covers file-level and run-level commands, while UpdateChildMenuState
' covers editing and view commands taken from the active child's operation state. Activating a
' child, or a child taking the focus, reruns both passes and selects the matching navigation row.
' Closing is refused during a run and otherwise depends on closing the file.
Imports DBEngine
Imports Dravotix.ReNCAT.GUI.UI

Partial Public Class frmMainMDI
    Inherits Form

    ''' <summary>
    ''' Assigned in Load from the data model; its UndoLevel and RedoLevel drive the undo and redo
    ''' items, so UpdateChildMenuState needs it set before it runs.
    ''' </summary>
    Private WithEvents moDataSet As DBDataSet
    Private WithEvents moDataModel As New RencatDbModel
    ''' <summary>
    ''' Taken from the data model in Load and also published through
    ''' ApplicationState.ResultsProvider.
    ''' </summary>
    Private WithEvents mResultsState As IResultsStateProvider
    ''' <summary>
    ''' Built in Load with the product key, this form and the recent-files menu; its Enable follows
    ''' the Open button, and its settings are saved only when closing goes ahead.
    ''' </summary>
    Private WithEvents moAppSetting As ApplicationSettings

    ''' <summary>
    ''' Path and title of the open model; empty when no file is open.
    ''' </summary>
    Private msFilePath As String = ""
    Private msFileTitle As String = ""
    ''' <summary>
    ''' Read by UpdateMainMenu: with no file, the Edit, Project and Windows menus are disabled, and
    ''' a new, unsaved file has File Properties disabled.
    ''' </summary>
    Private mbHasFile As Boolean = False
    Private mbNewFile As Boolean = False
    ''' <summary>
    ''' Change history must exist for the history viewer, clear and export items to be enabled.
    ''' </summary>
    Private mbHasHistory As Boolean = False
    ''' <summary>
    ''' These two flags control only visibility of their Tools items and of the separator above
    ''' them; enabling still needs an open file.
    ''' </summary>
    Private mbImportCombatDamage As Boolean = False
    Private mbLogFootPrint As Boolean = False
    ''' <summary>
    ''' Links a child form to its row in the input navigation grid, so RemoveMDIChild can clear that
    ''' row's form column when the form goes away.
    ''' </summary>
    Private moNavInputFormRowMap As New Dictionary(Of Form, C1.Win.C1FlexGrid.Row)
    ''' <summary>
    ''' Row lookup keyed by a table name string.
    ''' </summary>
    Private moTableToRowMap As New Dictionary(Of String, C1.Win.C1FlexGrid.Row)
    ''' <summary>
    ''' True until a child is activated; that first child is maximized, and the flag is set again
    ''' once no child is active.
    ''' </summary>
    Private mbFirstChildMDI As Boolean = True
    ''' <summary>
    ''' True only while OnMdiChildActivate selects the navigation row for the new child.
    ''' </summary>
    Private mbActivateMDI As Boolean = False
    ''' <summary>
    ''' The active child when it is a UIForm, otherwise Nothing; declared WithEvents so its
    ''' OperationStateChanged refreshes the child menu state.
    ''' </summary>
    Private WithEvents moActiveMDIForm As UIForm = Nothing
    Private msLogFootPrint As String = ""
    ''' <summary>
    ''' Must be true for Run and Warm Run to be enabled.
    ''' </summary>
    Private mAllowOptimization As Boolean = True
    ''' <summary>
    ''' Watches key input on the form and its input navigation grid.
    ''' </summary>
    Private WithEvents superUserDetector As New KeyPatternMonitor

    Private miProgressMax As Integer = 0

#Region "MainMDI Window Process"

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.components.Add(superUserDetector)
        superUserDetector.AddControlToMonitor(Me)
        superUserDetector.AddControlToMonitor(Me.fgNavInput)
        ' Shares this form and the data model through Utilities for code that has no reference to
        ' the main window.
        Utilities.TopLevelForm = Me
        Utilities.DataModel = moDataModel
        ' Double buffering with all painting in WM_PAINT cuts flicker when the window repaints.
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
    End Sub

    Private Sub frmMainMDI_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        moAppSetting = New ApplicationSettings(GlobalSettings.ProductKey, Me, tsFileMRU)
        ' Mono sizes an auto-sized ToolStripPanel to its first row only, which hides the toolbar.
        ToolStripPanel.AutoSize = False
        ' Adjust for theme
        C1DockingTabLeft.BackColor = ProfessionalColors.ToolStripGradientBegin
        C1DockingTabPageNavigation.BackColor = ProfessionalColors.ToolStripGradientBegin
        ' Settings are reloaded before StyleFontSize is read, so the font size comes from the
        ' stored values.
        My.Settings.Reload()
        sbTime.Visible = False
        AdjustTheme()
        FontSetSize(My.Settings.StyleFontSize)
        ' Each tab-separated entry defines one named grid style; the Subtotal styles set how node
        ' levels look in the navigation grid.
        fgNavInput.Styles.ParseString("Normal{Font:Microsoft Sans Serif, 8.25pt;" & "BackColor:Window;" & "Border:Flat,0,Control,Both;" & "}" & vbTab & "Fixed{BackColor:Control;" & "ForeColor:ControlText;" & "Border:Flat,1,ControlDark,Both;" & "BackgroundImageLayout:Hide;}" &
        vbTab & "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Focus{BackColor:Highlight;ForeColor:ActiveCaptionText;}" & vbTab & " Search{BackColor:Highlight;ForeColor:HighlightText;}" & vbTab & "Frozen{}" & vbTab & "EmptyArea{BackColor:Window;Border:None,1,Black,Both;}" & vbTab & "GrandTotal{BackColor:Black;ForeColor:White;}" & vbTab & "Subtotal0{" & _
        "Font:Microsoft Sans Serif, 8.5pt, style=Bold;" & "BackColor:Window;" & "ForeColor:Highlight;}" & vbTab & "Subtotal1{" & "Font:Microsoft Sans Serif, 8.5pt;" & "BackColor:Window;" & "ForeColor:RoyalBlue;}" & vbTab & "Subtotal2{" & "BackColor:ControlDarkDark;" & "ForeColor:White;}" & vbTab & "Subtotal3{" & "BackColor:ControlDarkDark;" & "ForeColor:White;}" & vbTab & "Subtotal4{" & _
        "BackColor:ControlDarkDark;" & "ForeColor:White;}" & vbTab & "Subtotal5{" & "BackColor:ControlDarkDark;" & "ForeColor:White;}" & vbTab)
        ' Custom visual style keeps the grids' own cell styles instead of a built-in theme.
        fgError.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        fgEditHistory.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Custom
        ' Error and edit history tabs start hidden until there is something to show.
        tbEditHistory.TabVisible = False
        tbPageError.TabVisible = False
        Text = "No File - " & Application.ProductName
        meMDIWindowState = FormWindowState.Maximized
        sbMain.Text = ""
        sbFile.Text = "            "
        sbRows.Text = "     "
        sbTime.Text = "     "
        sbRows.Visible = False
        sbProgress.Visible = False
        sbProgress.Step = 1
        NavPageInput.Caption = "Input Editor"
        NavPageResults.Caption = "Results Explorer"
        OutlookPanel1.SelectedIndex = MenuPanelIndex.Input
        C1DockingTabBottom.AutoHiding = True
        C1DockLeft.Hide()
        C1DockBottom.Hide()
        ' The data set and results provider are bound before the menu passes run, because
        ' UpdateChildMenuState reads the undo and redo levels from the data set.
        moDataSet = moDataModel.DataSet
        mResultsState = moDataModel.ResultsStateProvider
        ApplicationState.ResultsProvider = mResultsState
        ' False here because no child form exists yet to update.
        UpdateMainMenu(False)
        UpdateChildMenuState()
        tbMDI.Visible = False ' Disable for now will need to get back to first child in another way.
        tsbVersion.Text = "Version " & Application.ProductVersion.ToString
        Me.Focus()
    End Sub

    Protected Overrides Sub OnFormClosing(e As System.Windows.Forms.FormClosingEventArgs)
        ' Moving the focus to the navigation grid first lets a grid editor in a child commit its
        ' pending edit before the close checks.
        fgNavInput.Focus()
        ' A running or paused run blocks closing: the user is warned and the close is cancelled
        ' without touching the file.
        If ApplicationState.RunState = ApplicationState.eRunState.Running Or ApplicationState.RunState = ApplicationState.eRunState.Paused Then
            MessageBox.Show(Me, Message.NoExitWhileRunning, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            e.Cancel = True
            Exit Sub
        End If
        ' The window closes only when FileClose returns True; otherwise the close is cancelled.
        e.Cancel = Not Me.FileClose()
        ' Window bounds and the recent files are kept for the next run.
        If Not e.Cancel Then moAppSetting.SaveSettings()
        ' The base call raises FormClosing with the cancel state set above.
        MyBase.OnFormClosing(e)
    End Sub

    Protected Overrides Sub OnMdiChildActivate(ByVal e As EventArgs)
        ' Category of the previously active child, read before moActiveMDIForm is replaced; keeps
        ' its default value when there was none.
        Dim ePreviousCategory As eFormCategory
        MyBase.OnMdiChildActivate(e)
        UpdateChildMenuState()
        UpdateMainMenu(False)
        If moActiveMDIForm IsNot Nothing Then
            ePreviousCategory = moActiveMDIForm.Category
        End If

        ' TryCast leaves Nothing when the new child is not a UIForm or no child is active, which
        ' detaches the old form's event handler.
        moActiveMDIForm = TryCast(ActiveMdiChild, UIForm)
        If ActiveMdiChild IsNot Nothing And mbFirstChildMDI Then
            ActiveMdiChild.WindowState = FormWindowState.Maximized
            mbFirstChildMDI = False
        End If
        If ActiveMdiChild IsNot Nothing Then
            mbActivateMDI = True
            '-> For the current MDI child 
            Dim oChildForm As UIForm = DirectCast(ActiveMdiChild, UIForm)
            ' The input grid is searched first; the results grid only when the form has no input
            ' row, and the panel showing the found row is brought forward.
            If fgNavInput.SelectMenuItemOfForm(oChildForm) Then
                OutlookPanel1.SelectedIndex = MenuPanelIndex.Input
            ElseIf fgNavResults.SelectMenuItemOfForm(oChildForm) Then
                OutlookPanel1.SelectedIndex = MenuPanelIndex.Results
            End If
            mbActivateMDI = False
        Else
            ' When the last child closes and it was an input form, the input grid selection is
            ' cleared.
            If ePreviousCategory = eFormCategory.Input Then
                fgNavInput.Row = -1
            End If
            mbFirstChildMDI = True
        End If
        MenuMain.Refresh()
    End Sub

    Private Sub OnMdiChildGotFocus(ByVal sender As Object, ByVal e As EventArgs)
        ' Mono does not raise MdiChildActivate when a click activates a child, nor the child's
        ' Activated when the focus returns to one of its controls, but it gives the child the
        ' focus. Where MdiChildActivate has already made the child moActiveMDIForm, nothing is left.
        If sender IsNot moActiveMDIForm Then OnMdiChildActivate(e)
    End Sub

    ''' <summary>
    ''' Raised by the active child when its copy, paste, add or filter abilities change.
    ''' </summary>
    Private Sub OnActiveFormStateChanged(ByVal sender As IOperationTarget) Handles moActiveMDIForm.OperationStateChanged
        UpdateChildMenuState()
    End Sub

    '--------------------------------------------------------------
    ' Purpose:	Make a grid row visible so hidden rows do not mess
    '			around with the it.

    Private Sub MakeRowVisible(ByRef oGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal iRow As Integer)
        Dim iParent As Integer
        Dim oRow As C1.Win.C1FlexGrid.Row

        For iParent = iRow - 1 To 1 Step -1
            oRow = oGrid.Rows.Item(iParent)
            If oRow.IsNode Then
                oRow.Node.EnsureVisible()
                oRow.Node.Expanded = True
                oGrid.ShowCell(iRow, 1)
                Exit For
            End If
        Next iParent
        oGrid.ShowCell(iRow, 1)

    End Sub

    ''' <summary>
    ''' Enables or disables file, project, tools and window commands from mbHasFile, the history
    ''' flags and ApplicationState.RunState, mirroring each menu item onto its toolbar button. With
    ''' bUpdateChild True, the active UIForm also refreshes its own menu and the child menu state is
    ''' recomputed.
    ''' </summary>
    Public Sub UpdateMainMenu(ByVal bUpdateChild As Boolean)
        Dim bFileEditable As Boolean

        ' set certain menu to enable if file if open
        bFileEditable = mbHasFile And ApplicationState.RunState = ApplicationState.eRunState.Editing

        tsmEdit.Enabled = mbHasFile
        tsmTools.Enabled = True
        tsmProject.Enabled = mbHasFile
        tsmWindows.Enabled = mbHasFile

        ' Update Main menu tool strip
        tsFileOpen.Enabled = ApplicationState.RunState = ApplicationState.eRunState.NoModel Or ApplicationState.RunState = ApplicationState.eRunState.Editing
        tsFileNew.Enabled = tsFileOpen.Enabled
        tsFileSave.Enabled = bFileEditable
        tsFileSaveAs.Enabled = bFileEditable
        tsFileExport.Enabled = mbHasFile
        tsFileClose.Enabled = bFileEditable
        tsFileProperties.Enabled = mbHasFile And Not mbNewFile
        tsbFileNew.Enabled = tsFileNew.Enabled
        tsbFileOpen.Enabled = tsFileOpen.Enabled
        tsbFileClose.Enabled = tsFileClose.Enabled
        tsbFileSave.Enabled = tsFileSave.Enabled
        tsViewErrors.Enabled = mbHasFile
        tsViewChangeHistory.Enabled = mbHasFile And mbHasHistory

        ' Project tab menu group
        tsbPopulate.Enabled = ApplicationState.RunState = ApplicationState.eRunState.Editing
        ' Run resumes from Paused as well as starting from Editing; Warm Run needs existing
        ' results and the Editing state.
        tsbProjectRun.Enabled = (ApplicationState.RunState = ApplicationState.eRunState.Editing Or ApplicationState.RunState = ApplicationState.eRunState.Paused) And mAllowOptimization
        tsbProjectWarmRun.Enabled = mbHasFile AndAlso ApplicationState.RunState = ApplicationState.eRunState.Editing AndAlso ApplicationState.ResultsExist AndAlso mAllowOptimization
        tsbProjectPause.Enabled = ApplicationState.RunState = ApplicationState.eRunState.Running
        tsbProjectSingleStep.Enabled = ApplicationState.RunState = ApplicationState.eRunState.Editing Or ApplicationState.RunState = ApplicationState.eRunState.Paused
        tsbProjectRunDiagnostics.Enabled = mbHasFile AndAlso ApplicationState.RunState = ApplicationState.eRunState.Editing

        ' Project menu
        tsProjectRun.Enabled = tsbProjectRun.Enabled
        tsProjectWarmRun.Enabled = tsbProjectWarmRun.Enabled
        tsProjectPause.Enabled = tsbProjectPause.Enabled
        tsProjectSingleStep.Enabled = tsbProjectSingleStep.Enabled
        tsProjectClearResults.Enabled = ApplicationState.RunState = ApplicationState.eRunState.Editing AndAlso mbHasFile AndAlso ApplicationState.ResultsExist
        tsbClearResults.Enabled = tsProjectClearResults.Enabled
        tsProjectRunDiagnostics.Enabled = tsbProjectRunDiagnostics.Enabled

        ' Sync some project menu items
        tsbProjectRun.Checked = ApplicationState.RunState = ApplicationState.eRunState.Running
        tsbProjectPause.Checked = ApplicationState.RunState = ApplicationState.eRunState.Paused

        ' Tools menu
        tsToolsShowChanges.Enabled = mbHasFile
        tsToolsClearHistory.Enabled = mbHasHistory
        tsToolsExportHistory.Enabled = mbHasHistory
        tsToolsLogFootPrint.Visible = mbLogFootPrint
        tsToolsImportCDM.Visible = mbImportCombatDamage
        tsToolSeparator1.Visible = mbLogFootPrint Or mbImportCombatDamage
        tsToolsLogFootPrint.Enabled = mbHasFile
        tsToolsImportCDM.Enabled = mbHasFile

        tsToolsCustomize.Visible = False

        ' The recent-files list is usable exactly when Open is.
        moAppSetting.Enable = tsbFileOpen.Enabled

        ' Only visible children count: with two children and one hidden the count is 1, so Next
        ' and Previous are disabled.
        Dim iVisibleChildren As Integer = 0
        For index As Integer = 0 To MdiChildren.Length - 1
            If MdiChildren(index).Visible Then
                iVisibleChildren += 1
            End If
        Next
        tsbWindowsNext.Enabled = (iVisibleChildren > 1)
        tsbWindowsPrevious.Enabled = (iVisibleChildren > 1)
        tsWindowsNext.Enabled = (iVisibleChildren > 1)
        tsWindowPrevious.Enabled = (iVisibleChildren > 1)
        tsWindowBar.Visible = iVisibleChildren > 0
        ' TypeOf is False for Nothing, so no child means no child update.
        If bUpdateChild AndAlso TypeOf (ActiveMdiChild()) Is UIForm Then
            Dim oUIForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)
            If oUIForm IsNot Nothing Then
                oUIForm.UpdateMenu()
                UpdateChildMenuState()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Undo and redo follow the data set whatever child is active. With an active child, editing
    ''' commands come from its OperationState and view commands from its category and result view
    ''' settings; with none, all of them are turned off.
    ''' </summary>
    Public Sub UpdateChildMenuState()
        Dim oForm As UIForm = ActiveMdiChild
        Dim bFormViewStyle As Boolean = False
        Dim bChartVisible As Boolean = False
        ' Editing is allowed only in the Editing state, so Find and Replace are off while running
        ' or paused.
        Dim bCanUpdate As Boolean = ApplicationState.RunState = ApplicationState.eRunState.Editing

        ' First, need to make sure editing can't go on if we are in RUN mode

        ' The following should be enabled no matter what kind of form
        tsEditUndo.Enabled = moDataSet.UndoLevel > 0
        tsEditRedo.Enabled = moDataSet.RedoLevel > 0
        tsbEditUndo.Enabled = moDataSet.UndoLevel > 0
        tsbEditRedo.Enabled = moDataSet.RedoLevel > 0

        If oForm IsNot Nothing Then
            If ApplicationState.RunState = ApplicationState.eRunState.Running Then
                bCanUpdate = False
            End If

            tsFilePrintPreview.Enabled = False
            tsFilePrint.Enabled = False
            tsEditAddRow.Enabled = oForm.OperationState.CanAddEntity
            tsEditAddMultipleRows.Enabled = oForm.OperationState.CanAddMultipleEntities
            tsEditQuickAdd.Enabled = False
            tsEditDeleteRow.Enabled = oForm.OperationState.CanDeleteEntity
            tsEditCut.Enabled = oForm.OperationState.CanCut
            tsEditCopy.Enabled = oForm.OperationState.CanCopy
            tsEditPaste.Enabled = oForm.OperationState.CanPaste
            tsEditInsert.Enabled = oForm.OperationState.CanPasteAsNew
            tsEditDelete.Enabled = oForm.OperationState.CanDelete
            tsEditSelectAll.Enabled = oForm.OperationState.CanSelectAll
            tsFillDown.Enabled = oForm.OperationState.CanFillDown
            tsFillUp.Enabled = oForm.OperationState.CanFillUp
            tsFillRight.Enabled = oForm.OperationState.CanFillRight
            tsFillLeft.Enabled = oForm.OperationState.CanFillLeft

            tsEditDuplicateRow.Enabled = oForm.OperationState.CanDuplicate

            tsEditFind.Enabled = bCanUpdate
            tsEditFindNext.Enabled = bCanUpdate
            ' Replace is offered only on input forms.
            tsEditReplace.Enabled = oForm.Category = eFormCategory.Input And bCanUpdate

            ' Toolbar button
            tsbFilePrint.Enabled = tsFilePrint.Enabled
            tsbEditAddRow.Enabled = tsEditAddRow.Enabled
            tsbEditDeleteRow.Enabled = tsEditDeleteRow.Enabled
            tsbEditCopy.Enabled = tsEditCopy.Enabled
            tsbEditCut.Enabled = tsEditCut.Enabled
            tsbEditPaste.Enabled = tsEditPaste.Enabled
            tsbFilterSelection.Enabled = oForm.OperationState.CanFilterSelected

            ' Filter is checked and enabled together, whenever the form has filters that can be
            ' removed.
            tsbFilter.Enabled = oForm.OperationState.CanRemoveFilters
            tsbFilter.Checked = oForm.OperationState.CanRemoveFilters

            tsbViewAutoSizeColumn.Enabled = True

            '------------------------------
            ' Result related menu and tool bar button
            '------------------------------
            bFormViewStyle = oForm.Category <> eFormCategory.Input
            bChartVisible = oForm.ResultViewType <> eResultViewStyle.GridOnly

            Select Case oForm.ResultViewType
                Case eResultViewStyle.BothChartAndGrid
                    tsbViewOption.Image = My.Resources.ChartAndGrid
                Case eResultViewStyle.ChartOnly
                    tsbViewOption.Image = My.Resources.ChartOnly
                Case eResultViewStyle.GridOnly
                    tsbViewOption.Image = My.Resources.GridOnly
            End Select
            ' ResultViewAllow limits the choices: with ChartOnly allowed, Option and Both are off,
            ' Chart Only is on and Grid Only is off; with BothChartAndGrid all three are on.
            tsbViewOption.Enabled = bFormViewStyle And oForm.ResultViewAllow = eResultViewStyle.BothChartAndGrid
            tsbViewBoth.Enabled = bFormViewStyle And oForm.ResultViewAllow = eResultViewStyle.BothChartAndGrid
            tsbViewChartOnly.Enabled = bFormViewStyle And Not oForm.ResultViewAllow = eResultViewStyle.GridOnly
            tsbViewGridOnly.Enabled = bFormViewStyle And Not oForm.ResultViewAllow = eResultViewStyle.ChartOnly

            tsViewBoth.Enabled = tsbViewBoth.Enabled
            tsViewChartOnly.Enabled = tsbViewChartOnly.Enabled
            tsViewGridOnly.Enabled = tsbViewGridOnly.Enabled

            ' Additional criteria for graph setting
            bFormViewStyle = bFormViewStyle And bChartVisible
            tsbViewChart3D.Enabled = bFormViewStyle
            tsbViewChartClustered.Enabled = bFormViewStyle
            tsbViewStackChart.Enabled = bFormViewStyle And oForm.CanStackChart
            tsbViewLegend.Enabled = bFormViewStyle
            tsbViewChartToolbar.Enabled = bFormViewStyle

            'if form forces view style then don't select.
            tsbViewBoth.Checked = oForm.ResultViewType = eResultViewStyle.BothChartAndGrid
            tsbViewChartOnly.Checked = oForm.ResultViewType = eResultViewStyle.ChartOnly
            tsbViewGridOnly.Checked = oForm.ResultViewType = eResultViewStyle.GridOnly

            tsViewBoth.Checked = tsbViewBoth.Checked
            tsViewChartOnly.Checked = tsbViewChartOnly.Checked
            tsViewGridOnly.Checked = tsbViewGridOnly.Checked

            ' Chart toggles read unchecked while the chart is hidden, even when the form keeps the
            ' setting on.
            tsbViewChart3D.Checked = oForm.ShowChart3D And bChartVisible
            tsbViewStackChart.Checked = oForm.StackSeries And bChartVisible
            tsbViewChartClustered.Checked = oForm.ShowChartClustered And bChartVisible
            tsbViewLegend.Checked = oForm.ShowLegend And bChartVisible
            tsbViewChartToolbar.Checked = oForm.ShowChartToolbar And bChartVisible
            sbRows.Visible = True
        Else
            ' Handle only the case when there are no MDI currently
            tsFilePrintPreview.Enabled = False
            tsFilePrint.Enabled = False
            tsEditAddRow.Enabled = False
            tsEditAddMultipleRows.Enabled = False
            tsEditDeleteRow.Enabled = False
            tsEditCut.Enabled = False
            tsEditCopy.Enabled = False
            tsEditPaste.Enabled = False
            tsEditInsert.Enabled = False
            tsEditDelete.Enabled = False
            tsEditSelectAll.Enabled = False
            tsEditQuickAdd.Enabled = False
            tsFillDown.Enabled = False
            tsFillUp.Enabled = False
            tsFillRight.Enabled = False
            tsFillLeft.Enabled = False
            tsEditDuplicateRow.Enabled = False

            tsEditFind.Enabled = False
            tsEditFindNext.Enabled = False
            tsEditReplace.Enabled = False

            ' Toolbar button
            tsbFilePrint.Enabled = False
            tsbEditAddRow.Enabled = False
            tsbEditDeleteRow.Enabled = False
            tsbEditCopy.Enabled = False
            tsbEditCut.Enabled = False
            tsbEditPaste.Enabled = False

            tsbFilterSelection.Enabled = False
            tsbFilter.Enabled = False
            tsbFilter.Checked = False

            tsbViewAutoSizeColumn.Enabled = False

            tsbViewOption.Enabled = False
            tsbViewChart3D.Enabled = False
            tsbViewChartClustered.Enabled = False
            tsbViewStackChart.Enabled = False
            tsbViewLegend.Enabled = False
            tsbViewChartToolbar.Enabled = False

            tsViewChartOnly.Enabled = False
            tsViewGridOnly.Enabled = False
            tsViewBoth.Enabled = False

            tsbViewChart3D.Checked = False
            tsbViewStackChart.Checked = False
            tsbViewChartClustered.Checked = False
            tsbViewLegend.Checked = False
            tsbViewChartToolbar.Checked = False
            sbRows.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Each child is cast to UIForm, so every MDI child must be one.
    ''' </summary>
    Public Sub SetGridRedrawForAllChild(ByVal bDraw As Boolean)
        For Each oChildForm As UIForm In Me.MdiChildren
            oChildForm.SetGridRedraw(bDraw)
        Next
    End Sub

    ''' <summary>
    ''' Forms that are not in the navigation map are ignored.
    ''' </summary>
    Public Sub RemoveMDIChild(ByRef oForm As Form)
        If moNavInputFormRowMap.ContainsKey(oForm) = True Then
            moNavInputFormRowMap(oForm).Item(3) = Nothing ' Order matter to prevent infinate loop
            moNavInputFormRowMap.Remove(oForm)
            ' Moves the input grid selection back to row 0 after the row loses its form.
            fgNavInput.Row = 0
        End If
    End Sub
#End Region

#Region "Draw Gradient Color"

    ''' <summary>
    ''' Returns a new 10 by 20 bitmap filled with a vertical gradient from ColorBegin at the top to
    ''' ColorEnd at the bottom; the caller owns and disposes it.
    ''' </summary>
    Public Function MakeGradientBitmap(ColorBegin As Color, ColorEnd As Color) As Bitmap
        Dim bmp = New Bitmap(10, 20)
        Dim rc = Rectangle.Empty
        rc.Size = bmp.Size
        Dim g = Graphics.FromImage(bmp)
        Dim br As Brush = New System.Drawing.Drawing2D.LinearGradientBrush(rc, ColorBegin, ColorEnd, Drawing2D.LinearGradientMode.Vertical)
        g.FillRectangle(br, rc)
        br.Dispose()
        g.Dispose()
        Return bmp
    End Function

    Public Sub SetImageStyle(ByRef oStyle As C1.Win.C1FlexGrid.CellStyle, ByRef oImage As Bitmap)
        ' TileStretch stretches the small gradient bitmap across the whole cell.
        oStyle.BackgroundImageLayout = C1.Win.C1FlexGrid.ImageAlignEnum.TileStretch
        oStyle.BackgroundImage = oImage
    End Sub

    ''' <summary>
    ''' Grid and control styles come from Style.Initialize; Load calls this before applying the font
    ''' size.
    ''' </summary>
    Public Sub AdjustTheme()
        Style.Initialize()
    End Sub


#End Region

End Class
