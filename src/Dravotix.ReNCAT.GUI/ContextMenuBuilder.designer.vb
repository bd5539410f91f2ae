<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated(), _
 Global.System.Drawing.ToolboxBitmap(GetType(ContextMenuStrip))> _
Partial Class ContextMenuBuilder
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ContextMenuBuilder))
        Me.StandardContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tscFilterSelection = New System.Windows.Forms.ToolStripMenuItem()
        Me.tscRemoveFilter = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tscEditAddRow = New System.Windows.Forms.ToolStripMenuItem()
        Me.tscEditAddMultipleRows = New System.Windows.Forms.ToolStripMenuItem()
        Me.tscEditDeleteRow = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tscEditInsert = New System.Windows.Forms.ToolStripMenuItem()
        Me.tscEditDuplicateRow = New System.Windows.Forms.ToolStripMenuItem()
        Me.tscEditQuickAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsEditMassEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tscEditCut = New System.Windows.Forms.ToolStripMenuItem()
        Me.tscEditCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.tscEditPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.tscEditDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tscEditFillDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.tscEditFillUp = New System.Windows.Forms.ToolStripMenuItem()
        Me.tscEditFillRight = New System.Windows.Forms.ToolStripMenuItem()
        Me.tscEditFillLeft = New System.Windows.Forms.ToolStripMenuItem()
        Me.NonStandardSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.tscEditSelectAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.StandardContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'StandardContextMenu
        '
        Me.StandardContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tscFilterSelection, Me.tscRemoveFilter, Me.ToolStripMenuItem1, Me.tscEditAddRow, Me.tscEditAddMultipleRows, Me.tscEditDeleteRow, Me.ToolStripMenuItem2, Me.tscEditInsert, Me.tscEditDuplicateRow, Me.tscEditQuickAdd, Me.tsEditMassEdit, Me.ToolStripSeparator1, Me.tscEditCut, Me.tscEditCopy, Me.tscEditPaste, Me.tscEditDelete, Me.ToolStripMenuItem3, Me.tscEditFillDown, Me.tscEditFillUp, Me.tscEditFillRight, Me.tscEditFillLeft, Me.ToolStripSeparator2, Me.tscEditSelectAll, Me.NonStandardSeparator})
        Me.StandardContextMenu.Name = "ContextMenu"
        Me.StandardContextMenu.Size = New System.Drawing.Size(184, 458)
        '
        'tscFilterSelection
        '
        Me.tscFilterSelection.Image = CType(resources.GetObject("tscFilterSelection.Image"), System.Drawing.Image)
        Me.tscFilterSelection.ImageTransparentColor = System.Drawing.Color.White
        Me.tscFilterSelection.Name = "tscFilterSelection"
        Me.tscFilterSelection.ShortcutKeys = System.Windows.Forms.Keys.F4
        Me.tscFilterSelection.ShowShortcutKeys = False
        Me.tscFilterSelection.Size = New System.Drawing.Size(183, 22)
        Me.tscFilterSelection.Text = "Filter by &Selection"
        Me.tscFilterSelection.ToolTipText = "Filter the active grid based on the contents of the current selection."
        '
        'tscRemoveFilter
        '
        Me.tscRemoveFilter.Name = "tscRemoveFilter"
        Me.tscRemoveFilter.Size = New System.Drawing.Size(183, 22)
        Me.tscRemoveFilter.Text = "&Remove Filter"
        Me.tscRemoveFilter.ToolTipText = "Remove filters from all columns and restore the full grid"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(180, 6)
        '
        'tscEditAddRow
        '
        Me.tscEditAddRow.Image = CType(resources.GetObject("tscEditAddRow.Image"), System.Drawing.Image)
        Me.tscEditAddRow.ImageTransparentColor = System.Drawing.Color.White
        Me.tscEditAddRow.Name = "tscEditAddRow"
        Me.tscEditAddRow.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Add), System.Windows.Forms.Keys)
        Me.tscEditAddRow.ShowShortcutKeys = False
        Me.tscEditAddRow.Size = New System.Drawing.Size(183, 22)
        Me.tscEditAddRow.Text = "Add Row"
        Me.tscEditAddRow.ToolTipText = "Add a new row to the selected grid"
        '
        'tscEditAddMultipleRows
        '
        Me.tscEditAddMultipleRows.Name = "tscEditAddMultipleRows"
        Me.tscEditAddMultipleRows.Size = New System.Drawing.Size(183, 22)
        Me.tscEditAddMultipleRows.Text = "Add Multiple Rows..."
        Me.tscEditAddMultipleRows.ToolTipText = "Add multiple new row to the selected grid"
        '
        'tscEditDeleteRow
        '
        Me.tscEditDeleteRow.Image = CType(resources.GetObject("tscEditDeleteRow.Image"), System.Drawing.Image)
        Me.tscEditDeleteRow.ImageTransparentColor = System.Drawing.Color.White
        Me.tscEditDeleteRow.Name = "tscEditDeleteRow"
        Me.tscEditDeleteRow.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Subtract), System.Windows.Forms.Keys)
        Me.tscEditDeleteRow.ShowShortcutKeys = False
        Me.tscEditDeleteRow.Size = New System.Drawing.Size(183, 22)
        Me.tscEditDeleteRow.Text = "Delete Row"
        Me.tscEditDeleteRow.ToolTipText = "Delete the currently selected row(s)."
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(180, 6)
        '
        'tscEditInsert
        '
        Me.tscEditInsert.Name = "tscEditInsert"
        Me.tscEditInsert.Size = New System.Drawing.Size(183, 22)
        Me.tscEditInsert.Text = "&Insert Copied Cells"
        Me.tscEditInsert.ToolTipText = "Insert copied cell(s) as new row(s)"
        '
        'tscEditDuplicateRow
        '
        Me.tscEditDuplicateRow.Name = "tscEditDuplicateRow"
        Me.tscEditDuplicateRow.Size = New System.Drawing.Size(183, 22)
        Me.tscEditDuplicateRow.Text = "Duplicate Row"
        Me.tscEditDuplicateRow.ToolTipText = "Duplicate the selected row and it's childrens"
        '
        'tscEditQuickAdd
        '
        Me.tscEditQuickAdd.Name = "tscEditQuickAdd"
        Me.tscEditQuickAdd.Size = New System.Drawing.Size(183, 22)
        Me.tscEditQuickAdd.Text = "&Quick Assign..."
        Me.tscEditQuickAdd.Visible = False
        '
        'tsEditMassEdit
        '
        Me.tsEditMassEdit.Name = "tsEditMassEdit"
        Me.tsEditMassEdit.Size = New System.Drawing.Size(183, 22)
        Me.tsEditMassEdit.Text = "&Mass Edit..."
        Me.tsEditMassEdit.Visible = False
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(180, 6)
        '
        'tscEditCut
        '
        Me.tscEditCut.Image = CType(resources.GetObject("tscEditCut.Image"), System.Drawing.Image)
        Me.tscEditCut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tscEditCut.Name = "tscEditCut"
        Me.tscEditCut.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.tscEditCut.ShowShortcutKeys = False
        Me.tscEditCut.Size = New System.Drawing.Size(183, 22)
        Me.tscEditCut.Text = "Cu&t"
        Me.tscEditCut.Visible = False
        '
        'tscEditCopy
        '
        Me.tscEditCopy.Image = CType(resources.GetObject("tscEditCopy.Image"), System.Drawing.Image)
        Me.tscEditCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tscEditCopy.Name = "tscEditCopy"
        Me.tscEditCopy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.tscEditCopy.ShowShortcutKeys = False
        Me.tscEditCopy.Size = New System.Drawing.Size(183, 22)
        Me.tscEditCopy.Text = "&Copy"
        Me.tscEditCopy.ToolTipText = "Copy the current grid cell selection to the clipboard"
        '
        'tscEditPaste
        '
        Me.tscEditPaste.Image = CType(resources.GetObject("tscEditPaste.Image"), System.Drawing.Image)
        Me.tscEditPaste.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tscEditPaste.Name = "tscEditPaste"
        Me.tscEditPaste.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.tscEditPaste.ShowShortcutKeys = False
        Me.tscEditPaste.Size = New System.Drawing.Size(183, 22)
        Me.tscEditPaste.Text = "&Paste"
        Me.tscEditPaste.ToolTipText = "Paste the text content of the clipboard into the selected cells"
        '
        'tscEditDelete
        '
        Me.tscEditDelete.Image = CType(resources.GetObject("tscEditDelete.Image"), System.Drawing.Image)
        Me.tscEditDelete.Name = "tscEditDelete"
        Me.tscEditDelete.ShortcutKeys = System.Windows.Forms.Keys.Delete
        Me.tscEditDelete.ShowShortcutKeys = False
        Me.tscEditDelete.Size = New System.Drawing.Size(183, 22)
        Me.tscEditDelete.Text = "Delete"
        Me.tscEditDelete.ToolTipText = "Clear the contents of the selected cell(s)"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(180, 6)
        '
        'tscEditFillDown
        '
        Me.tscEditFillDown.Image = CType(resources.GetObject("tscEditFillDown.Image"), System.Drawing.Image)
        Me.tscEditFillDown.Name = "tscEditFillDown"
        Me.tscEditFillDown.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.tscEditFillDown.ShowShortcutKeys = False
        Me.tscEditFillDown.Size = New System.Drawing.Size(183, 22)
        Me.tscEditFillDown.Text = "Fill Down"
        Me.tscEditFillDown.ToolTipText = "Copy the contents of the top row to all cells in a multiple row selection."
        '
        'tscEditFillUp
        '
        Me.tscEditFillUp.Image = CType(resources.GetObject("tscEditFillUp.Image"), System.Drawing.Image)
        Me.tscEditFillUp.Name = "tscEditFillUp"
        Me.tscEditFillUp.Size = New System.Drawing.Size(183, 22)
        Me.tscEditFillUp.Text = "Fill Up"
        Me.tscEditFillUp.ToolTipText = "Copy the contents of the bottom row to all cells in a multiple row selection."
        '
        'tscEditFillRight
        '
        Me.tscEditFillRight.Image = My.Resources.Resources.FillRightHS
        Me.tscEditFillRight.Name = "tscEditFillRight"
        Me.tscEditFillRight.Size = New System.Drawing.Size(183, 22)
        Me.tscEditFillRight.Text = "Fill Right"
        Me.tscEditFillRight.ToolTipText = "Copy the contents of the left column to all cells in a multiple column selection" & _
    "."
        '
        'tscEditFillLeft
        '
        Me.tscEditFillLeft.Image = My.Resources.Resources.FillLeftHS
        Me.tscEditFillLeft.Name = "tscEditFillLeft"
        Me.tscEditFillLeft.Size = New System.Drawing.Size(183, 22)
        Me.tscEditFillLeft.Text = "Fill Left"
        Me.tscEditFillLeft.ToolTipText = "Copy the contents of the right column to all cells in a multiple column selection" & _
    "."
        '
        'NonStandardSeparator
        '
        Me.NonStandardSeparator.Name = "NonStandardSeparator"
        Me.NonStandardSeparator.Size = New System.Drawing.Size(180, 6)
        Me.NonStandardSeparator.Visible = False
        '
        'tscEditSelectAll
        '
        Me.tscEditSelectAll.Name = "tscEditSelectAll"
        Me.tscEditSelectAll.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.tscEditSelectAll.ShowShortcutKeys = False
        Me.tscEditSelectAll.Size = New System.Drawing.Size(183, 22)
        Me.tscEditSelectAll.Text = "Select &All"
        Me.tscEditSelectAll.ToolTipText = "Select all the cells in the active grid"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(180, 6)
        '
        'ContextMenuHost
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "ContextMenuHost"
        Me.StandardContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents StandardContextMenu As System.Windows.Forms.ContextMenuStrip

    Private WithEvents tscFilterSelection As ToolStripMenuItem
    Private WithEvents tscRemoveFilter As ToolStripMenuItem
    Private WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Private WithEvents tscEditAddRow As ToolStripMenuItem
    Private WithEvents tscEditAddMultipleRows As ToolStripMenuItem
    Private WithEvents tscEditDeleteRow As ToolStripMenuItem
    Private WithEvents ToolStripMenuItem2 As ToolStripSeparator
    Private WithEvents tscEditInsert As ToolStripMenuItem
    Private WithEvents tscEditDuplicateRow As ToolStripMenuItem
    Private WithEvents tscEditQuickAdd As ToolStripMenuItem
    Private WithEvents tsEditMassEdit As ToolStripMenuItem
    Private WithEvents ToolStripSeparator1 As ToolStripSeparator
    Private WithEvents tscEditCut As ToolStripMenuItem
    Private WithEvents tscEditCopy As ToolStripMenuItem
    Private WithEvents tscEditPaste As ToolStripMenuItem
    Private WithEvents tscEditDelete As ToolStripMenuItem
    Private WithEvents ToolStripMenuItem3 As ToolStripSeparator
    Private WithEvents tscEditFillDown As ToolStripMenuItem
    Private WithEvents tscEditFillUp As ToolStripMenuItem
    Private WithEvents tscEditFillRight As ToolStripMenuItem
    Private WithEvents tscEditFillLeft As ToolStripMenuItem
    Private WithEvents NonStandardSeparator As ToolStripSeparator
    Private WithEvents tscEditSelectAll As ToolStripMenuItem
    Private WithEvents ToolStripSeparator2 As ToolStripSeparator
End Class
