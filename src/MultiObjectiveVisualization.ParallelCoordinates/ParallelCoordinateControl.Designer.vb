Partial Public Class ParallelCoordinateControl

    ''' <summary>
    ''' Builds the control's parts: the toolbar (tsMain) on top, the status strip at the bottom,
    ''' the context menu, and between them panMain, which holds the axis panel (its first control)
    ''' over the two grids. The handlers with no Handles clause are attached here.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.toolTip = New ToolTip(Me.components)
        Me.tsMain = New ToolStrip()
        Me.tsdLayout = New ToolStripSplitButton()
        Me.tsItemShowMenu = New ToolStripMenuItem()
        Me.tsItemShowStatus = New ToolStripMenuItem()
        Me.tsItemShowGrids = New ToolStripMenuItem()
        Me.tsItemShowStems = New ToolStripMenuItem()
        Me.ToolStripSeparator1 = New ToolStripSeparator()
        Me.tsdColor = New ToolStripDropDownButton()
        Me.tsItemBackground = New ToolStripMenuItem()
        Me.tsItemBkgdGradient = New ToolStripMenuItem()
        Me.tsItemPrimaryBkgnd = New ToolStripMenuItem()
        Me.tsItemSecondaryBkgnd = New ToolStripMenuItem()
        Me.ToolStripSeparator2 = New ToolStripSeparator()
        Me.tsbLineColorScheme = New ToolStripSplitButton()
        Me.tsItemConstant = New ToolStripMenuItem()
        Me.tsItemRainbow = New ToolStripMenuItem()
        Me.tsItemGradient = New ToolStripMenuItem()
        Me.tsItemPrimary = New ToolStripMenuItem()
        Me.tsItemSecondary = New ToolStripMenuItem()
        Me.tscbColorAxis = New ToolStripComboBox()
        Me.ToolStripSeparator3 = New ToolStripSeparator()
        Me.tsbMaxRanges = New ToolStripButton()
        Me.tsbMinRanges = New ToolStripButton()
        Me.ToolStripSeparator4 = New ToolStripSeparator()
        Me.tsbMaxAxes = New ToolStripButton()
        Me.tsbMinAxes = New ToolStripButton()
        Me.ToolStripSeparator5 = New ToolStripSeparator()
        Me.tsbShowSelected = New ToolStripButton()
        Me.tsbShowAll = New ToolStripButton()
        Me.tsbRTFilter = New ToolStripButton()
        Me.stripStatus = New StatusStrip()
        Me.labAxes = New ToolStripStatusLabel()
        Me.labAxesData = New ToolStripStatusLabel()
        Me.labTotal = New ToolStripStatusLabel()
        Me.labTotalData = New ToolStripStatusLabel()
        Me.labVisible = New ToolStripStatusLabel()
        Me.labVisibleData = New ToolStripStatusLabel()
        Me.labSelected = New ToolStripStatusLabel()
        Me.labSelectedData = New ToolStripStatusLabel()
        Me.tspbGeneral = New ToolStripProgressBar()
        Me.cmsMain = New ContextMenuStrip(Me.components)
        Me.cmItemShowMenu = New ToolStripMenuItem()
        Me.cmItemShowStatus = New ToolStripMenuItem()
        Me.cmItemShowGrids = New ToolStripMenuItem()
        Me.cmItemShowStems = New ToolStripMenuItem()
        Me.panMain = New MainPanel()
        Me.panAxes = New AxisPanel()
        Me.gridUpper = New DataGridView()
        Me.gridLower = New DataGridView()
        Me.tsMain.SuspendLayout()
        Me.stripStatus.SuspendLayout()
        Me.cmsMain.SuspendLayout()
        Me.panMain.SuspendLayout()
        CType(Me.gridUpper, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridLower, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tsMain
        '
        Me.tsMain.Items.AddRange(New ToolStripItem() {Me.tsdLayout, Me.ToolStripSeparator1, Me.tsdColor, Me.ToolStripSeparator2, Me.tsbLineColorScheme, Me.tscbColorAxis, Me.ToolStripSeparator3, Me.tsbMaxRanges, Me.tsbMinRanges, Me.ToolStripSeparator4, Me.tsbMaxAxes, Me.tsbMinAxes, Me.ToolStripSeparator5, Me.tsbShowSelected, Me.tsbShowAll, Me.tsbRTFilter})
        Me.tsMain.Location = New Point(0, 0)
        Me.tsMain.Name = "tsMain"
        Me.tsMain.Size = New Size(600, 25)
        Me.tsMain.TabIndex = 0
        Me.tsdLayout.DropDownItems.AddRange(New ToolStripItem() {Me.tsItemShowMenu, Me.tsItemShowStatus, Me.tsItemShowGrids, Me.tsItemShowStems})
        Me.tsdLayout.Name = "tsdLayout"
        Me.tsdLayout.Text = "Layout"
        Me.tsItemShowMenu.Name = "tsItemShowMenu"
        Me.tsItemShowMenu.Text = "Show Toolbar"
        Me.tsItemShowStatus.Name = "tsItemShowStatus"
        Me.tsItemShowStatus.Text = "Show Status Bar"
        Me.tsItemShowGrids.Name = "tsItemShowGrids"
        Me.tsItemShowGrids.Text = "Show Grids"
        Me.tsItemShowStems.Name = "tsItemShowStems"
        Me.tsItemShowStems.Text = "Show Stems"
        Me.tsdColor.DropDownItems.AddRange(New ToolStripItem() {Me.tsItemBackground, Me.tsItemBkgdGradient})
        Me.tsdColor.Name = "tsdColor"
        Me.tsdColor.Text = "Background"
        Me.tsItemBackground.Name = "tsItemBackground"
        Me.tsItemBackground.Text = "Background Color"
        Me.tsItemBkgdGradient.Name = "tsItemBkgdGradient"
        Me.tsItemBkgdGradient.Text = "Gradient Background"
        Me.tsItemPrimaryBkgnd.Name = "tsItemPrimaryBkgnd"
        Me.tsItemPrimaryBkgnd.Text = "Primary Color"
        Me.tsItemSecondaryBkgnd.Name = "tsItemSecondaryBkgnd"
        Me.tsItemSecondaryBkgnd.Text = "Secondary Color"
        Me.tsbLineColorScheme.DropDownItems.AddRange(New ToolStripItem() {Me.tsItemConstant, Me.tsItemRainbow, Me.tsItemGradient})
        Me.tsbLineColorScheme.Name = "tsbLineColorScheme"
        Me.tsbLineColorScheme.Text = "Line Colors"
        Me.tsbLineColorScheme.ToolTipText = "Recolor the lines by the color axis"
        Me.tsItemConstant.Name = "tsItemConstant"
        Me.tsItemConstant.Text = "Constant"
        Me.tsItemRainbow.Name = "tsItemRainbow"
        Me.tsItemRainbow.Text = "Rainbow"
        Me.tsItemGradient.Name = "tsItemGradient"
        Me.tsItemGradient.Text = "Gradient"
        Me.tsItemPrimary.Name = "tsItemPrimary"
        Me.tsItemPrimary.Text = "Primary Color"
        Me.tsItemSecondary.Name = "tsItemSecondary"
        Me.tsItemSecondary.Text = "Secondary Color"
        Me.tscbColorAxis.Name = "tscbColorAxis"
        Me.tscbColorAxis.ToolTipText = "Color axis"
        Me.tsbMaxRanges.Name = "tsbMaxRanges"
        Me.tsbMaxRanges.Text = "Max Ranges"
        Me.tsbMaxRanges.ToolTipText = "Open every filter to its axis' range"
        Me.tsbMinRanges.Name = "tsbMinRanges"
        Me.tsbMinRanges.Text = "Min Ranges"
        Me.tsbMinRanges.ToolTipText = "Close every filter around the visible lines"
        Me.tsbMaxAxes.Name = "tsbMaxAxes"
        Me.tsbMaxAxes.Text = "Max Axes"
        Me.tsbMaxAxes.ToolTipText = "Set every axis' range to the lines' values"
        Me.tsbMinAxes.Name = "tsbMinAxes"
        Me.tsbMinAxes.Text = "Min Axes"
        Me.tsbMinAxes.ToolTipText = "Set every axis' range to its filter"
        Me.tsbShowSelected.Name = "tsbShowSelected"
        Me.tsbShowSelected.Text = "Show Selected"
        Me.tsbShowAll.Name = "tsbShowAll"
        Me.tsbShowAll.Text = "Show All"
        Me.tsbRTFilter.Name = "tsbRTFilter"
        Me.tsbRTFilter.Text = "Real-Time Filter"
        '
        'stripStatus
        '
        Me.stripStatus.Items.AddRange(New ToolStripItem() {Me.labAxes, Me.labAxesData, Me.labTotal, Me.labTotalData, Me.labVisible, Me.labVisibleData, Me.labSelected, Me.labSelectedData, Me.tspbGeneral})
        Me.stripStatus.Location = New Point(0, 378)
        Me.stripStatus.Name = "stripStatus"
        Me.stripStatus.Size = New Size(600, 22)
        Me.stripStatus.TabIndex = 2
        Me.labAxes.Text = "Axes:"
        Me.labAxesData.Text = "0"
        Me.labTotal.Text = "Lines:"
        Me.labTotalData.Text = "0"
        Me.labVisible.Text = "Visible:"
        Me.labVisibleData.Text = "0"
        Me.labSelected.Text = "Selected:"
        Me.labSelectedData.Text = "0"
        Me.tspbGeneral.Name = "tspbGeneral"
        Me.tspbGeneral.Visible = False
        '
        'cmsMain
        '
        Me.cmsMain.Items.AddRange(New ToolStripItem() {Me.cmItemShowMenu, Me.cmItemShowStatus, Me.cmItemShowGrids, Me.cmItemShowStems})
        Me.cmsMain.Name = "cmsMain"
        Me.cmItemShowMenu.Text = "Show Toolbar"
        Me.cmItemShowStatus.Text = "Show Status Bar"
        Me.cmItemShowGrids.Text = "Show Grids"
        Me.cmItemShowStems.Text = "Show Stems"
        '
        'panMain: the axis panel first, then the grids above and below it
        '
        Me.panMain.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.panMain.AutoScroll = True
        Me.panMain.Controls.Add(Me.panAxes)
        Me.panMain.Controls.Add(Me.gridUpper)
        Me.panMain.Controls.Add(Me.gridLower)
        Me.panMain.Location = New Point(0, 25)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New Size(600, 353)
        Me.panMain.TabIndex = 1
        Me.panAxes.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        Me.panAxes.BackColor = Color.Transparent
        Me.panAxes.Location = New Point(0, 46)
        Me.panAxes.Name = "panAxes"
        Me.panAxes.Size = New Size(600, 261)
        For Each grid In {Me.gridUpper, Me.gridLower}
            grid.AllowUserToAddRows = False
            grid.AllowUserToDeleteRows = False
            grid.AllowUserToResizeColumns = False
            grid.AllowUserToResizeRows = False
            grid.ColumnHeadersVisible = False
            grid.RowHeadersVisible = False
            grid.ScrollBars = ScrollBars.None
            grid.Size = New Size(600, 46)
        Next
        Me.gridUpper.Anchor = AnchorStyles.Top Or AnchorStyles.Left
        Me.gridUpper.Location = New Point(0, 0)
        Me.gridUpper.Name = "gridUpper"
        Me.gridLower.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        Me.gridLower.Location = New Point(0, 307)
        Me.gridLower.Name = "gridLower"
        '
        'ParallelCoordinateControl
        '
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.ContextMenuStrip = Me.cmsMain
        Me.Controls.Add(Me.stripStatus)
        Me.Controls.Add(Me.panMain)
        Me.Controls.Add(Me.tsMain)
        Me.DoubleBuffered = True
        Me.Name = "ParallelCoordinateControl"
        Me.Size = New Size(600, 400)
        '
        'handlers
        '
        AddHandler Me.tsdLayout.DropDownOpening, AddressOf Me.tsdLayout_DropDownOpening
        AddHandler Me.tsItemShowMenu.Click, AddressOf Me.tsItemShowMenu_Click
        AddHandler Me.tsItemShowStatus.Click, AddressOf Me.tsItemShowStatus_Click
        AddHandler Me.tsItemShowGrids.Click, AddressOf Me.tsItemShowGrids_Click
        AddHandler Me.tsItemShowStems.Click, AddressOf Me.tsItemShowStems_Click
        AddHandler Me.tsdColor.DropDownOpening, AddressOf Me.tsdColor_DropDownOpening
        AddHandler Me.tsItemBkgdGradient.Click, AddressOf Me.tsItemBkgdGradient_Click
        AddHandler Me.tsItemPrimaryBkgnd.Click, AddressOf Me.tsItemBackground_Click
        AddHandler Me.tsItemSecondaryBkgnd.Click, AddressOf Me.tsItemSecondaryBkgnd_Click
        AddHandler Me.tsbLineColorScheme.ButtonClick, AddressOf Me.tsbLineColorScheme_ButtonClick
        AddHandler Me.tsItemConstant.Click, AddressOf Me.tsItemConstant_Click
        AddHandler Me.tsItemRainbow.Click, AddressOf Me.tsItemRainbow_Click
        AddHandler Me.tsItemGradient.Click, AddressOf Me.tsItemGradient_Click
        AddHandler Me.tsItemPrimary.Click, AddressOf Me.tsItemPrimary_Click
        AddHandler Me.tsItemSecondary.Click, AddressOf Me.tsItemSecondary_Click
        AddHandler Me.tscbColorAxis.SelectedIndexChanged, AddressOf Me.tscbColorAxis_SelectedIndexChanged
        AddHandler Me.tsbMaxRanges.Click, AddressOf Me.tsbMaxRanges_Click
        AddHandler Me.tsbMinRanges.Click, AddressOf Me.tsbMinRanges_Click
        AddHandler Me.tsbMaxAxes.Click, AddressOf Me.tsbMaxAxes_Click
        AddHandler Me.tsbMinAxes.Click, AddressOf Me.tsbMinAxes_Click
        AddHandler Me.tsbShowSelected.Click, AddressOf Me.tsbShowSelected_Click
        AddHandler Me.tsbShowAll.Click, AddressOf Me.tsbShowAll_Click
        AddHandler Me.tsbRTFilter.Click, AddressOf Me.tsbRTFilter_Click
        AddHandler Me.cmsMain.Opening, AddressOf Me.cmsMain_Opening
        AddHandler Me.cmItemShowMenu.Click, AddressOf Me.tsItemShowMenu_Click
        AddHandler Me.cmItemShowStatus.Click, AddressOf Me.tsItemShowStatus_Click
        AddHandler Me.cmItemShowGrids.Click, AddressOf Me.tsItemShowGrids_Click
        AddHandler Me.cmItemShowStems.Click, AddressOf Me.tsItemShowStems_Click
        AddHandler Me.panMain.Paint, AddressOf Me.panMain_Paint
        AddHandler Me.panAxes.Paint, AddressOf Me.panAxes_Paint
        AddHandler Me.panAxes.Resize, AddressOf Me.panAxes_Resize
        AddHandler Me.gridUpper.CellValueChanged, AddressOf Me.gridUpper_CellValueChanged
        AddHandler Me.gridLower.CellValueChanged, AddressOf Me.gridLower_CellValueChanged
        AddHandler Me.gridUpper.CellValidating, AddressOf Me.gridUpper_CellValidating
        AddHandler Me.gridLower.CellValidating, AddressOf Me.gridLower_CellValidating
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        Me.stripStatus.ResumeLayout(False)
        Me.stripStatus.PerformLayout()
        Me.cmsMain.ResumeLayout(False)
        Me.panMain.ResumeLayout(False)
        CType(Me.gridUpper, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridLower, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
