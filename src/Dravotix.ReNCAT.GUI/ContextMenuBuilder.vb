Partial Class ContextMenuBuilder
    Inherits UserControl

    ''' <summary>
    ''' Set once in the constructor and read by every handler and by Opening. The target must not be
    ''' Nothing, because the constructor reads its NonStandardOperations straight away.
    ''' </summary>
    Private _target As IOperationTarget
    ''' <summary>
    ''' constructor
    ''' </summary>
    ''' <param name="target">Object requesting a context menu</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal target As IOperationTarget)
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Setup the helper object
        _target = target

        ' Add the host specific operations
        AddNonStandardOperations()
    End Sub

    ''' <summary>
    ''' Add passed in methods to the menu strip control
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddNonStandardOperations()
        ' Loop through the operations that may be unique to the target grid
        For Each op As OperationDescriptor In _
            _target.NonStandardOperations
            ' Add this item
            NonStandardSeparator.Visible = True
            ' Extra items go after NonStandardSeparator, which is the last item in the designer
            ' list, so they always appear at the bottom. The separator is shown only when at least
            ' one operation exists. An empty list leaves it hidden. Each lambda captures its own
            ' op, since a VB For Each variable is new on every pass, so every item invokes its own
            ' descriptor. The items get no image.
            StandardContextMenu.Items.Add( _
                op.Name, Nothing, New EventHandler(Sub() op.OperationMethod.Invoke())).ToolTipText = op.ToolTip
        Next
    End Sub

    ''' <summary>
    ''' use this object to create each grid menu
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property TargetContextMenu() As ContextMenuStrip
        Get
            ' Always the same strip instance. The strip was created in this control's components
            ' container, so disposing the builder also disposes the menu. Callers that attach it
            ' to a grid must keep the builder alive for as long as the grid uses the menu.
            Return Me.StandardContextMenu
        End Get
    End Property

    ''' <summary>
    ''' Update context menu content right before showing the menu
    ''' to ensure that features are properly enabled
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnMenuOpening(ByVal sender As Object, _
                              ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles StandardContextMenu.Opening

        ' Get the current state of the target
        Dim state As IOperationTargetState = _target.OperationState

        ' Update dynamic entries
        With state
            ' Captions are rebuilt on every opening so they follow the entity the target currently
            ' reports. For example, EntityName "Task" gives "Add New Task", and EntityNamePlural
            ' "Tasks" gives "Add Multiple Tasks...".
            Me.tscEditAddRow.Text = "Add New " & .EntityName
            Me.tscEditAddMultipleRows.Text = _
                String.Format("Add Multiple {0}...", .EntityNamePlural)
            Me.tscEditDeleteRow.Text = "Delete " & .EntityName
            Me.tscEditDuplicateRow.Text = "Duplicate " & .EntityName
            ' Enabled states are refreshed only here, so between openings the items keep the
            ' values from the last opening. The event is never cancelled, so the menu always
            ' shows, even when every item is disabled.
            Me.tscFilterSelection.Enabled = .CanFilterSelected
            Me.tscRemoveFilter.Enabled = .CanRemoveFilters
            Me.tscEditAddRow.Enabled = .CanAddEntity
            Me.tscEditAddMultipleRows.Enabled = .CanAddMultipleEntities
            Me.tscEditDeleteRow.Enabled = .CanDeleteEntity
            ' Cut is hidden in the designer, so this flag has a visible effect only if the item is
            ' made visible.
            Me.tscEditCut.Enabled = .CanCut
            Me.tscEditCopy.Enabled = .CanCopy
            Me.tscEditPaste.Enabled = .CanPaste
            Me.tscEditInsert.Enabled = .CanPasteAsNew
            Me.tscEditDelete.Enabled = .CanDelete
            Me.tscEditSelectAll.Enabled = .CanSelectAll
            Me.tscEditFillUp.Enabled = .CanFillUp
            Me.tscEditFillDown.Enabled = .CanFillDown
            Me.tscEditFillRight.Enabled = .CanFillRight
            Me.tscEditFillLeft.Enabled = .CanFillLeft
            Me.tscEditDuplicateRow.Enabled = .CanDuplicate
        End With
    End Sub

    ''' <summary>
    ''' Instroduce filter expression based on the current selection
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub tscFilterSelection_Click(ByVal sender As System.Object, _
                                         ByVal e As System.EventArgs) _
            Handles tscFilterSelection.Click
        ' Each click handler forwards to the target without checking the Can* flags again. Whether
        ' an action is allowed rests on the Enabled states set in OnMenuOpening and on the target
        ' itself.
        _target.FilterSelected()
    End Sub

    ''' <summary>
    ''' remove all column filters from the target grid
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub tscRemoveFilter_Click(ByVal sender As System.Object, _
                                      ByVal e As System.EventArgs) _
            Handles tscRemoveFilter.Click
        _target.RemoveFilters()
    End Sub


    ''' <summary>
    ''' add a new row to the target grid
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub tscEditAddRow_Click(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs) _
            Handles tscEditAddRow.Click
        _target.AddEntity()
    End Sub

    ''' <summary>
    ''' prompt user for number of new rows to be created
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub tscEditAddMultipleRows_Click(ByVal sender As System.Object, _
                                             ByVal e As System.EventArgs) _
            Handles tscEditAddMultipleRows.Click
        ' Any prompt for the row count belongs to the target. This handler passes no count.
        _target.AddMultipleEntities()
    End Sub
    ''' <summary>
    ''' Delete the row with the current focus
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub tscEditDeleteRow_Click(ByVal sender As System.Object, _
                                       ByVal e As System.EventArgs) _
            Handles tscEditDeleteRow.Click
        _target.DeleteEntity()
    End Sub

    ''' <summary>
    ''' Insert the copied cells as row(s)
    ''' </summary>
    ''' <remarks>Considerable user warning is required for this</remarks>
    Private Sub tscEditInsert_Click(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs) _
            Handles tscEditInsert.Click
        _target.PasteAsNew()
    End Sub

    ''' <summary>
    ''' replicate all column values for this row
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub tscEditDuplicateRow_Click(ByVal sender As System.Object, _
                                          ByVal e As System.EventArgs) _
            Handles tscEditDuplicateRow.Click
        _target.Duplicate()
    End Sub

    ''' <summary>
    ''' Prompt the user to select one of a finite set of
    ''' a selected user configurable field of an entity
    ''' for assignment to one or more other entities
    ''' </summary>
    ''' <remarks>non-editable fields include primary keys
    ''' or those that are normally auto-populated like 
    ''' calendar dates.</remarks>
    Private Sub tscEditQuickAdd_Click(ByVal sender As System.Object, _
                                      ByVal e As System.EventArgs) _
            Handles tscEditQuickAdd.Click
        Throw New NotImplementedException( _
            "Quick add not part of IOperationTargetInterface")
    End Sub

    ''' <summary>
    ''' Prompt the user with a selected user configurable
    ''' field name of a selected entity and insert this value
    ''' into one or more entities of the same type
    ''' </summary>
    ''' <remarks>non-editable fields include primary keys
    ''' or those that are normally auto-populated like 
    ''' calendar dates.</remarks>
    Private Sub tsEditMassEdit_Click(ByVal sender As System.Object, _
                                     ByVal e As System.EventArgs) _
            Handles tsEditMassEdit.Click
        Throw New NotImplementedException( _
            "Mass Edit not part of IOperationTargetInterface")
    End Sub

    ''' <summary>
    ''' Cut the selected cell(s) to the clipboard
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub tscEditCut_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) _
            Handles tscEditCut.Click
        _target.Cut()
    End Sub

    ''' <summary>
    ''' Copy data in the selected cell(s)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub tscEditCopy_Click(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs) _
            Handles tscEditCopy.Click
        _target.Copy()
    End Sub

    ''' <summary>
    ''' Paste clipboard contents into selected cell(s)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub tscEditPaste_Click(ByVal sender As System.Object, _
                                   ByVal e As System.EventArgs) _
            Handles tscEditPaste.Click
        _target.Paste()
    End Sub

    ''' <summary>
    ''' Clear the contents of the selected cell(s)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub tscEditDelete_Click(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs) _
            Handles tscEditDelete.Click
        _target.Delete()
    End Sub

    ''' <summary>
    ''' Copy the value in the topmost row to all 
    ''' cells in a multiple row selection.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub tscEditFillDown_Click(ByVal sender As System.Object, _
                                      ByVal e As System.EventArgs) _
            Handles tscEditFillDown.Click
        _target.FillDown()
    End Sub

    ''' <summary>
    ''' Copy the value in the bottommost row to all 
    ''' cells in a multiple row selection.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub tscEditFillUp_Click(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs) _
            Handles tscEditFillUp.Click
        _target.FillUp()
    End Sub

    ''' <summary>
    ''' Copy the value in the leftmost column to all
    ''' cells in a multiple column selection(Left to right).
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub tscEditFillRight_Click(ByVal sender As System.Object, _
                                       ByVal e As System.EventArgs) _
            Handles tscEditFillRight.Click
        _target.FillRight()
    End Sub

    ''' <summary>
    ''' Copy the value in the rightmost column to all
    ''' cells in a multiple column selection(Right to left).
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub tscEditFillLeft_Click(ByVal sender As System.Object, _
                                      ByVal e As System.EventArgs) _
            Handles tscEditFillLeft.Click
        _target.FillLeft()
    End Sub

    ''' <summary>
    ''' Select all cell in the current grid
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub tscEditSelectAll_Click(ByVal sender As System.Object, _
                                       ByVal e As System.EventArgs) _
            Handles tscEditSelectAll.Click
        _target.SelectAll()
    End Sub
End Class
