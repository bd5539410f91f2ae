Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Windows.Forms.Control

''' <summary>
''' A FlexGrid used as a tree menu. Each row is either a header or a screen link, and hidden columns
''' carry each screen's factory and its open form.
''' </summary>
Public Class NavigationMenu
    Inherits C1.Win.C1FlexGrid.C1FlexGrid
    Implements ITreeMenu

    ''' <summary>
    ''' Columns to be displayed for the navigation menu on the form.
    ''' </summary>
    Private Enum NavColumn
        ''' <summary>
        ''' The enum values are column indices. Cols.Count is set to the last value + 1, so new
        ''' columns must be added at the end.
        ''' </summary>
        Name
        ItemType
        FormFactory
        FormObject
        AlternateFormFactory
        AlternateScreenMenuText
    End Enum

    ''' <summary>
    ''' Types of item to be displayed on the menu.
    ''' </summary>
    Private Enum MenuItemType
        ''' <summary>
        ''' Only FactoryBuiltForm rows raise SelectedScreenChanged; headers never do.
        ''' </summary>
        Header
        FactoryBuiltForm
    End Enum

    ''' <summary>
    ''' EventArgs object for events raised on the NavigationMenu object.
    ''' </summary>
    Public Class MenuItemEventArgs
        Inherits EventArgs

        Private _screenID As Integer
        Private _form As UIForm

        ''' <summary>
        ''' The form may be Nothing, in which case HasForm is False.
        ''' </summary>
        Public Sub New(screenID As Integer, form As UIForm)
            _screenID = screenID
            _form = form
        End Sub

        ''' <summary>
        ''' If this has True it means the menu item has a form already
        ''' associated with it.  If it is False then the the event handler must call
        ''' one of the method's that creates a form.
        ''' </summary>
        Public ReadOnly Property HasForm As Boolean
            Get
                Return (_form IsNot Nothing)
            End Get
        End Property

        ''' <summary>
        ''' The item identifier for the menu item.
        ''' </summary>
        Public ReadOnly Property ScreenIdentifier As Integer
            Get
                Return _screenID
            End Get
        End Property

        ''' <summary>
        ''' If this is not Nothing then it is the form associated with
        ''' the menu item.
        ''' </summary>
        Public ReadOnly Property UIForm As Form
            Get
                Return _form
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Used to notify that the selected screen has changed in the
    ''' navigation menu.  In some cases it will be a double-click that
    ''' triggers this and in other cases it will be the change in 
    ''' selection of the selected cell.  If we trigger on selection change
    ''' then the form is automatically loaded when the row is selected,
    ''' but the document does not appear to change to the loaded 
    ''' screen when selected.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Event SelectedScreenChanged(sender As NavigationMenu, e As MenuItemEventArgs)

    ''' <summary>
    ''' This is the reverse of the FormObject column. GetOrCreateForm, OnScreenClosed,
    ''' GetExistingForm and CloseAllScreens each keep the two in step.
    ''' </summary>
    Private _formToRowMap As New Dictionary(Of UIForm, Integer)


    ''' <summary>
    ''' Suppress the default C1FlexGrid behaviour of automatically
    ''' adding rows and columns. Set up GroupRow properties missing
    ''' from the designer.
    ''' </summary>
    Public Overrides Sub EndInit()
        MyBase.EndInit()
        With Cols
            ' This gives six columns, indices 0 to 5, matching NavColumn.
            .Count = NavColumn.AlternateScreenMenuText + 1
            .Item(NavColumn.Name).Visible = True
            .Item(NavColumn.ItemType).Visible = False
            .Item(NavColumn.FormFactory).Visible = False
            .Item(NavColumn.FormObject).Visible = False
            .Item(NavColumn.AlternateFormFactory).Visible = False
            .Item(NavColumn.AlternateScreenMenuText).Visible = False
        End With

        ' Row 0 is a hidden placeholder, so menu rows start at 1. That is why the row checks
        ' elsewhere use >= 1 or > 0.
        Rows.Count = 1
        Rows.Item(0).Visible = False
        ' With nothing selected, the first click on any row counts as a selection change.
        Me.Row = -1

        Tree.Column = NavColumn.Name
        Cols(NavColumn.Name).Width = 20

    End Sub

    ''' <summary>
    ''' adds a header to the flexGrid
    ''' </summary>
    ''' <param name="level">   0). Groups
    '''                        1). Outer elements needed when groups present
    '''                        2). Unused*
    ''' </param>
    ''' <param name="displayText"></param>
    ''' <remarks> 
    ''' </remarks>
    Public Sub AddHeader(level As Integer, displayText As String) Implements ITreeMenu.AddHeader

        Dim row As C1.Win.C1FlexGrid.Row
        ' A negative level adds a plain row that is not part of the tree.
        If (level >= 0) Then
            row = Rows.AddNode(level).Row
        Else
            row = Rows.Add()
        End If
        row.Item(NavColumn.Name) = displayText
        row.Item(NavColumn.ItemType) = MenuItemType.Header
        ' Only level 0 headers get the 18 pixel height. Level 2 and deeper headers keep the
        ' default style.
        If (level = 0) Then
            ' This is the screen-level items.
            row.Style = Styles.Item("NavGroup")
            ' Set height of group node
            row.Height = 18
            row.Style = Styles.Item(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal0)

        ElseIf (level = 1) Then
            ' This is a static label-only heading for other menu items.
            row.Style = Styles.Item(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal1)
        End If

        row = Nothing

    End Sub

    ''' <summary>
    ''' Adds a link to a screen to the menu so the user can click on it to reach
    ''' the target form.
    ''' </summary>
    ''' <param name="displayText">Menu item text.</param>
    ''' <param name="factory_method">pointer to a function that returns
    '''   an instance of the form when called.</param>
    ''' <param name="level">
    ''' 0) Always use 
    ''' 1) First-level screens (nested under group)
    ''' 2) Second-level screens (nested under screen name)
    ''' </param>
    Public Sub AddScreen(level As Integer, displayText As String, factory_method As Func(Of UIForm)) Implements ITreeMenu.AddScreen

        ' With no alternate view, both alternate columns hold Nothing.
        AddScreen(level, displayText, factory_method, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Adds a link to a screen to the menu so the user can click on it to reach
    ''' the target form.  This version may contain an alternate view for the
    ''' start screen that has already been created in less important menu positions.
    ''' </summary>
    ''' <param name="displayText">Menu item text.</param>
    ''' <param name="factory_method">pointer to a function that returns
    '''   an instance of the form when called.</param>
    ''' <param name="level">
    ''' 0) Always use 
    ''' 1) First-level screens (nested under group)
    ''' 2) Second-level screens (nested under screen name)
    ''' </param>
    ''' <param name="alt_view_factory">The method to call when the view alternative
    ''' detail form is required for a parent form.  The return type is the detail
    ''' form.</param>
    ''' <param name="alt_view_menu_text">The text title for the details screen or null
    ''' if the screen does not have an alternate view.</param>
    Public Sub AddScreen(level As Integer, displayText As String, factory_method As Func(Of UIForm),
                         alt_view_factory As Func(Of UIForm), alt_view_menu_text As String) Implements ITreeMenu.AddScreen


        ' The new row index equals the current count, so the screen is always appended after
        ' everything added before it.
        Dim row As Integer = Rows.Count
        If (level >= 0) Then
            Rows.InsertNode(row, level)
        Else
            Rows.Add()
        End If
        Item(row, NavColumn.Name) = displayText
        Item(row, NavColumn.ItemType) = MenuItemType.FactoryBuiltForm
        Item(row, NavColumn.FormFactory) = factory_method
        Item(row, NavColumn.AlternateFormFactory) = alt_view_factory
        Item(row, NavColumn.AlternateScreenMenuText) = alt_view_menu_text

        If (level = 0) Then
            ' This is the screen-level items.
            Rows.Item(row).Style = Styles.Item("NavGroup")
            ' Set height of group node
            Rows.Item(row).Height = 18
            Rows.Item(row).Style = Styles.Item(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal0)
        ElseIf (level = 1 And factory_method Is Nothing) Then
            ' This is a static label-only heading for other menu items.
            Rows.Item(row).Style = Styles.Item(C1.Win.C1FlexGrid.CellStyleEnum.Subtotal1)
        End If
    End Sub

    ''' <summary>
    ''' Close all screens added to the menu the developer gets a error
    ''' if the user attempts to close an application with screens open.
    ''' This could happen if the developer attempts to close the ReNCAT
    ''' application from within the .NET IDE as it does not close any 
    ''' open ReNCAT screens as would happen if the user attempted to close
    ''' the application older using the ReNCAT program directly.
    ''' </summary>
    Public Sub CloseAllScreens()

        ' Close raises FormClosing, which removes the form from the map in OnScreenClosed.
        ' Iterating over a copy avoids changing the dictionary while it is being enumerated.
        For Each item As UIForm In _formToRowMap.Keys.ToList()
            item.Close()
        Next
        ' Clear leaves the map empty even for forms that stayed open after Close.
        _formToRowMap.Clear()

    End Sub

    ''' <summary>
    ''' Handles the closing of a screen.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub OnScreenClosed(sender As UIForm, e As FormClosingEventArgs)
        ' Determine which screen this is so we can clean up the map
        If (Not e.Cancel AndAlso _formToRowMap.ContainsKey(sender)) Then
            ' Get the menu item ID
            Dim row As Integer = _formToRowMap.Item(sender)
            ' Set the form to the row form in the menu
            Me.Item(row, NavColumn.FormObject) = Nothing
            ' Remove the user form from the row map
            _formToRowMap.Remove(sender)
        End If
    End Sub


    ''' <summary>
    ''' When a different screen is selected, unload the current screen and display
    ''' the new one.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' Select changes rows in the control when the user moves the mouse up to select.
    ''' This rule can be inconvenient because when the mouse goes down the user
    ''' may intend to drag the control and not select -- so when selection visibly changes
    ''' on the mouse down, it appears that the control is conflicted about what the user
    ''' wants to do.  Moving the selection change to occur on mouse up preserves the window
    ''' system convention of implementing a sort of undo; press the mouse button down and
    ''' start to do something (drag), change your mind (drag back to orig. spot), then release
    ''' the mouse button without doing the action that was started.
    ''' </remarks>
    Private Sub OnSelectionChanged(sender As Object, e As C1.Win.C1FlexGrid.RangeEventArgs) Handles MyBase.AfterSelChange

        ' Ignore events generated in the flex menu that we are
        ' cancelling (this happens when the tree view handler vetoes
        ' an attempt to change to an uncleared dialog)
        If Not e.Cancel Then

            ' Only the top row of the new range matters; a multi-row selection is treated as its
            ' first row.
            Dim row As Integer = e.NewRange.TopRow
            ' Trigger page change handling
            If (row <> e.OldRange.TopRow) Then
                ' This skips the hidden row 0 and any index past the end.
                If (row >= 1 AndAlso row < Rows.Count) Then
                    If (Me.Item(row, NavColumn.ItemType) = MenuItemType.FactoryBuiltForm) Then
                        ' FormObject may be Nothing here, and the handler then has to create the
                        ' form.
                        RaiseEvent SelectedScreenChanged(Me, New MenuItemEventArgs(row, Me.Item(row, NavColumn.FormObject)))
                    End If
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' When the user double-clicks on a form item, load the form.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' The selection change event does not really give us everything that we need
    ''' to make the double-click work on all selectable rows at all times under odd
    ''' state situations.  So we listen to the double-click to make sure the form
    ''' is loaded.
    ''' </remarks>
    Private Sub Grid_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDoubleClick
        ' Trigger page change handling
        Dim row As Integer = Me.MouseRow
        ' MouseRow is -1 outside the rows and 0 on the hidden row, and both are ignored.
        If (row > 0) Then
            If (Me.Item(row, NavColumn.ItemType) = MenuItemType.FactoryBuiltForm) Then
                RaiseEvent SelectedScreenChanged(Me, New MenuItemEventArgs(row, Me.Item(row, NavColumn.FormObject)))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Do our custom draw of the navigation menu.
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnOwnerDrawCell(e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs)
        ' Cells with no area are skipped, so no zero-size gradient brush is created.
        If e.Bounds.Height = 0 Or e.Bounds.Width = 0 Then Return

        ' Top-level groups get a toolbar-style vertical gradient. Content and border are drawn
        ' over it, but not the background.
        If (Me.Rows(e.Row).IsNode AndAlso Me.Rows(e.Row).Node.Level = 0) Then

            Dim gradientBrush As Brush
            gradientBrush = New LinearGradientBrush(e.Bounds, ProfessionalColors.ToolStripGradientBegin,
                    ProfessionalColors.ToolStripGradientEnd, LinearGradientMode.Vertical)
            e.Graphics.FillRectangle(gradientBrush, e.Bounds)
            e.DrawCell(C1.Win.C1FlexGrid.DrawCellFlags.Content Or C1.Win.C1FlexGrid.DrawCellFlags.Border)
            ' The brush is created for each cell and released right after it is drawn.
            gradientBrush.Dispose()
        Else
            e.DrawCell(C1.Win.C1FlexGrid.DrawCellFlags.All)
        End If

        MyBase.OnOwnerDrawCell(e)
    End Sub


    ''' <summary>
    ''' A right-click moves the selection to the row under the mouse before the grid handles the
    ''' click.
    ''' </summary>
    Private Sub NavigationMenu_BeforeMouseDown(sender As Object, e As C1.Win.C1FlexGrid.BeforeMouseDownEventArgs) Handles MyBase.BeforeMouseDown
        If e.Button = MouseButtons.Right Then
            SelectMouseCell()
            Dim nRow As Integer = Me.Row

            Dim bValidInputItem As Boolean = (nRow >= 0) And (nRow < Rows.Count)
        End If
    End Sub


    ''' <summary>
    ''' Returns an existing form or Nothing if there is no form 
    ''' for a given screen.
    ''' </summary>
    ''' <param name="formIndex"></param>
    ''' <returns></returns>
    Public Function GetExistingForm(formIndex As Integer) As UIForm

        ' Build form if not already done
        Dim ctrl As UIForm = Me.Item(formIndex, NavColumn.FormObject)
        If ctrl IsNot Nothing Then
            If ctrl.IsDisposed Then
                ' If the form is disposed then it is closed.
                ' In this situation we want to treat this referenced
                ' window as if it were closed and ready to be
                ' replaced.
                Me.Item(formIndex, NavColumn.FormObject) = Nothing
                If _formToRowMap.ContainsKey(ctrl) Then
                    _formToRowMap.Remove(ctrl)
                End If
                ctrl = Nothing
            End If
        End If
        Return ctrl

    End Function

    ''' <summary>
    ''' Get existing form or create a new form if there is not
    ''' an existing form.
    ''' </summary>
    ''' <param name="formIndex"></param>
    ''' <returns></returns>
    Public Function GetOrCreateForm(formIndex As Integer) As UIForm
        ' Build form if not already done
        Dim existingForm As UIForm = Me.Item(formIndex, NavColumn.FormObject)
        If existingForm Is Nothing OrElse existingForm.IsDisposed Then
            ' formIndex must be a screen row. The factory is called only when the row has no live
            ' form.
            existingForm = DirectCast(Me.Item(formIndex, NavColumn.FormFactory), Func(Of UIForm))()
            Me.Item(formIndex, NavColumn.FormObject) = existingForm
            ' If the factory returns Nothing, the row stays empty and no map entry or handler is
            ' added.
            If existingForm IsNot Nothing Then
                _formToRowMap(existingForm) = formIndex
                ' This is reached only for a newly created form, so each form gets one FormClosing
                ' handler.
                AddHandler existingForm.FormClosing, AddressOf OnScreenClosed
            End If
        End If

        Return existingForm
    End Function


    ''' <summary>
    ''' Make the menu table item selected when a certain form is shown.
    ''' This method will show the item in the the grid and if true then
    ''' change the row selection of the grid to the row.
    ''' </summary>
    ''' <param name="form">The form that will be selected.</param>
    Public Function SelectMenuItemOfForm(form As UIForm) As Boolean

        ' Only forms created through GetOrCreateForm are in the map. Any other form returns False
        ' and leaves the selection unchanged.
        If (_formToRowMap.ContainsKey(form)) Then
            Dim index As Integer = _formToRowMap.Item(form)
            ' Parent nodes are expanded first, because a row inside a collapsed node cannot be
            ' shown or selected.
            MakeRowVisible(index)
            ' Select the form and force a selection change event to be 
            ' generated.
            Me.Select(index, NavColumn.Name, True)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' For the given row try to ensure that the row is visible on the
    ''' The display expands rows normally to show children of the parent
    ''' so we have to expand the group as well. The given row corresponds
    ''' to a screen menu item.  The group parent can be assumed to be the
    ''' previous group encountered from the given row.  So  the search for 
    ''' the group starts from the bottom of the list and moves up until
    ''' the parent is found.
    ''' </summary>
    ''' <param name="rowIndex"></param>
    Private Sub MakeRowVisible(rowIndex As Integer)

        ' Make parent visible so the it can be selected.
        Dim level As Integer = If(Rows(rowIndex).IsNode, Rows(rowIndex).Node.Level, 0)
        If (level > 0) Then
            ' The loop walks upward and stops at row 1, never reaching the hidden row 0. Each time
            ' it finds an earlier node one level above the current level, it expands that node and
            ' moves one level up.
            For index As Integer = rowIndex - 1 To 1 Step -1
                If (Rows(index).IsNode) Then
                    If (Rows(index).Node.Level = level - 1) Then
                        ' Found the next level up so this should be visible after the expanded
                        Rows(index).Node.EnsureVisible()
                        Rows(index).Node.Expanded = True
                        level -= 1
                        If (level <= 0) Then
                            Exit For
                        End If
                    End If
                End If
            Next
        End If

        ' Ensure the row is visible
        ShowCell(rowIndex, 1)

    End Sub

    ''' <summary>
    ''' Focus is taken first so the grid receives the selection. A cell that is already selected is
    ''' left alone so an existing range is kept, and row 0 is excluded.
    ''' </summary>
    Private Sub SelectMouseCell()
        Focus()
        Dim nRow As Integer = Me.MouseRow
        Dim nCol As Integer = Me.MouseCol
        If nRow >= 1 Then
            If (Not IsCellSelected(nRow, nCol)) Then
                Me.Row = nRow
                Me.Col = nCol
            End If
        End If


    End Sub

End Class
