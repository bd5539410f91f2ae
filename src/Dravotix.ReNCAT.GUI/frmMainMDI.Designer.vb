Partial Class frmMainMDI
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim toolStripSeparator As System.Windows.Forms.ToolStripSeparator
        Dim toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
        Dim toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
        Dim ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
        Dim ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMainMDI))
        Me.MenuMain = New System.Windows.Forms.MenuStrip
        Me.tsmFile = New System.Windows.Forms.ToolStripMenuItem
        Me.tsFileNew = New System.Windows.Forms.ToolStripMenuItem
        Me.tsFileOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.tsFileClose = New System.Windows.Forms.ToolStripMenuItem
        Me.tsFileSave = New System.Windows.Forms.ToolStripMenuItem
        Me.tsFileSaveAs = New System.Windows.Forms.ToolStripMenuItem
        Me.tsFileExport = New System.Windows.Forms.ToolStripMenuItem
        Me.tsFilePrint = New System.Windows.Forms.ToolStripMenuItem
        Me.tsFilePrintPreview = New System.Windows.Forms.ToolStripMenuItem
        Me.tsFileMRU = New System.Windows.Forms.ToolStripMenuItem
        Me.tsFileProperties = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator
        Me.tsFileExit = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmEdit = New System.Windows.Forms.ToolStripMenuItem
        Me.tsEditUndo = New System.Windows.Forms.ToolStripMenuItem
        Me.tsEditRedo = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.tsEditAddRow = New System.Windows.Forms.ToolStripMenuItem
        Me.tsEditAddMultipleRows = New System.Windows.Forms.ToolStripMenuItem
        Me.tsEditDeleteRow = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator
        Me.tsEditInsert = New System.Windows.Forms.ToolStripMenuItem
        Me.tsEditDuplicateRow = New System.Windows.Forms.ToolStripMenuItem
        Me.tsEditQuickAdd = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me.tsEditCut = New System.Windows.Forms.ToolStripMenuItem
        Me.tsEditCopy = New System.Windows.Forms.ToolStripMenuItem
        Me.tsEditPaste = New System.Windows.Forms.ToolStripMenuItem
        Me.tsEditDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.tsFillDown = New System.Windows.Forms.ToolStripMenuItem
        Me.tsFillUp = New System.Windows.Forms.ToolStripMenuItem
        Me.tsFillRight = New System.Windows.Forms.ToolStripMenuItem
        Me.tsFillLeft = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator
        Me.tsEditSelectAll = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator
        Me.tsEditFind = New System.Windows.Forms.ToolStripMenuItem
        Me.tsEditFindNext = New System.Windows.Forms.ToolStripMenuItem
        Me.tsEditReplace = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmView = New System.Windows.Forms.ToolStripMenuItem
        Me.tsToolbar = New System.Windows.Forms.ToolStripMenuItem
        Me.tsStatusBar = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator21 = New System.Windows.Forms.ToolStripSeparator
        Me.tsViewErrors = New System.Windows.Forms.ToolStripMenuItem
        Me.tsViewDiagnosticResults = New System.Windows.Forms.ToolStripMenuItem
        Me.tsViewChangeHistory = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator22 = New System.Windows.Forms.ToolStripSeparator
        Me.tsViewBoth = New System.Windows.Forms.ToolStripMenuItem
        Me.tsViewChartOnly = New System.Windows.Forms.ToolStripMenuItem
        Me.tsViewGridOnly = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmProject = New System.Windows.Forms.ToolStripMenuItem
        Me.tsProjectRunDiagnostics = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator
        Me.tsProjectRun = New System.Windows.Forms.ToolStripMenuItem
        Me.tsProjectWarmRun = New System.Windows.Forms.ToolStripMenuItem
        Me.tsProjectSingleStep = New System.Windows.Forms.ToolStripMenuItem
        Me.tsProjectPause = New System.Windows.Forms.ToolStripMenuItem
        Me.ExecutionMenuSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.tsProjectClearResults = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmTools = New System.Windows.Forms.ToolStripMenuItem
        Me.tsToolsLogFootPrint = New System.Windows.Forms.ToolStripMenuItem
        Me.tsToolsImportCDM = New System.Windows.Forms.ToolStripMenuItem
        Me.tsToolSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.tsToolTrackChanges = New System.Windows.Forms.ToolStripMenuItem
        Me.tsToolsShowChanges = New System.Windows.Forms.ToolStripMenuItem
        Me.tsToolsExportHistory = New System.Windows.Forms.ToolStripMenuItem
        Me.tsToolsClearHistory = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator23 = New System.Windows.Forms.ToolStripSeparator
        Me.tsToolsCustomize = New System.Windows.Forms.ToolStripMenuItem
        Me.tsToolsOption = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmWindows = New System.Windows.Forms.ToolStripMenuItem
        Me.tsWindowsCascade = New System.Windows.Forms.ToolStripMenuItem
        Me.tsWindowsTileHorizontally = New System.Windows.Forms.ToolStripMenuItem
        Me.tsWindowsTileVertically = New System.Windows.Forms.ToolStripMenuItem
        Me.tsWindowsCloseAll = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.tsWindowPrevious = New System.Windows.Forms.ToolStripMenuItem
        Me.tsWindowsNext = New System.Windows.Forms.ToolStripMenuItem
        Me.tsWindowBar = New System.Windows.Forms.ToolStripSeparator
        Me.tsmHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.tsHelpUserGuide = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.tsHelpAbout = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolMain = New System.Windows.Forms.ToolStrip
        Me.tsbFileNew = New System.Windows.Forms.ToolStripButton
        Me.tsbFileOpen = New System.Windows.Forms.ToolStripButton
        Me.tsbFileClose = New System.Windows.Forms.ToolStripButton
        Me.tsbFileSave = New System.Windows.Forms.ToolStripButton
        Me.tsbSpeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbFilePrint = New System.Windows.Forms.ToolStripButton
        Me.tsbEditCut = New System.Windows.Forms.ToolStripButton
        Me.tsbEditCopy = New System.Windows.Forms.ToolStripButton
        Me.tsbEditPaste = New System.Windows.Forms.ToolStripButton
        Me.tsbVersion = New System.Windows.Forms.ToolStripLabel
        Me.tsbPopulate = New System.Windows.Forms.ToolStripButton
        Me.tsbEditAddRow = New System.Windows.Forms.ToolStripButton
        Me.tsbEditDeleteRow = New System.Windows.Forms.ToolStripButton
        Me.tsbSpeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbEditUndo = New System.Windows.Forms.ToolStripButton
        Me.tsbEditRedo = New System.Windows.Forms.ToolStripButton
        Me.tsbSpeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbFilterSelection = New System.Windows.Forms.ToolStripButton
        Me.tsbFilter = New System.Windows.Forms.ToolStripButton
        Me.tsbSpeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbProjectRunDiagnostics = New System.Windows.Forms.ToolStripButton
        Me.tsbProjectRun = New System.Windows.Forms.ToolStripButton
        Me.tsbProjectWarmRun = New System.Windows.Forms.ToolStripButton
        Me.tsbProjectSingleStep = New System.Windows.Forms.ToolStripButton
        Me.tsbProjectPause = New System.Windows.Forms.ToolStripButton
        Me.tsbSpeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbViewAutoSizeColumn = New System.Windows.Forms.ToolStripButton
        Me.tsbClearResults = New System.Windows.Forms.ToolStripButton
        Me.tsbSpeparator8 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbViewOption = New System.Windows.Forms.ToolStripSplitButton
        Me.tsbViewBoth = New System.Windows.Forms.ToolStripMenuItem
        Me.tsbViewChartOnly = New System.Windows.Forms.ToolStripMenuItem
        Me.tsbViewGridOnly = New System.Windows.Forms.ToolStripMenuItem
        Me.tsbViewChart3D = New System.Windows.Forms.ToolStripButton
        Me.tsbViewChartClustered = New System.Windows.Forms.ToolStripButton
        Me.tsbViewStackChart = New System.Windows.Forms.ToolStripButton
        Me.tsbSpeparator10 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbViewLegend = New System.Windows.Forms.ToolStripButton
        Me.tsbViewChartToolbar = New System.Windows.Forms.ToolStripButton
        Me.tsbSpeparator11 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbWindowsPrevious = New System.Windows.Forms.ToolStripButton
        Me.tsbWindowsNext = New System.Windows.Forms.ToolStripButton
        Me.tsbSpeparator12 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbHelp = New System.Windows.Forms.ToolStripButton
        Me.StatusMain = New System.Windows.Forms.StatusStrip
        Me.sbMain = New System.Windows.Forms.ToolStripStatusLabel
        Me.sbProgress = New System.Windows.Forms.ToolStripProgressBar
        Me.sbTime = New System.Windows.Forms.ToolStripStatusLabel
        Me.sbRows = New System.Windows.Forms.ToolStripStatusLabel
        Me.sbFile = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripPanel = New System.Windows.Forms.ToolStripPanel
        Me.FileOpenDlg = New System.Windows.Forms.OpenFileDialog
        Me.FileSaveAsDlg = New System.Windows.Forms.SaveFileDialog
        Me.C1DockRight = New C1.Win.C1Command.C1CommandDock
        Me.C1DockLeft = New C1.Win.C1Command.C1CommandDock
        Me.C1DockingTabLeft = New C1.Win.C1Command.C1DockingTab
        Me.C1DockingTabPageNavigation = New C1.Win.C1Command.C1DockingTabPage
        Me.OutlookPanel1 = New OutlookStyle.OutlookPanel
        Me.NavPageInput = New OutlookStyle.NavPage
        Me.fgNavInput = New NavigationMenu
        Me.FlattenedGridMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tscViewFlattenedGrid = New System.Windows.Forms.ToolStripMenuItem
        Me.NavPageResults = New OutlookStyle.NavPage
        Me.fgNavResults = New NavigationMenu
        Me.tbMDI = New C1.Win.C1Command.C1DockingTab
        Me.C1CommandHolder1 = New C1.Win.C1Command.C1CommandHolder
        Me.C1DockBottom = New C1.Win.C1Command.C1CommandDock
        Me.C1DockingTabBottom = New C1.Win.C1Command.C1DockingTab
        Me.tbPageError = New C1.Win.C1Command.C1DockingTabPage
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.fgError = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.tbDiagnostic = New C1.Win.C1Command.C1DockingTabPage
        Me.fgDiagnostics = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.tbEditHistory = New C1.Win.C1Command.C1DockingTabPage
        Me.fgEditHistory = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.HelpProvider = New System.Windows.Forms.HelpProvider
        Me.ResultSelectionMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.msRSCheckAll = New System.Windows.Forms.ToolStripMenuItem
        Me.msRSCheckNone = New System.Windows.Forms.ToolStripMenuItem
        Me.msRSCheckSelection = New System.Windows.Forms.ToolStripMenuItem
        Me.msRSUnCheckSelection = New System.Windows.Forms.ToolStripMenuItem
        Me.NavPage4 = New OutlookStyle.NavPage
        Me.SaveFileDlg = New System.Windows.Forms.SaveFileDialog
        toolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        toolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator
        ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuMain.SuspendLayout()
        Me.ToolMain.SuspendLayout()
        Me.StatusMain.SuspendLayout()
        Me.ToolStripPanel.SuspendLayout()
        CType(Me.C1DockRight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1DockLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1DockLeft.SuspendLayout()
        CType(Me.C1DockingTabLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1DockingTabLeft.SuspendLayout()
        Me.C1DockingTabPageNavigation.SuspendLayout()
        Me.OutlookPanel1.SuspendLayout()
        Me.NavPageInput.SuspendLayout()
        CType(Me.fgNavInput, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FlattenedGridMenu.SuspendLayout()
        Me.NavPageResults.SuspendLayout()
        CType(Me.fgNavResults, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbMDI, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1DockBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1DockBottom.SuspendLayout()
        CType(Me.C1DockingTabBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1DockingTabBottom.SuspendLayout()
        Me.tbPageError.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.fgError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbDiagnostic.SuspendLayout()
        CType(Me.fgDiagnostics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbEditHistory.SuspendLayout()
        CType(Me.fgEditHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ResultSelectionMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'toolStripSeparator
        '
        toolStripSeparator.Name = "toolStripSeparator"
        toolStripSeparator.Size = New System.Drawing.Size(152, 6)
        '
        'toolStripSeparator1
        '
        toolStripSeparator1.Name = "toolStripSeparator1"
        toolStripSeparator1.Size = New System.Drawing.Size(152, 6)
        toolStripSeparator1.Visible = False
        '
        'toolStripSeparator2
        '
        toolStripSeparator2.Name = "toolStripSeparator2"
        toolStripSeparator2.Size = New System.Drawing.Size(152, 6)
        '
        'ToolStripSeparator12
        '
        ToolStripSeparator12.Name = "tsbSpeparator2"
        ToolStripSeparator12.Size = New System.Drawing.Size(6, 25)
        ToolStripSeparator12.Visible = False
        '
        'ToolStripSeparator5
        '
        ToolStripSeparator5.Name = "tsbSpeparator3"
        ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'MenuMain
        '
        Me.MenuMain.Dock = System.Windows.Forms.DockStyle.None
        Me.MenuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmFile, Me.tsmEdit, Me.tsmView, Me.tsmProject, Me.tsmTools, Me.tsmWindows, Me.tsmHelp})
        Me.MenuMain.Location = New System.Drawing.Point(0, 0)
        Me.MenuMain.MdiWindowListItem = Me.tsmWindows
        Me.MenuMain.Name = "MenuMain"
        Me.MenuMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.MenuMain.Size = New System.Drawing.Size(1026, 24)
        Me.MenuMain.TabIndex = 8
        Me.MenuMain.Text = "MenuStrip"
        '
        'tsmFile
        '
        Me.tsmFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsFileNew, Me.tsFileOpen, Me.tsFileClose, toolStripSeparator, Me.tsFileSave, Me.tsFileSaveAs, Me.tsFileExport, toolStripSeparator1, Me.tsFilePrint, Me.tsFilePrintPreview, toolStripSeparator2, Me.tsFileMRU, Me.tsFileProperties, Me.ToolStripSeparator17, Me.tsFileExit})
        Me.tsmFile.Name = "tsmFile"
        Me.tsmFile.Size = New System.Drawing.Size(37, 20)
        Me.tsmFile.Text = "&File"
        '
        'tsFileNew
        '
        Me.tsFileNew.Image = CType(resources.GetObject("tsFileNew.Image"), System.Drawing.Image)
        Me.tsFileNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsFileNew.Name = "tsFileNew"
        Me.tsFileNew.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.tsFileNew.Size = New System.Drawing.Size(155, 22)
        Me.tsFileNew.Text = "&New"
        '
        'tsFileOpen
        '
        Me.tsFileOpen.Image = CType(resources.GetObject("tsFileOpen.Image"), System.Drawing.Image)
        Me.tsFileOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsFileOpen.Name = "tsFileOpen"
        Me.tsFileOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.tsFileOpen.Size = New System.Drawing.Size(155, 22)
        Me.tsFileOpen.Text = "&Open..."
        '
        'tsFileClose
        '
        Me.tsFileClose.Image = CType(resources.GetObject("tsFileClose.Image"), System.Drawing.Image)
        Me.tsFileClose.ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.tsFileClose.Name = "tsFileClose"
        Me.tsFileClose.Size = New System.Drawing.Size(155, 22)
        Me.tsFileClose.Text = "&Close"
        '
        'tsFileSave
        '
        Me.tsFileSave.Image = CType(resources.GetObject("tsFileSave.Image"), System.Drawing.Image)
        Me.tsFileSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsFileSave.Name = "tsFileSave"
        Me.tsFileSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.tsFileSave.Size = New System.Drawing.Size(155, 22)
        Me.tsFileSave.Text = "&Save"
        '
        'tsFileSaveAs
        '
        Me.tsFileSaveAs.Name = "tsFileSaveAs"
        Me.tsFileSaveAs.Size = New System.Drawing.Size(155, 22)
        Me.tsFileSaveAs.Text = "Save &As..."
        '
        'tsFileExport
        '
        Me.tsFileExport.Name = "tsFileExport"
        Me.tsFileExport.Size = New System.Drawing.Size(155, 22)
        Me.tsFileExport.Text = "Export..."
        '
        'tsFilePrint
        '
        Me.tsFilePrint.Image = CType(resources.GetObject("tsFilePrint.Image"), System.Drawing.Image)
        Me.tsFilePrint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsFilePrint.Name = "tsFilePrint"
        Me.tsFilePrint.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.tsFilePrint.Size = New System.Drawing.Size(155, 22)
        Me.tsFilePrint.Text = "&Print"
        Me.tsFilePrint.Visible = False
        '
        'tsFilePrintPreview
        '
        Me.tsFilePrintPreview.Image = CType(resources.GetObject("tsFilePrintPreview.Image"), System.Drawing.Image)
        Me.tsFilePrintPreview.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsFilePrintPreview.Name = "tsFilePrintPreview"
        Me.tsFilePrintPreview.Size = New System.Drawing.Size(155, 22)
        Me.tsFilePrintPreview.Text = "Print Pre&view"
        Me.tsFilePrintPreview.Visible = False
        '
        'tsFileMRU
        '
        Me.tsFileMRU.Name = "tsFileMRU"
        Me.tsFileMRU.Size = New System.Drawing.Size(155, 22)
        Me.tsFileMRU.Text = "Recent Files"
        '
        'tsFileProperties
        '
        Me.tsFileProperties.Name = "tsFileProperties"
        Me.tsFileProperties.Size = New System.Drawing.Size(155, 22)
        Me.tsFileProperties.Text = "Properties..."
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        Me.ToolStripSeparator17.Size = New System.Drawing.Size(152, 6)
        '
        'tsFileExit
        '
        Me.tsFileExit.Name = "tsFileExit"
        Me.tsFileExit.Size = New System.Drawing.Size(155, 22)
        Me.tsFileExit.Text = "E&xit"
        '
        'tsmEdit
        '
        Me.tsmEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsEditUndo, Me.tsEditRedo, Me.toolStripSeparator3, Me.tsEditAddRow, Me.tsEditAddMultipleRows, Me.tsEditDeleteRow, Me.ToolStripSeparator14, Me.tsEditInsert, Me.tsEditDuplicateRow, Me.tsEditQuickAdd, Me.ToolStripMenuItem2, Me.tsEditCut, Me.tsEditCopy, Me.tsEditPaste, Me.tsEditDelete, Me.toolStripSeparator4, Me.tsFillDown, Me.tsFillUp, Me.tsFillRight, Me.tsFillLeft, Me.ToolStripMenuItem5, Me.tsEditSelectAll, Me.ToolStripSeparator13, Me.tsEditFind, Me.tsEditFindNext, Me.tsEditReplace})
        Me.tsmEdit.Name = "tsmEdit"
        Me.tsmEdit.Size = New System.Drawing.Size(39, 20)
        Me.tsmEdit.Text = "&Edit"
        '
        'tsEditUndo
        '
        Me.tsEditUndo.Image = CType(resources.GetObject("tsEditUndo.Image"), System.Drawing.Image)
        Me.tsEditUndo.Name = "tsEditUndo"
        Me.tsEditUndo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.tsEditUndo.Size = New System.Drawing.Size(211, 22)
        Me.tsEditUndo.Text = "&Undo"
        '
        'tsEditRedo
        '
        Me.tsEditRedo.Image = CType(resources.GetObject("tsEditRedo.Image"), System.Drawing.Image)
        Me.tsEditRedo.Name = "tsEditRedo"
        Me.tsEditRedo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Y), System.Windows.Forms.Keys)
        Me.tsEditRedo.Size = New System.Drawing.Size(211, 22)
        Me.tsEditRedo.Text = "&Redo"
        '
        'toolStripSeparator3
        '
        Me.toolStripSeparator3.Name = "toolStripSeparator3"
        Me.toolStripSeparator3.Size = New System.Drawing.Size(208, 6)
        '
        'tsEditAddRow
        '
        Me.tsEditAddRow.Image = CType(resources.GetObject("tsEditAddRow.Image"), System.Drawing.Image)
        Me.tsEditAddRow.ImageTransparentColor = System.Drawing.Color.White
        Me.tsEditAddRow.Name = "tsEditAddRow"
        Me.tsEditAddRow.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Add), System.Windows.Forms.Keys)
        Me.tsEditAddRow.Size = New System.Drawing.Size(211, 22)
        Me.tsEditAddRow.Text = "&Add Row"
        '
        'tsEditAddMultipleRows
        '
        Me.tsEditAddMultipleRows.Enabled = False
        Me.tsEditAddMultipleRows.Name = "tsEditAddMultipleRows"
        Me.tsEditAddMultipleRows.Size = New System.Drawing.Size(211, 22)
        Me.tsEditAddMultipleRows.Text = "Add Multiple Rows"
        '
        'tsEditDeleteRow
        '
        Me.tsEditDeleteRow.Image = CType(resources.GetObject("tsEditDeleteRow.Image"), System.Drawing.Image)
        Me.tsEditDeleteRow.ImageTransparentColor = System.Drawing.Color.White
        Me.tsEditDeleteRow.Name = "tsEditDeleteRow"
        Me.tsEditDeleteRow.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Subtract), System.Windows.Forms.Keys)
        Me.tsEditDeleteRow.Size = New System.Drawing.Size(211, 22)
        Me.tsEditDeleteRow.Text = "&Delete Row"
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(208, 6)
        '
        'tsEditInsert
        '
        Me.tsEditInsert.Name = "tsEditInsert"
        Me.tsEditInsert.Size = New System.Drawing.Size(211, 22)
        Me.tsEditInsert.Text = "Insert Copied Cell"
        '
        'tsEditDuplicateRow
        '
        Me.tsEditDuplicateRow.Name = "tsEditDuplicateRow"
        Me.tsEditDuplicateRow.Size = New System.Drawing.Size(211, 22)
        Me.tsEditDuplicateRow.Text = "Duplicate Row"
        Me.tsEditDuplicateRow.ToolTipText = "Duplicate the selected row and it's childrens"
        '
        'tsEditQuickAdd
        '
        Me.tsEditQuickAdd.Name = "tsEditQuickAdd"
        Me.tsEditQuickAdd.Size = New System.Drawing.Size(211, 22)
        Me.tsEditQuickAdd.Text = "&Quick Add..."
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(208, 6)
        '
        'tsEditCut
        '
        Me.tsEditCut.Image = CType(resources.GetObject("tsEditCut.Image"), System.Drawing.Image)
        Me.tsEditCut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsEditCut.Name = "tsEditCut"
        Me.tsEditCut.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.tsEditCut.Size = New System.Drawing.Size(211, 22)
        Me.tsEditCut.Text = "Cu&t"
        Me.tsEditCut.Visible = False
        '
        'tsEditCopy
        '
        Me.tsEditCopy.Image = CType(resources.GetObject("tsEditCopy.Image"), System.Drawing.Image)
        Me.tsEditCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsEditCopy.Name = "tsEditCopy"
        Me.tsEditCopy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.tsEditCopy.Size = New System.Drawing.Size(211, 22)
        Me.tsEditCopy.Text = "&Copy"
        '
        'tsEditPaste
        '
        Me.tsEditPaste.Image = CType(resources.GetObject("tsEditPaste.Image"), System.Drawing.Image)
        Me.tsEditPaste.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsEditPaste.Name = "tsEditPaste"
        Me.tsEditPaste.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.tsEditPaste.Size = New System.Drawing.Size(211, 22)
        Me.tsEditPaste.Text = "&Paste"
        '
        'tsEditDelete
        '
        Me.tsEditDelete.Image = CType(resources.GetObject("tsEditDelete.Image"), System.Drawing.Image)
        Me.tsEditDelete.Name = "tsEditDelete"
        Me.tsEditDelete.ShortcutKeys = System.Windows.Forms.Keys.Delete
        Me.tsEditDelete.Size = New System.Drawing.Size(211, 22)
        Me.tsEditDelete.Text = "Delete"
        '
        'toolStripSeparator4
        '
        Me.toolStripSeparator4.Name = "toolStripSeparator4"
        Me.toolStripSeparator4.Size = New System.Drawing.Size(208, 6)
        '
        'tsFillDown
        '
        Me.tsFillDown.Image = CType(resources.GetObject("tsFillDown.Image"), System.Drawing.Image)
        Me.tsFillDown.Name = "tsFillDown"
        Me.tsFillDown.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.tsFillDown.Size = New System.Drawing.Size(211, 22)
        Me.tsFillDown.Text = "Fill &Down"
        '
        'tsFillUp
        '
        Me.tsFillUp.Image = CType(resources.GetObject("tsFillUp.Image"), System.Drawing.Image)
        Me.tsFillUp.Name = "tsFillUp"
        Me.tsFillUp.Size = New System.Drawing.Size(211, 22)
        Me.tsFillUp.Text = "Fill &Up"
        '
        'tsFillRight
        '
        Me.tsFillRight.Image = My.Resources.Resources.FillRightHS
        Me.tsFillRight.Name = "tsFillRight"
        Me.tsFillRight.ShortcutKeyDisplayString = ""
        Me.tsFillRight.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.tsFillRight.Size = New System.Drawing.Size(211, 22)
        Me.tsFillRight.Text = "Fill Right"
        '
        'tsFillLeft
        '
        Me.tsFillLeft.Image = My.Resources.Resources.FillLeftHS
        Me.tsFillLeft.Name = "tsFillLeft"
        Me.tsFillLeft.Size = New System.Drawing.Size(211, 22)
        Me.tsFillLeft.Text = "Fill Left"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(208, 6)
        '
        'tsEditSelectAll
        '
        Me.tsEditSelectAll.Name = "tsEditSelectAll"
        Me.tsEditSelectAll.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.tsEditSelectAll.Size = New System.Drawing.Size(211, 22)
        Me.tsEditSelectAll.Text = "Select &All"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(208, 6)
        '
        'tsEditFind
        '
        Me.tsEditFind.Image = CType(resources.GetObject("tsEditFind.Image"), System.Drawing.Image)
        Me.tsEditFind.Name = "tsEditFind"
        Me.tsEditFind.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.tsEditFind.Size = New System.Drawing.Size(211, 22)
        Me.tsEditFind.Text = "&Find..."
        '
        'tsEditFindNext
        '
        Me.tsEditFindNext.Image = CType(resources.GetObject("tsEditFindNext.Image"), System.Drawing.Image)
        Me.tsEditFindNext.Name = "tsEditFindNext"
        Me.tsEditFindNext.ShortcutKeys = System.Windows.Forms.Keys.F3
        Me.tsEditFindNext.Size = New System.Drawing.Size(211, 22)
        Me.tsEditFindNext.Text = "Find Next"
        '
        'tsEditReplace
        '
        Me.tsEditReplace.Name = "tsEditReplace"
        Me.tsEditReplace.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.tsEditReplace.Size = New System.Drawing.Size(211, 22)
        Me.tsEditReplace.Text = "R&eplace..."
        '
        'tsmView
        '
        Me.tsmView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsToolbar, Me.tsStatusBar, Me.ToolStripSeparator21, Me.tsViewErrors, Me.tsViewDiagnosticResults, Me.tsViewChangeHistory, Me.ToolStripSeparator22, Me.tsViewBoth, Me.tsViewChartOnly, Me.tsViewGridOnly})
        Me.tsmView.Name = "tsmView"
        Me.tsmView.Size = New System.Drawing.Size(44, 20)
        Me.tsmView.Text = "&View"
        '
        'tsToolbar
        '
        Me.tsToolbar.Checked = True
        Me.tsToolbar.CheckOnClick = True
        Me.tsToolbar.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsToolbar.Name = "tsToolbar"
        Me.tsToolbar.Size = New System.Drawing.Size(180, 22)
        Me.tsToolbar.Text = "&Toolbar"
        '
        'tsStatusBar
        '
        Me.tsStatusBar.Checked = True
        Me.tsStatusBar.CheckOnClick = True
        Me.tsStatusBar.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsStatusBar.Name = "tsStatusBar"
        Me.tsStatusBar.Size = New System.Drawing.Size(180, 22)
        Me.tsStatusBar.Text = "Status bar"
        '
        'ToolStripSeparator21
        '
        Me.ToolStripSeparator21.Name = "ToolStripSeparator21"
        Me.ToolStripSeparator21.Size = New System.Drawing.Size(177, 6)
        '
        'tsViewErrors
        '
        Me.tsViewErrors.CheckOnClick = True
        Me.tsViewErrors.Enabled = False
        Me.tsViewErrors.Name = "tsViewErrors"
        Me.tsViewErrors.Size = New System.Drawing.Size(180, 22)
        Me.tsViewErrors.Text = "Errors and Warnings"
        '
        'tsViewDiagnosticResults
        '
        Me.tsViewDiagnosticResults.CheckOnClick = True
        Me.tsViewDiagnosticResults.Enabled = False
        Me.tsViewDiagnosticResults.Name = "tsViewDiagnosticResults"
        Me.tsViewDiagnosticResults.Size = New System.Drawing.Size(180, 22)
        Me.tsViewDiagnosticResults.Text = "Diagnostic Results"
        Me.tsViewDiagnosticResults.Visible = False
        '
        'tsViewChangeHistory
        '
        Me.tsViewChangeHistory.CheckOnClick = True
        Me.tsViewChangeHistory.Enabled = False
        Me.tsViewChangeHistory.Name = "tsViewChangeHistory"
        Me.tsViewChangeHistory.Size = New System.Drawing.Size(180, 22)
        Me.tsViewChangeHistory.Text = "Changes History"
        Me.tsViewChangeHistory.Visible = False
        '
        'ToolStripSeparator22
        '
        Me.ToolStripSeparator22.Name = "ToolStripSeparator22"
        Me.ToolStripSeparator22.Size = New System.Drawing.Size(177, 6)
        Me.ToolStripSeparator22.Visible = False
        '
        'tsViewBoth
        '
        Me.tsViewBoth.Image = My.Resources.Resources.ChartAndGrid
        Me.tsViewBoth.ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.tsViewBoth.Name = "tsViewBoth"
        Me.tsViewBoth.Size = New System.Drawing.Size(180, 22)
        Me.tsViewBoth.Text = "&Both Chart and Grid"
        Me.tsViewBoth.Visible = False
        '
        'tsViewChartOnly
        '
        Me.tsViewChartOnly.Image = My.Resources.Resources.ChartOnly
        Me.tsViewChartOnly.ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.tsViewChartOnly.Name = "tsViewChartOnly"
        Me.tsViewChartOnly.Size = New System.Drawing.Size(180, 22)
        Me.tsViewChartOnly.Text = "&Chart Only"
        Me.tsViewChartOnly.Visible = False
        '
        'tsViewGridOnly
        '
        Me.tsViewGridOnly.Image = My.Resources.Resources.GridOnly
        Me.tsViewGridOnly.ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.tsViewGridOnly.Name = "tsViewGridOnly"
        Me.tsViewGridOnly.Size = New System.Drawing.Size(180, 22)
        Me.tsViewGridOnly.Text = "&Grid Only"
        Me.tsViewGridOnly.Visible = False
        '
        'tsmProject
        '
        Me.tsmProject.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsProjectRunDiagnostics, Me.ToolStripMenuItem4, Me.tsProjectRun, Me.tsProjectWarmRun, Me.tsProjectSingleStep, Me.tsProjectPause, Me.ExecutionMenuSeparator, Me.tsProjectClearResults})
        Me.tsmProject.Name = "tsmProject"
        Me.tsmProject.Size = New System.Drawing.Size(56, 20)
        Me.tsmProject.Text = "&Project"
        '
        'tsProjectRunDiagnostics
        '
        Me.tsProjectRunDiagnostics.Image = CType(resources.GetObject("tsProjectRunDiagnostics.Image"), System.Drawing.Image)
        Me.tsProjectRunDiagnostics.Name = "tsProjectRunDiagnostics"
        Me.tsProjectRunDiagnostics.Size = New System.Drawing.Size(202, 22)
        Me.tsProjectRunDiagnostics.Text = "Run Diagnostics"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(199, 6)
        '
        'tsProjectRun
        '
        Me.tsProjectRun.Image = CType(resources.GetObject("tsProjectRun.Image"), System.Drawing.Image)
        Me.tsProjectRun.Name = "tsProjectRun"
        Me.tsProjectRun.Size = New System.Drawing.Size(202, 22)
        Me.tsProjectRun.Text = "&Run Optimization"
        '
        'tsProjectWarmRun
        '
        Me.tsProjectWarmRun.Image = My.Resources.Resources.WarmStart
        Me.tsProjectWarmRun.Name = "tsProjectWarmRun"
        Me.tsProjectWarmRun.Size = New System.Drawing.Size(202, 22)
        Me.tsProjectWarmRun.Text = "&Warm Run Optimization"
        '
        'tsProjectSingleStep
        '
        Me.tsProjectSingleStep.Image = CType(resources.GetObject("tsProjectSingleStep.Image"), System.Drawing.Image)
        Me.tsProjectSingleStep.Name = "tsProjectSingleStep"
        Me.tsProjectSingleStep.Size = New System.Drawing.Size(202, 22)
        Me.tsProjectSingleStep.Text = "&Single Step"
        Me.tsProjectSingleStep.Visible = False
        '
        'tsProjectPause
        '
        Me.tsProjectPause.Image = CType(resources.GetObject("tsProjectPause.Image"), System.Drawing.Image)
        Me.tsProjectPause.Name = "tsProjectPause"
        Me.tsProjectPause.Size = New System.Drawing.Size(202, 22)
        Me.tsProjectPause.Text = "&Pause"
        '
        'ExecutionMenuSeparator
        '
        Me.ExecutionMenuSeparator.Name = "ExecutionMenuSeparator"
        Me.ExecutionMenuSeparator.Size = New System.Drawing.Size(199, 6)
        '
        'tsProjectClearResults
        '
        Me.tsProjectClearResults.Image = My.Resources.Resources.delete_chart
        Me.tsProjectClearResults.Name = "tsProjectClearResults"
        Me.tsProjectClearResults.Size = New System.Drawing.Size(202, 22)
        Me.tsProjectClearResults.Text = "Clear &Output"
        '
        'tsmTools
        '
        Me.tsmTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsToolsLogFootPrint, Me.tsToolsImportCDM, Me.tsToolSeparator1, Me.tsToolTrackChanges, Me.ToolStripSeparator23, Me.tsToolsCustomize, Me.tsToolsOption})
        Me.tsmTools.Name = "tsmTools"
        Me.tsmTools.Size = New System.Drawing.Size(48, 20)
        Me.tsmTools.Text = "&Tools"
        Me.tsmTools.Visible = False
        '
        'tsToolsLogFootPrint
        '
        Me.tsToolsLogFootPrint.Name = "tsToolsLogFootPrint"
        Me.tsToolsLogFootPrint.Size = New System.Drawing.Size(202, 22)
        Me.tsToolsLogFootPrint.Text = "&Log Foot Print..."
        Me.tsToolsLogFootPrint.Visible = False
        '
        'tsToolsImportCDM
        '
        Me.tsToolsImportCDM.Name = "tsToolsImportCDM"
        Me.tsToolsImportCDM.Size = New System.Drawing.Size(202, 22)
        Me.tsToolsImportCDM.Text = "&Import Combat Model..."
        Me.tsToolsImportCDM.Visible = False
        '
        'tsToolSeparator1
        '
        Me.tsToolSeparator1.Name = "tsToolSeparator1"
        Me.tsToolSeparator1.Size = New System.Drawing.Size(199, 6)
        Me.tsToolSeparator1.Visible = False
        '
        'tsToolTrackChanges
        '
        Me.tsToolTrackChanges.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsToolsShowChanges, Me.tsToolsExportHistory, Me.tsToolsClearHistory})
        Me.tsToolTrackChanges.Name = "tsToolTrackChanges"
        Me.tsToolTrackChanges.Size = New System.Drawing.Size(202, 22)
        Me.tsToolTrackChanges.Text = "&Track Changes"
        Me.tsToolTrackChanges.Visible = False
        '
        'tsToolsShowChanges
        '
        Me.tsToolsShowChanges.Name = "tsToolsShowChanges"
        Me.tsToolsShowChanges.Size = New System.Drawing.Size(199, 22)
        Me.tsToolsShowChanges.Text = "&Load Changes History"
        '
        'tsToolsExportHistory
        '
        Me.tsToolsExportHistory.Name = "tsToolsExportHistory"
        Me.tsToolsExportHistory.Size = New System.Drawing.Size(199, 22)
        Me.tsToolsExportHistory.Text = "&Export Changes to Excel"
        '
        'tsToolsClearHistory
        '
        Me.tsToolsClearHistory.Name = "tsToolsClearHistory"
        Me.tsToolsClearHistory.Size = New System.Drawing.Size(199, 22)
        Me.tsToolsClearHistory.Text = "&Clear Changes History"
        '
        'ToolStripSeparator23
        '
        Me.ToolStripSeparator23.Name = "ToolStripSeparator23"
        Me.ToolStripSeparator23.Size = New System.Drawing.Size(199, 6)
        Me.ToolStripSeparator23.Visible = False
        '
        'tsToolsCustomize
        '
        Me.tsToolsCustomize.Name = "tsToolsCustomize"
        Me.tsToolsCustomize.Size = New System.Drawing.Size(202, 22)
        Me.tsToolsCustomize.Text = "&Customize..."
        '
        'tsToolsOption
        '
        Me.tsToolsOption.Name = "tsToolsOption"
        Me.tsToolsOption.Size = New System.Drawing.Size(202, 22)
        Me.tsToolsOption.Text = "&Options..."
        '
        'tsmWindows
        '
        Me.tsmWindows.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsWindowsCascade, Me.tsWindowsTileHorizontally, Me.tsWindowsTileVertically, Me.tsWindowsCloseAll, Me.ToolStripMenuItem1, Me.tsWindowPrevious, Me.tsWindowsNext, Me.tsWindowBar})
        Me.tsmWindows.Name = "tsmWindows"
        Me.tsmWindows.Size = New System.Drawing.Size(68, 20)
        Me.tsmWindows.Text = "&Windows"
        '
        'tsWindowsCascade
        '
        Me.tsWindowsCascade.Image = CType(resources.GetObject("tsWindowsCascade.Image"), System.Drawing.Image)
        Me.tsWindowsCascade.ImageTransparentColor = System.Drawing.Color.White
        Me.tsWindowsCascade.Name = "tsWindowsCascade"
        Me.tsWindowsCascade.Size = New System.Drawing.Size(167, 22)
        Me.tsWindowsCascade.Text = "&Cascade"
        '
        'tsWindowsTileHorizontally
        '
        Me.tsWindowsTileHorizontally.Image = CType(resources.GetObject("tsWindowsTileHorizontally.Image"), System.Drawing.Image)
        Me.tsWindowsTileHorizontally.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.tsWindowsTileHorizontally.Name = "tsWindowsTileHorizontally"
        Me.tsWindowsTileHorizontally.Size = New System.Drawing.Size(167, 22)
        Me.tsWindowsTileHorizontally.Text = "Tile &Horizontally"
        '
        'tsWindowsTileVertically
        '
        Me.tsWindowsTileVertically.Image = CType(resources.GetObject("tsWindowsTileVertically.Image"), System.Drawing.Image)
        Me.tsWindowsTileVertically.ImageTransparentColor = System.Drawing.Color.White
        Me.tsWindowsTileVertically.Name = "tsWindowsTileVertically"
        Me.tsWindowsTileVertically.Size = New System.Drawing.Size(167, 22)
        Me.tsWindowsTileVertically.Text = "Tile &Vertically"
        '
        'tsWindowsCloseAll
        '
        Me.tsWindowsCloseAll.Name = "tsWindowsCloseAll"
        Me.tsWindowsCloseAll.Size = New System.Drawing.Size(167, 22)
        Me.tsWindowsCloseAll.Text = "C&lose All Window"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(164, 6)
        '
        'tsWindowPrevious
        '
        Me.tsWindowPrevious.Image = CType(resources.GetObject("tsWindowPrevious.Image"), System.Drawing.Image)
        Me.tsWindowPrevious.Name = "tsWindowPrevious"
        Me.tsWindowPrevious.ShortcutKeys = System.Windows.Forms.Keys.F7
        Me.tsWindowPrevious.Size = New System.Drawing.Size(167, 22)
        Me.tsWindowPrevious.Text = "Previous"
        '
        'tsWindowsNext
        '
        Me.tsWindowsNext.Image = CType(resources.GetObject("tsWindowsNext.Image"), System.Drawing.Image)
        Me.tsWindowsNext.Name = "tsWindowsNext"
        Me.tsWindowsNext.ShortcutKeys = System.Windows.Forms.Keys.F8
        Me.tsWindowsNext.Size = New System.Drawing.Size(167, 22)
        Me.tsWindowsNext.Text = "Next"
        '
        'tsWindowBar
        '
        Me.tsWindowBar.Name = "tsWindowBar"
        Me.tsWindowBar.Size = New System.Drawing.Size(164, 6)
        '
        'tsmHelp
        '
        Me.tsmHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsHelpUserGuide, Me.ToolStripSeparator6, Me.tsHelpAbout})
        Me.tsmHelp.Name = "tsmHelp"
        Me.tsmHelp.Size = New System.Drawing.Size(44, 20)
        Me.tsmHelp.Text = "&Help"
        '
        'tsHelpUserGuide
        '
        Me.tsHelpUserGuide.Name = "tsHelpUserGuide"
        Me.tsHelpUserGuide.Size = New System.Drawing.Size(153, 22)
        Me.tsHelpUserGuide.Text = "User Guide"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(150, 6)
        '
        'tsHelpAbout
        '
        Me.tsHelpAbout.Name = "tsHelpAbout"
        Me.tsHelpAbout.Size = New System.Drawing.Size(153, 22)
        Me.tsHelpAbout.Text = "&About..."
        '
        'ToolMain
        '
        Me.ToolMain.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbFileNew, Me.tsbFileOpen, Me.tsbFileClose, Me.tsbFileSave, Me.tsbSpeparator1, Me.tsbFilePrint, ToolStripSeparator12, Me.tsbEditCut, Me.tsbEditCopy, Me.tsbEditPaste, ToolStripSeparator5, Me.tsbVersion, Me.tsbPopulate, Me.tsbEditAddRow, Me.tsbEditDeleteRow, Me.tsbSpeparator4, Me.tsbEditUndo, Me.tsbEditRedo, Me.tsbSpeparator5, Me.tsbFilterSelection, Me.tsbFilter, Me.tsbSpeparator6, Me.tsbProjectRunDiagnostics, Me.tsbProjectRun, Me.tsbProjectWarmRun, Me.tsbProjectSingleStep, Me.tsbProjectPause, Me.tsbSpeparator7, Me.tsbViewAutoSizeColumn, Me.tsbClearResults, Me.tsbSpeparator8, Me.tsbViewOption, Me.tsbViewChart3D, Me.tsbViewChartClustered, Me.tsbViewStackChart, Me.tsbSpeparator10, Me.tsbViewLegend, Me.tsbViewChartToolbar, Me.tsbSpeparator11, Me.tsbWindowsPrevious, Me.tsbWindowsNext, Me.tsbSpeparator12, Me.tsbHelp})
        Me.ToolMain.Location = New System.Drawing.Point(0, 24)
        Me.ToolMain.Name = "ToolMain"
        Me.ToolMain.Size = New System.Drawing.Size(1026, 25)
        Me.ToolMain.Stretch = True
        Me.ToolMain.TabIndex = 9
        '
        'tsbFileNew
        '
        Me.tsbFileNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFileNew.Image = CType(resources.GetObject("tsbFileNew.Image"), System.Drawing.Image)
        Me.tsbFileNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFileNew.Name = "tsbFileNew"
        Me.tsbFileNew.Size = New System.Drawing.Size(23, 22)
        Me.tsbFileNew.Text = "&New"
        '
        'tsbFileOpen
        '
        Me.tsbFileOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFileOpen.Image = CType(resources.GetObject("tsbFileOpen.Image"), System.Drawing.Image)
        Me.tsbFileOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFileOpen.Name = "tsbFileOpen"
        Me.tsbFileOpen.Size = New System.Drawing.Size(23, 22)
        Me.tsbFileOpen.Text = "&Open"
        Me.tsbFileOpen.ToolTipText = "Open File"
        '
        'tsbFileClose
        '
        Me.tsbFileClose.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFileClose.Image = CType(resources.GetObject("tsbFileClose.Image"), System.Drawing.Image)
        Me.tsbFileClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFileClose.Name = "tsbFileClose"
        Me.tsbFileClose.Size = New System.Drawing.Size(23, 22)
        Me.tsbFileClose.Text = "&Close"
        Me.tsbFileClose.ToolTipText = "Close File"
        '
        'tsbFileSave
        '
        Me.tsbFileSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFileSave.Image = CType(resources.GetObject("tsbFileSave.Image"), System.Drawing.Image)
        Me.tsbFileSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFileSave.Name = "tsbFileSave"
        Me.tsbFileSave.Size = New System.Drawing.Size(23, 22)
        Me.tsbFileSave.Text = "&Save"
        '
        'tsbSpeparator1
        '
        Me.tsbSpeparator1.Name = "tsbSpeparator1"
        Me.tsbSpeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'tsbFilePrint
        '
        Me.tsbFilePrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFilePrint.Image = CType(resources.GetObject("tsbFilePrint.Image"), System.Drawing.Image)
        Me.tsbFilePrint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFilePrint.Name = "tsbFilePrint"
        Me.tsbFilePrint.Size = New System.Drawing.Size(23, 22)
        Me.tsbFilePrint.Text = "&Print"
        Me.tsbFilePrint.Visible = False
        '
        'tsbEditCut
        '
        Me.tsbEditCut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbEditCut.Image = CType(resources.GetObject("tsbEditCut.Image"), System.Drawing.Image)
        Me.tsbEditCut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbEditCut.Name = "tsbEditCut"
        Me.tsbEditCut.Size = New System.Drawing.Size(23, 22)
        Me.tsbEditCut.Text = "C&ut"
        Me.tsbEditCut.Visible = False
        '
        'tsbEditCopy
        '
        Me.tsbEditCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbEditCopy.Image = CType(resources.GetObject("tsbEditCopy.Image"), System.Drawing.Image)
        Me.tsbEditCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbEditCopy.Name = "tsbEditCopy"
        Me.tsbEditCopy.Size = New System.Drawing.Size(23, 22)
        Me.tsbEditCopy.Text = "&Copy"
        '
        'tsbEditPaste
        '
        Me.tsbEditPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbEditPaste.Image = CType(resources.GetObject("tsbEditPaste.Image"), System.Drawing.Image)
        Me.tsbEditPaste.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbEditPaste.Name = "tsbEditPaste"
        Me.tsbEditPaste.Size = New System.Drawing.Size(23, 22)
        Me.tsbEditPaste.Text = "&Paste"
        '
        'tsbVersion
        '
        Me.tsbVersion.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsbVersion.Name = "tsbVersion"
        Me.tsbVersion.Size = New System.Drawing.Size(88, 22)
        Me.tsbVersion.Text = "Version 1.0.0.21"
        '
        'tsbPopulate
        '
        Me.tsbPopulate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPopulate.Image = CType(resources.GetObject("tsbPopulate.Image"), System.Drawing.Image)
        Me.tsbPopulate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPopulate.Name = "tsbPopulate"
        Me.tsbPopulate.Size = New System.Drawing.Size(23, 22)
        Me.tsbPopulate.Text = "Legend Box"
        Me.tsbPopulate.ToolTipText = "Auto-Populate Main Entities"
        '
        'tsbEditAddRow
        '
        Me.tsbEditAddRow.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbEditAddRow.Image = CType(resources.GetObject("tsbEditAddRow.Image"), System.Drawing.Image)
        Me.tsbEditAddRow.ImageTransparentColor = System.Drawing.Color.White
        Me.tsbEditAddRow.Name = "tsbEditAddRow"
        Me.tsbEditAddRow.Size = New System.Drawing.Size(23, 22)
        Me.tsbEditAddRow.Text = "Add Row"
        '
        'tsbEditDeleteRow
        '
        Me.tsbEditDeleteRow.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbEditDeleteRow.Image = CType(resources.GetObject("tsbEditDeleteRow.Image"), System.Drawing.Image)
        Me.tsbEditDeleteRow.ImageTransparentColor = System.Drawing.Color.White
        Me.tsbEditDeleteRow.Name = "tsbEditDeleteRow"
        Me.tsbEditDeleteRow.Size = New System.Drawing.Size(23, 22)
        Me.tsbEditDeleteRow.Text = "Delete Row"
        '
        'tsbSpeparator4
        '
        Me.tsbSpeparator4.Name = "tsbSpeparator4"
        Me.tsbSpeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'tsbEditUndo
        '
        Me.tsbEditUndo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbEditUndo.Image = CType(resources.GetObject("tsbEditUndo.Image"), System.Drawing.Image)
        Me.tsbEditUndo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbEditUndo.Name = "tsbEditUndo"
        Me.tsbEditUndo.Size = New System.Drawing.Size(23, 22)
        Me.tsbEditUndo.Text = "Undo"
        Me.tsbEditUndo.ToolTipText = "Undo"
        '
        'tsbEditRedo
        '
        Me.tsbEditRedo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbEditRedo.Image = CType(resources.GetObject("tsbEditRedo.Image"), System.Drawing.Image)
        Me.tsbEditRedo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbEditRedo.Name = "tsbEditRedo"
        Me.tsbEditRedo.Size = New System.Drawing.Size(23, 22)
        Me.tsbEditRedo.Text = "Redo"
        Me.tsbEditRedo.ToolTipText = "Redo"
        '
        'tsbSpeparator5
        '
        Me.tsbSpeparator5.Name = "tsbSpeparator5"
        Me.tsbSpeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'tsbFilterSelection
        '
        Me.tsbFilterSelection.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFilterSelection.Image = CType(resources.GetObject("tsbFilterSelection.Image"), System.Drawing.Image)
        Me.tsbFilterSelection.ImageTransparentColor = System.Drawing.Color.White
        Me.tsbFilterSelection.Name = "tsbFilterSelection"
        Me.tsbFilterSelection.Size = New System.Drawing.Size(23, 22)
        Me.tsbFilterSelection.Text = "Filter By Selection"
        '
        'tsbFilter
        '
        Me.tsbFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFilter.Image = CType(resources.GetObject("tsbFilter.Image"), System.Drawing.Image)
        Me.tsbFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFilter.Name = "tsbFilter"
        Me.tsbFilter.Size = New System.Drawing.Size(23, 22)
        Me.tsbFilter.Text = "Filter"
        '
        'tsbSpeparator6
        '
        Me.tsbSpeparator6.Name = "tsbSpeparator6"
        Me.tsbSpeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'tsbProjectRunDiagnostics
        '
        Me.tsbProjectRunDiagnostics.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbProjectRunDiagnostics.Image = CType(resources.GetObject("tsbProjectRunDiagnostics.Image"), System.Drawing.Image)
        Me.tsbProjectRunDiagnostics.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbProjectRunDiagnostics.Name = "tsbProjectRunDiagnostics"
        Me.tsbProjectRunDiagnostics.Size = New System.Drawing.Size(23, 22)
        Me.tsbProjectRunDiagnostics.Text = "Run Input Diagnostics"
        '
        'tsbProjectRun
        '
        Me.tsbProjectRun.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbProjectRun.Image = CType(resources.GetObject("tsbProjectRun.Image"), System.Drawing.Image)
        Me.tsbProjectRun.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbProjectRun.Name = "tsbProjectRun"
        Me.tsbProjectRun.Size = New System.Drawing.Size(23, 22)
        Me.tsbProjectRun.Text = "Run Optimization"
        '
        'tsbProjectWarmRun
        '
        Me.tsbProjectWarmRun.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbProjectWarmRun.Image = My.Resources.Resources.WarmStart
        Me.tsbProjectWarmRun.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbProjectWarmRun.Name = "tsbProjectWarmRun"
        Me.tsbProjectWarmRun.Size = New System.Drawing.Size(23, 22)
        Me.tsbProjectWarmRun.Text = "Warm Start Optimization"
        '
        'tsbProjectSingleStep
        '
        Me.tsbProjectSingleStep.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbProjectSingleStep.Image = CType(resources.GetObject("tsbProjectSingleStep.Image"), System.Drawing.Image)
        Me.tsbProjectSingleStep.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbProjectSingleStep.Name = "tsbProjectSingleStep"
        Me.tsbProjectSingleStep.Size = New System.Drawing.Size(23, 22)
        Me.tsbProjectSingleStep.Text = "Single Step the Optimization"
        Me.tsbProjectSingleStep.Visible = False
        '
        'tsbProjectPause
        '
        Me.tsbProjectPause.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbProjectPause.Image = CType(resources.GetObject("tsbProjectPause.Image"), System.Drawing.Image)
        Me.tsbProjectPause.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbProjectPause.Name = "tsbProjectPause"
        Me.tsbProjectPause.Size = New System.Drawing.Size(23, 22)
        Me.tsbProjectPause.Text = "Pause Optimization"
        Me.tsbProjectPause.Visible = False
        '
        'tsbSpeparator7
        '
        Me.tsbSpeparator7.Name = "tsbSpeparator7"
        Me.tsbSpeparator7.Size = New System.Drawing.Size(6, 25)
        Me.tsbSpeparator7.Visible = False
        '
        'tsbViewAutoSizeColumn
        '
        Me.tsbViewAutoSizeColumn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbViewAutoSizeColumn.Image = CType(resources.GetObject("tsbViewAutoSizeColumn.Image"), System.Drawing.Image)
        Me.tsbViewAutoSizeColumn.ImageTransparentColor = System.Drawing.Color.White
        Me.tsbViewAutoSizeColumn.Name = "tsbViewAutoSizeColumn"
        Me.tsbViewAutoSizeColumn.Size = New System.Drawing.Size(23, 22)
        Me.tsbViewAutoSizeColumn.Text = "Auto Size Columns"
        '
        'tsbClearResults
        '
        Me.tsbClearResults.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbClearResults.Enabled = False
        Me.tsbClearResults.Image = My.Resources.Resources.delete_chart
        Me.tsbClearResults.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbClearResults.Name = "tsbClearResults"
        Me.tsbClearResults.Size = New System.Drawing.Size(23, 22)
        Me.tsbClearResults.Text = "ToolStripButton1"
        Me.tsbClearResults.ToolTipText = "Clear Results Output"
        '
        'tsbSpeparator8
        '
        Me.tsbSpeparator8.Name = "tsbSpeparator8"
        Me.tsbSpeparator8.Size = New System.Drawing.Size(6, 25)
        '
        'tsbViewOption
        '
        Me.tsbViewOption.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbViewOption.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbViewBoth, Me.tsbViewChartOnly, Me.tsbViewGridOnly})
        Me.tsbViewOption.Image = My.Resources.Resources.ChartAndGrid
        Me.tsbViewOption.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbViewOption.Name = "tsbViewOption"
        Me.tsbViewOption.Size = New System.Drawing.Size(32, 22)
        Me.tsbViewOption.Text = "Result Display Options"
        Me.tsbViewOption.Visible = False
        '
        'tsbViewBoth
        '
        Me.tsbViewBoth.Image = My.Resources.Resources.ChartAndGrid
        Me.tsbViewBoth.ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.tsbViewBoth.Name = "tsbViewBoth"
        Me.tsbViewBoth.Size = New System.Drawing.Size(179, 22)
        Me.tsbViewBoth.Text = "&Both Chart and Grid"
        '
        'tsbViewChartOnly
        '
        Me.tsbViewChartOnly.Image = My.Resources.Resources.ChartOnly
        Me.tsbViewChartOnly.ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.tsbViewChartOnly.Name = "tsbViewChartOnly"
        Me.tsbViewChartOnly.Size = New System.Drawing.Size(179, 22)
        Me.tsbViewChartOnly.Text = "&Chart Only"
        '
        'tsbViewGridOnly
        '
        Me.tsbViewGridOnly.Image = My.Resources.Resources.GridOnly
        Me.tsbViewGridOnly.ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.tsbViewGridOnly.Name = "tsbViewGridOnly"
        Me.tsbViewGridOnly.Size = New System.Drawing.Size(179, 22)
        Me.tsbViewGridOnly.Text = "&Grid Only"
        '
        'tsbViewChart3D
        '
        Me.tsbViewChart3D.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbViewChart3D.Image = CType(resources.GetObject("tsbViewChart3D.Image"), System.Drawing.Image)
        Me.tsbViewChart3D.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbViewChart3D.Name = "tsbViewChart3D"
        Me.tsbViewChart3D.Size = New System.Drawing.Size(23, 22)
        Me.tsbViewChart3D.Text = "3D Chart Display"
        Me.tsbViewChart3D.Visible = False
        '
        'tsbViewChartClustered
        '
        Me.tsbViewChartClustered.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbViewChartClustered.Image = CType(resources.GetObject("tsbViewChartClustered.Image"), System.Drawing.Image)
        Me.tsbViewChartClustered.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbViewChartClustered.Name = "tsbViewChartClustered"
        Me.tsbViewChartClustered.Size = New System.Drawing.Size(23, 22)
        Me.tsbViewChartClustered.Text = "Clustered (Z-Axis)"
        Me.tsbViewChartClustered.Visible = False
        '
        'tsbViewStackChart
        '
        Me.tsbViewStackChart.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbViewStackChart.Image = CType(resources.GetObject("tsbViewStackChart.Image"), System.Drawing.Image)
        Me.tsbViewStackChart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbViewStackChart.Name = "tsbViewStackChart"
        Me.tsbViewStackChart.Size = New System.Drawing.Size(23, 22)
        Me.tsbViewStackChart.Text = "Stack Multiple Series"
        Me.tsbViewStackChart.Visible = False
        '
        'tsbSpeparator10
        '
        Me.tsbSpeparator10.Name = "tsbSpeparator10"
        Me.tsbSpeparator10.Size = New System.Drawing.Size(6, 25)
        Me.tsbSpeparator10.Visible = False
        '
        'tsbViewLegend
        '
        Me.tsbViewLegend.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbViewLegend.Image = CType(resources.GetObject("tsbViewLegend.Image"), System.Drawing.Image)
        Me.tsbViewLegend.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbViewLegend.Name = "tsbViewLegend"
        Me.tsbViewLegend.Size = New System.Drawing.Size(23, 22)
        Me.tsbViewLegend.Text = "Legend Box"
        Me.tsbViewLegend.Visible = False
        '
        'tsbViewChartToolbar
        '
        Me.tsbViewChartToolbar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbViewChartToolbar.Image = CType(resources.GetObject("tsbViewChartToolbar.Image"), System.Drawing.Image)
        Me.tsbViewChartToolbar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbViewChartToolbar.Name = "tsbViewChartToolbar"
        Me.tsbViewChartToolbar.Size = New System.Drawing.Size(23, 22)
        Me.tsbViewChartToolbar.Text = "Chart Toolbar"
        Me.tsbViewChartToolbar.Visible = False
        '
        'tsbSpeparator11
        '
        Me.tsbSpeparator11.Name = "tsbSpeparator11"
        Me.tsbSpeparator11.Size = New System.Drawing.Size(6, 25)
        Me.tsbSpeparator11.Visible = False
        '
        'tsbWindowsPrevious
        '
        Me.tsbWindowsPrevious.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbWindowsPrevious.Image = CType(resources.GetObject("tsbWindowsPrevious.Image"), System.Drawing.Image)
        Me.tsbWindowsPrevious.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbWindowsPrevious.Name = "tsbWindowsPrevious"
        Me.tsbWindowsPrevious.Size = New System.Drawing.Size(23, 22)
        Me.tsbWindowsPrevious.Text = "Previous Window"
        '
        'tsbWindowsNext
        '
        Me.tsbWindowsNext.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbWindowsNext.Image = CType(resources.GetObject("tsbWindowsNext.Image"), System.Drawing.Image)
        Me.tsbWindowsNext.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbWindowsNext.Name = "tsbWindowsNext"
        Me.tsbWindowsNext.Size = New System.Drawing.Size(23, 22)
        Me.tsbWindowsNext.Text = "Next Window"
        '
        'tsbSpeparator12
        '
        Me.tsbSpeparator12.Name = "tsbSpeparator12"
        Me.tsbSpeparator12.Size = New System.Drawing.Size(6, 25)
        '
        'tsbHelp
        '
        Me.tsbHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbHelp.Image = CType(resources.GetObject("tsbHelp.Image"), System.Drawing.Image)
        Me.tsbHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbHelp.Name = "tsbHelp"
        Me.tsbHelp.Size = New System.Drawing.Size(23, 22)
        Me.tsbHelp.Text = "He&lp"
        '
        'StatusMain
        '
        Me.StatusMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.sbMain, Me.sbProgress, Me.sbTime, Me.sbRows, Me.sbFile})
        Me.StatusMain.Location = New System.Drawing.Point(0, 475)
        Me.StatusMain.Name = "StatusMain"
        Me.StatusMain.ShowItemToolTips = True
        Me.StatusMain.Size = New System.Drawing.Size(1026, 22)
        Me.StatusMain.TabIndex = 10
        Me.StatusMain.Text = "StatusStrip1"
        '
        'sbMain
        '
        Me.sbMain.BackColor = System.Drawing.SystemColors.MenuBar
        Me.sbMain.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.sbMain.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
        Me.sbMain.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.sbMain.Name = "sbMain"
        Me.sbMain.Size = New System.Drawing.Size(736, 20)
        Me.sbMain.Spring = True
        Me.sbMain.Text = "tsMain"
        Me.sbMain.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'sbProgress
        '
        Me.sbProgress.Name = "sbProgress"
        Me.sbProgress.Size = New System.Drawing.Size(140, 16)
        '
        'sbTime
        '
        Me.sbTime.BackColor = System.Drawing.SystemColors.MenuBar
        Me.sbTime.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.sbTime.BorderStyle = System.Windows.Forms.Border3DStyle.Etched
        Me.sbTime.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.sbTime.Name = "sbTime"
        Me.sbTime.Size = New System.Drawing.Size(38, 20)
        Me.sbTime.Text = "Time"
        '
        'sbRows
        '
        Me.sbRows.BackColor = System.Drawing.SystemColors.MenuBar
        Me.sbRows.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.sbRows.BorderStyle = System.Windows.Forms.Border3DStyle.Etched
        Me.sbRows.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.sbRows.Name = "sbRows"
        Me.sbRows.Size = New System.Drawing.Size(39, 20)
        Me.sbRows.Text = "Rows"
        '
        'sbFile
        '
        Me.sbFile.BackColor = System.Drawing.SystemColors.MenuBar
        Me.sbFile.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.sbFile.BorderStyle = System.Windows.Forms.Border3DStyle.Etched
        Me.sbFile.Margin = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.sbFile.Name = "sbFile"
        Me.sbFile.Size = New System.Drawing.Size(56, 20)
        Me.sbFile.Text = "File Path"
        '
        'ToolStripPanel
        '
        Me.ToolStripPanel.Controls.Add(Me.MenuMain)
        Me.ToolStripPanel.Controls.Add(Me.ToolMain)
        Me.ToolStripPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolStripPanel.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripPanel.Name = "ToolStripPanel"
        Me.ToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.ToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.ToolStripPanel.Size = New System.Drawing.Size(1026, 49)
        '
        'FileOpenDlg
        '
        Me.FileOpenDlg.FileName = "FileOpenDlg"
        Me.FileOpenDlg.Filter = "ReNCAT Project (*.rencat)|*.rencat|All Files (*.*)|*.*"
        '
        'FileSaveAsDlg
        '
        Me.FileSaveAsDlg.Filter = "ReNCAT Project (*.rencat)|*.rencat|All Files (*.*)|*.*"
        '
        'C1DockRight
        '
        Me.C1DockRight.AutoDockBottom = False
        Me.C1DockRight.AutoDockLeft = False
        Me.C1DockRight.AutoDockRight = False
        Me.C1DockRight.AutoDockTop = False
        Me.C1DockRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.C1DockRight.Id = 4
        Me.C1DockRight.Location = New System.Drawing.Point(1000, 49)
        Me.C1DockRight.Name = "C1DockRight"
        Me.C1DockRight.Size = New System.Drawing.Size(26, 426)
        '
        'C1DockLeft
        '
        Me.C1DockLeft.AllowFloat = False
        Me.C1DockLeft.AutoDockBottom = False
        Me.C1DockLeft.AutoDockLeft = False
        Me.C1DockLeft.AutoDockRight = False
        Me.C1DockLeft.AutoDockTop = False
        Me.C1DockLeft.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.C1DockLeft.Controls.Add(Me.C1DockingTabLeft)
        Me.C1DockLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.C1DockLeft.Id = 4
        Me.C1DockLeft.Location = New System.Drawing.Point(0, 49)
        Me.C1DockLeft.Name = "C1DockLeft"
        Me.C1DockLeft.Size = New System.Drawing.Size(204, 426)
        Me.C1DockLeft.Visible = False
        '
        'C1DockingTabLeft
        '
        Me.C1DockingTabLeft.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.C1DockingTabLeft.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.C1DockingTabLeft.Controls.Add(Me.C1DockingTabPageNavigation)
        Me.C1DockingTabLeft.Indent = 1
        Me.C1DockingTabLeft.Location = New System.Drawing.Point(0, 0)
        Me.C1DockingTabLeft.Margin = New System.Windows.Forms.Padding(0)
        Me.C1DockingTabLeft.Name = "C1DockingTabLeft"
        Me.C1DockingTabLeft.Padding = New System.Drawing.Point(0, 0)
        Me.C1DockingTabLeft.ShowSingleTab = False
        Me.C1DockingTabLeft.Size = New System.Drawing.Size(204, 426)
        Me.C1DockingTabLeft.SplitterWidth = 2
        Me.C1DockingTabLeft.TabIndex = 0
        Me.C1DockingTabLeft.TabsSpacing = -1
        Me.C1DockingTabLeft.VisualStyle = CType(0, C1.Win.C1Command.VisualStyle)
        Me.C1DockingTabLeft.VisualStyleBase = CType(11, C1.Win.C1Command.VisualStyle)
        '
        'C1DockingTabPageNavigation
        '
        Me.C1DockingTabPageNavigation.Controls.Add(Me.OutlookPanel1)
        Me.C1DockingTabPageNavigation.Location = New System.Drawing.Point(0, 0)
        Me.C1DockingTabPageNavigation.Name = "C1DockingTabPageNavigation"
        Me.C1DockingTabPageNavigation.Padding = New System.Windows.Forms.Padding(10)
        Me.C1DockingTabPageNavigation.Size = New System.Drawing.Size(202, 425)
        Me.C1DockingTabPageNavigation.TabBackColorSelected = System.Drawing.SystemColors.InactiveCaptionText
        Me.C1DockingTabPageNavigation.TabIndex = 1
        Me.C1DockingTabPageNavigation.Text = "Results"
        Me.C1DockingTabPageNavigation.Visible = False
        '
        'OutlookPanel1
        '
        Me.OutlookPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OutlookPanel1.BorderColor = System.Drawing.SystemColors.InactiveBorder
        Me.OutlookPanel1.ButtonHeight = 28
        Me.OutlookPanel1.Controls.Add(Me.NavPageInput)
        Me.OutlookPanel1.Controls.Add(Me.NavPageResults)
        Me.OutlookPanel1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OutlookPanel1.Font = New System.Drawing.Font("Tahoma", 8.6!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OutlookPanel1.HeaderBGColor1 = System.Drawing.SystemColors.GradientInactiveCaption
        Me.OutlookPanel1.HeaderBGColor2 = System.Drawing.SystemColors.InactiveCaption
        Me.OutlookPanel1.HeaderFont = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OutlookPanel1.HeaderFontColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.OutlookPanel1.HeaderHeight = 21
        Me.OutlookPanel1.Location = New System.Drawing.Point(2, 2)
        Me.OutlookPanel1.Margin = New System.Windows.Forms.Padding(40)
        Me.OutlookPanel1.Name = "OutlookPanel1"
        Me.OutlookPanel1.Padding = New System.Windows.Forms.Padding(1, 22, 1, 92)
        Me.OutlookPanel1.SelectedIndex = 0
        Me.OutlookPanel1.ShowDropdownArrow = False
        Me.OutlookPanel1.ShowHeader = True
        Me.OutlookPanel1.ShowSubHeader = False
        Me.OutlookPanel1.Size = New System.Drawing.Size(199, 421)
        Me.OutlookPanel1.SubHeaderHeight = 18
        Me.OutlookPanel1.TabIndex = 30
        Me.OutlookPanel1.VisibleButton = 2
        '
        'NavPageInput
        '
        Me.NavPageInput.Caption = "NavPage1"
        Me.NavPageInput.Controls.Add(Me.fgNavInput)
        Me.NavPageInput.Image = CType(resources.GetObject("NavPageInput.Image"), System.Drawing.Icon)
        Me.NavPageInput.Location = New System.Drawing.Point(1, 22)
        Me.NavPageInput.Name = "NavPageInput"
        Me.NavPageInput.Size = New System.Drawing.Size(197, 307)
        Me.NavPageInput.SubCaption = ""
        '
        'fgNavInput
        '
        Me.fgNavInput.AllowEditing = False
        Me.fgNavInput.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Nodes
        Me.fgNavInput.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.fgNavInput.ColumnInfo = "6,0,0,40,0,85,Columns:0{Width:20;}" & vbTab & "1{Visible:False;}" & vbTab & "2{Visible:False;}" & vbTab & "3{Visible:False;}" & vbTab & "4{Visible:False;}" & vbTab & "5{Visible:False;}" & vbTab
        Me.fgNavInput.ContextMenuStrip = Me.FlattenedGridMenu
        Me.fgNavInput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgNavInput.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        Me.fgNavInput.EditOptions = CType(13, C1.Win.C1FlexGrid.EditFlags)
        Me.fgNavInput.ExtendLastCol = True
        Me.fgNavInput.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgNavInput.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
        Me.fgNavInput.Location = New System.Drawing.Point(0, 0)
        Me.fgNavInput.Name = "fgNavInput"
        Me.fgNavInput.Rows.Count = 1
        Me.fgNavInput.Rows.DefaultSize = 17
        Me.fgNavInput.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
        Me.fgNavInput.ShowCellLabels = True
        Me.fgNavInput.Size = New System.Drawing.Size(197, 307)
        Me.fgNavInput.StyleInfo = resources.GetString("fgNavInput.StyleInfo")
        Me.fgNavInput.TabIndex = 14
        Me.fgNavInput.Tree.Column = 0
        Me.fgNavInput.Tree.Indent = 12
        Me.fgNavInput.Tree.LineColor = System.Drawing.Color.Gray
        Me.fgNavInput.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.SimpleLeaf
        '
        'FlattenedGridMenu
        '
        Me.FlattenedGridMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tscViewFlattenedGrid})
        Me.FlattenedGridMenu.Name = "FlattenedGridMenu"
        Me.FlattenedGridMenu.Size = New System.Drawing.Size(177, 26)
        '
        'tscViewFlattenedGrid
        '
        Me.tscViewFlattenedGrid.Name = "tscViewFlattenedGrid"
        Me.tscViewFlattenedGrid.Size = New System.Drawing.Size(176, 22)
        Me.tscViewFlattenedGrid.Text = "View Flattened Grid"
        '
        'NavPageResults
        '
        Me.NavPageResults.Caption = "NavPage3"
        Me.NavPageResults.Controls.Add(Me.fgNavResults)
        Me.NavPageResults.Image = CType(resources.GetObject("NavPageResults.Image"), System.Drawing.Icon)
        Me.NavPageResults.Location = New System.Drawing.Point(1, 22)
        Me.NavPageResults.Name = "NavPageResults"
        Me.NavPageResults.Size = New System.Drawing.Size(197, 307)
        Me.NavPageResults.SubCaption = ""
        '
        'fgNavResults
        '
        Me.fgNavResults.AllowEditing = False
        Me.fgNavResults.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Nodes
        Me.fgNavResults.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.fgNavResults.ColumnInfo = "6,0,0,40,0,85,Columns:0{Width:20;}" & vbTab & "1{Visible:False;}" & vbTab & "2{Visible:False;}" & vbTab & "3{Visible:False;}" & vbTab & "4{Visible:False;}" & vbTab & "5{Visible:False;}" & vbTab
        Me.fgNavResults.ContextMenuStrip = Me.FlattenedGridMenu
        Me.fgNavResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgNavResults.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
        Me.fgNavResults.EditOptions = CType(13, C1.Win.C1FlexGrid.EditFlags)
        Me.fgNavResults.ExtendLastCol = True
        Me.fgNavResults.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgNavResults.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
        Me.fgNavResults.Location = New System.Drawing.Point(0, 0)
        Me.fgNavResults.Name = "fgNavResults"
        Me.fgNavResults.Rows.Count = 1
        Me.fgNavResults.Rows.DefaultSize = 17
        Me.fgNavResults.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
        Me.fgNavResults.ShowCellLabels = True
        Me.fgNavResults.Size = New System.Drawing.Size(197, 307)
        Me.fgNavResults.StyleInfo = resources.GetString("fgNavResults.StyleInfo")
        Me.fgNavResults.TabIndex = 15
        Me.fgNavResults.Tree.Column = 0
        Me.fgNavResults.Tree.Indent = 12
        Me.fgNavResults.Tree.LineColor = System.Drawing.Color.Gray
        Me.fgNavResults.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.SimpleLeaf
        '
        'tbMDI
        '
        Me.tbMDI.AutoHiding = True
        Me.tbMDI.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbMDI.Dock = System.Windows.Forms.DockStyle.Top
        Me.tbMDI.Location = New System.Drawing.Point(204, 49)
        Me.tbMDI.Name = "tbMDI"
        Me.tbMDI.Padding = New System.Drawing.Point(6, 1)
        Me.tbMDI.Size = New System.Drawing.Size(796, 22)
        Me.tbMDI.TabIndex = 20
        Me.tbMDI.TabsSpacing = -1
        Me.tbMDI.Visible = False
        Me.tbMDI.VisualStyle = CType(0, C1.Win.C1Command.VisualStyle)
        Me.tbMDI.VisualStyleBase = CType(11, C1.Win.C1Command.VisualStyle)
        '
        'C1CommandHolder1
        '
        Me.C1CommandHolder1.Owner = Me
        '
        'C1DockBottom
        '
        Me.C1DockBottom.AutoDockBottom = False
        Me.C1DockBottom.AutoDockLeft = False
        Me.C1DockBottom.AutoDockRight = False
        Me.C1DockBottom.AutoDockTop = False
        Me.C1DockBottom.Controls.Add(Me.C1DockingTabBottom)
        Me.C1DockBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.C1DockBottom.Id = 4
        Me.C1DockBottom.Location = New System.Drawing.Point(204, 334)
        Me.C1DockBottom.Name = "C1DockBottom"
        Me.C1DockBottom.Size = New System.Drawing.Size(796, 141)
        Me.C1DockBottom.Tag = "DockBottom"
        '
        'C1DockingTabBottom
        '
        Me.C1DockingTabBottom.AcceptsCtrlTab = False
        Me.C1DockingTabBottom.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.C1DockingTabBottom.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.C1DockingTabBottom.CanAutoHide = True
        Me.C1DockingTabBottom.CanCloseTabs = True
        Me.C1DockingTabBottom.CanMoveTabs = True
        Me.C1DockingTabBottom.Controls.Add(Me.tbPageError)
        Me.C1DockingTabBottom.Controls.Add(Me.tbDiagnostic)
        Me.C1DockingTabBottom.Controls.Add(Me.tbEditHistory)
        Me.C1DockingTabBottom.Indent = 2
        Me.C1DockingTabBottom.Location = New System.Drawing.Point(0, 0)
        Me.C1DockingTabBottom.Margin = New System.Windows.Forms.Padding(0)
        Me.C1DockingTabBottom.Name = "C1DockingTabBottom"
        Me.C1DockingTabBottom.Padding = New System.Drawing.Point(10, 2)
        Me.C1DockingTabBottom.ShowCaption = True
        Me.C1DockingTabBottom.ShowSingleTab = False
        Me.C1DockingTabBottom.Size = New System.Drawing.Size(796, 141)
        Me.C1DockingTabBottom.SplitterWidth = 2
        Me.C1DockingTabBottom.TabIndex = 0
        Me.C1DockingTabBottom.TabLayout = CType(2, C1.Win.C1Command.ButtonLayoutEnum)
        Me.C1DockingTabBottom.TabsSpacing = -5
        Me.C1DockingTabBottom.TabStyle = CType(5, C1.Win.C1Command.TabStyleEnum)
        Me.C1DockingTabBottom.Visible = False
        Me.C1DockingTabBottom.VisualStyle = CType(10, C1.Win.C1Command.VisualStyle)
        Me.C1DockingTabBottom.VisualStyleBase = CType(10, C1.Win.C1Command.VisualStyle)
        '
        'tbPageError
        '
        Me.tbPageError.CaptionText = "Errors and Warnings"
        Me.tbPageError.CaptionVisible = True
        Me.tbPageError.Controls.Add(Me.Panel1)
        Me.tbPageError.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbPageError.Location = New System.Drawing.Point(0, 2)
        Me.tbPageError.Name = "tbPageError"
        Me.tbPageError.Size = New System.Drawing.Size(796, 117)
        Me.tbPageError.TabIndex = 0
        Me.tbPageError.Text = "Errors and Warnings"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.fgError)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 22)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(796, 95)
        Me.Panel1.TabIndex = 0
        '
        'fgError
        '
        Me.fgError.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgError.AllowEditing = False
        Me.fgError.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.fgError.ColumnInfo = resources.GetString("fgError.ColumnInfo")
        Me.fgError.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgError.ExtendLastCol = True
        Me.fgError.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgError.Location = New System.Drawing.Point(0, 0)
        Me.fgError.Name = "fgError"
        Me.fgError.Rows.Count = 1
        Me.fgError.Rows.DefaultSize = 17
        Me.fgError.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgError.ShowCellLabels = True
        Me.fgError.Size = New System.Drawing.Size(796, 95)
        Me.fgError.StyleInfo = resources.GetString("fgError.StyleInfo")
        Me.fgError.TabIndex = 2
        '
        'tbDiagnostic
        '
        Me.tbDiagnostic.CaptionVisible = True
        Me.tbDiagnostic.Controls.Add(Me.fgDiagnostics)
        Me.tbDiagnostic.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbDiagnostic.Location = New System.Drawing.Point(0, 2)
        Me.tbDiagnostic.Name = "tbDiagnostic"
        Me.tbDiagnostic.Size = New System.Drawing.Size(796, 117)
        Me.tbDiagnostic.TabIndex = 2
        Me.tbDiagnostic.TabVisible = False
        Me.tbDiagnostic.Text = "Diagnostic Results"
        '
        'fgDiagnostics
        '
        Me.fgDiagnostics.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgDiagnostics.AllowEditing = False
        Me.fgDiagnostics.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Spill
        Me.fgDiagnostics.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.fgDiagnostics.ColumnInfo = "4,0,0,0,0,85,Columns:0{Width:26;}" & vbTab & "1{Width:126;Name:""Location"";Caption:""Location"";}" & vbTab & "2{Width:179;Name:""Row"";Caption:""Row"";}" & vbTab & "3{Width:169;Name:""Old"";Caption:""Descriptions"";}" & vbTab
        Me.fgDiagnostics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgDiagnostics.ExtendLastCol = True
        Me.fgDiagnostics.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgDiagnostics.Location = New System.Drawing.Point(0, 22)
        Me.fgDiagnostics.Name = "fgDiagnostics"
        Me.fgDiagnostics.Rows.Count = 1
        Me.fgDiagnostics.Rows.DefaultSize = 17
        Me.fgDiagnostics.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgDiagnostics.ShowCellLabels = True
        Me.fgDiagnostics.Size = New System.Drawing.Size(796, 95)
        Me.fgDiagnostics.StyleInfo = resources.GetString("fgDiagnostics.StyleInfo")
        Me.fgDiagnostics.TabIndex = 2
        Me.fgDiagnostics.Tree.Column = 0
        Me.fgDiagnostics.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Complete
        '
        'tbEditHistory
        '
        Me.tbEditHistory.CaptionVisible = True
        Me.tbEditHistory.Controls.Add(Me.fgEditHistory)
        Me.tbEditHistory.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbEditHistory.Location = New System.Drawing.Point(0, 2)
        Me.tbEditHistory.Name = "tbEditHistory"
        Me.tbEditHistory.Size = New System.Drawing.Size(796, 117)
        Me.tbEditHistory.TabIndex = 1
        Me.tbEditHistory.TabVisible = False
        Me.tbEditHistory.Text = "Changes History"
        '
        'fgEditHistory
        '
        Me.fgEditHistory.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgEditHistory.AllowEditing = False
        Me.fgEditHistory.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.fgEditHistory.ColumnInfo = resources.GetString("fgEditHistory.ColumnInfo")
        Me.fgEditHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgEditHistory.ExtendLastCol = True
        Me.fgEditHistory.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgEditHistory.Location = New System.Drawing.Point(0, 22)
        Me.fgEditHistory.Name = "fgEditHistory"
        Me.fgEditHistory.Rows.Count = 1
        Me.fgEditHistory.Rows.DefaultSize = 17
        Me.fgEditHistory.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgEditHistory.ShowCellLabels = True
        Me.fgEditHistory.Size = New System.Drawing.Size(796, 95)
        Me.fgEditHistory.StyleInfo = resources.GetString("fgEditHistory.StyleInfo")
        Me.fgEditHistory.TabIndex = 2
        Me.fgEditHistory.Tree.Column = 0
        Me.fgEditHistory.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Complete
        '
        'HelpProvider
        '
        Me.HelpProvider.HelpNamespace = "SoSATHelp.chm"
        '
        'ResultSelectionMenu
        '
        Me.ResultSelectionMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.msRSCheckAll, Me.msRSCheckNone, Me.msRSCheckSelection, Me.msRSUnCheckSelection})
        Me.ResultSelectionMenu.Name = "ResultSelectionMenu"
        Me.ResultSelectionMenu.Size = New System.Drawing.Size(172, 92)
        '
        'msRSCheckAll
        '
        Me.msRSCheckAll.Name = "msRSCheckAll"
        Me.msRSCheckAll.Size = New System.Drawing.Size(171, 22)
        Me.msRSCheckAll.Text = "Check All"
        '
        'msRSCheckNone
        '
        Me.msRSCheckNone.Name = "msRSCheckNone"
        Me.msRSCheckNone.Size = New System.Drawing.Size(171, 22)
        Me.msRSCheckNone.Text = "Check None"
        '
        'msRSCheckSelection
        '
        Me.msRSCheckSelection.Name = "msRSCheckSelection"
        Me.msRSCheckSelection.Size = New System.Drawing.Size(171, 22)
        Me.msRSCheckSelection.Text = "Check Selection"
        '
        'msRSUnCheckSelection
        '
        Me.msRSUnCheckSelection.Name = "msRSUnCheckSelection"
        Me.msRSUnCheckSelection.Size = New System.Drawing.Size(171, 22)
        Me.msRSUnCheckSelection.Text = "Uncheck Selection"
        '
        'NavPage4
        '
        Me.NavPage4.Caption = "NavPage4"
        Me.NavPage4.Image = CType(resources.GetObject("NavPage4.Image"), System.Drawing.Icon)
        Me.NavPage4.Location = New System.Drawing.Point(0, 0)
        Me.NavPage4.Name = "NavPage4"
        Me.NavPage4.Size = New System.Drawing.Size(200, 100)
        Me.NavPage4.SubCaption = ""
        '
        'SaveFileDlg
        '
        Me.SaveFileDlg.DefaultExt = "*.xlsx"
        Me.SaveFileDlg.Filter = "Excel Files|*.xlsx|All Files|*.*"
        Me.SaveFileDlg.Title = "Export Input To..."
        '
        'frmMainMDI
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1026, 497)
        Me.Controls.Add(Me.C1DockBottom)
        Me.Controls.Add(Me.tbMDI)
        Me.Controls.Add(Me.C1DockLeft)
        Me.Controls.Add(Me.C1DockRight)
        Me.Controls.Add(Me.ToolStripPanel)
        Me.Controls.Add(Me.StatusMain)
        Me.HelpProvider.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TableOfContents)
        Me.Icon = My.Resources.Resources.rencat
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MenuMain
        Me.Name = "frmMainMDI"
        Me.HelpProvider.SetShowHelp(Me, True)
        Me.Text = "ReNCAT"
        Me.MenuMain.ResumeLayout(False)
        Me.MenuMain.PerformLayout()
        Me.ToolMain.ResumeLayout(False)
        Me.ToolMain.PerformLayout()
        Me.StatusMain.ResumeLayout(False)
        Me.StatusMain.PerformLayout()
        Me.ToolStripPanel.ResumeLayout(False)
        Me.ToolStripPanel.PerformLayout()
        CType(Me.C1DockRight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1DockLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1DockLeft.ResumeLayout(False)
        CType(Me.C1DockingTabLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1DockingTabLeft.ResumeLayout(False)
        Me.C1DockingTabPageNavigation.ResumeLayout(False)
        Me.OutlookPanel1.ResumeLayout(False)
        Me.NavPageInput.ResumeLayout(False)
        CType(Me.fgNavInput, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FlattenedGridMenu.ResumeLayout(False)
        Me.NavPageResults.ResumeLayout(False)
        CType(Me.fgNavResults, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbMDI, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1CommandHolder1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1DockBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1DockBottom.ResumeLayout(False)
        CType(Me.C1DockingTabBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1DockingTabBottom.ResumeLayout(False)
        Me.tbPageError.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.fgError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbDiagnostic.ResumeLayout(False)
        CType(Me.fgDiagnostics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbEditHistory.ResumeLayout(False)
        CType(Me.fgEditHistory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResultSelectionMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
