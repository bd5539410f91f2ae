''' <summary>
''' A class initializes from an existing database table; see EntitySet and EntityView for classes that simplify this task
''' <para>
''' A common implementation is to include a boolean active column at the beginning of the table --
''' see the implementation of ScenarioView for an example.
''' </para> 
''' </summary>
''' <remarks></remarks>
Public MustInherit Class AbstractEntityView : Implements IEntityView


#Region "Events provided by the public interface"

    Public Event CellModified As IEntityView.CellModifiedEventHandler Implements IEntityView.CellModified
    Public Event EntityAdded As IEntityView.EntityAddedEventHandler Implements IEntityView.EntityAdded
    Public Event EntityDeleted As IEntityView.EntityDeletedEventHandler Implements IEntityView.EntityDeleted
    Public Event EntityModified As IEntityView.EntityModifiedEventHandler Implements IEntityView.EntityModified
    Public Event VisibleEntitiesChanged As IEntityView.VisibleEntitiesChangedEventHandler Implements IEntityView.VisibleEntitiesChanged
    Public Event StylesChanged As IEntityView.StylesChangedEventHandler Implements IEntityView.StylesChanged

    Public Event ColumnAdded As IEntityView.ColumnAddedEventHandler Implements IEntityView.ColumnAdded
    Public Event ColumnDeleted As IEntityView.ColumnDeletedEventHandler Implements IEntityView.ColumnDeleted
    Public Event ColumnModified As IEntityView.ColumnModifiedEventHandler Implements IEntityView.ColumnModified
    Public Event ColumnAdding(view As AbstractEntityView, e As ColumnAddingEventArgs)

#End Region


#Region "Methods to raise events"

    Protected Sub OnEntityAdded(rkey As Object)
        ' EntityAdded is raised only for a new row that passes every active filter. The
        ' deleted, modified and cell events below are raised unconditionally.
        If Me.PassesAllFilters(rkey) Then RaiseEvent EntityAdded(Me, rkey)
    End Sub

    Protected Sub OnEntityDeleted(rkey As Object)
        RaiseEvent EntityDeleted(Me, rkey)
    End Sub

    Protected Sub OnEntityModified(rkey As Object)
        RaiseEvent EntityModified(Me, rkey)
    End Sub

    Protected Sub OnCellModified(rkey As Object, ckey As Object)
        RaiseEvent CellModified(Me, rkey, ckey)
    End Sub

    Protected Sub OnVisibleEntitiesChanged()
        RaiseEvent VisibleEntitiesChanged(Me)
    End Sub

    Protected Function OnColumnAdding(newColumn As IEntityView.Column, position As Integer) As Integer
        Dim e As New ColumnAddingEventArgs() With {
            .Column = newColumn,
            .Position = position
        }
        ' All handlers share one args object, so the last handler to write Position wins. With
        ' no handlers, the proposed position comes back unchanged.
        RaiseEvent ColumnAdding(Me, e)
        Return e.Position
    End Function
    Protected Sub OnColumnAdded(newColumn As IEntityView.Column, position As Integer)
        RaiseEvent ColumnAdded(Me, newColumn, position)
    End Sub

    Protected Sub OnColumnDeleted(ckey As Object)
        RaiseEvent ColumnDeleted(Me, ckey)
    End Sub

    Protected Sub OnColumnModified(ckey As Object)
        RaiseEvent ColumnModified(Me, ckey)
    End Sub

#End Region


#Region "Other options for data consumer"

    ''' <summary>
    ''' The name of this view (if it has one) or a default value if there's no more specific option
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Caption As String Implements IEntityView.Caption

    Public Property EntityName As String = "Row" Implements IEntityView.EntityName
    Private _EntityNamePlural As String = Nothing
    Public Property EntityNamePlural As String Implements IEntityView.EntityNamePlural
        Get
            If _EntityNamePlural Is Nothing Then
                ' EndsWith is case-sensitive and ordered: "Process" becomes "Processes",
                ' "Facility" becomes "Facilities", and "Row" becomes "Rows". Setting
                ' EntityNamePlural back to Nothing restores this derived form.
                If EntityName.EndsWith("s") Then
                    Return EntityName & "es"
                ElseIf EntityName.EndsWith("y") Then
                    Return EntityName.Remove(EntityName.Length - 1) & "ies"
                Else
                    Return EntityName & "s"
                End If
            Else
                Return _EntityNamePlural
            End If
        End Get
        Set(value As String)
            _EntityNamePlural = value
        End Set
    End Property

    ''' <summary>
    ''' When true, final column's width is padded to fill available grid space.
    ''' </summary>
    Public Property ExtendFinalColumn As Boolean = True Implements IEntityView.ExtendFinalColumn


    Public Property FixedColumnCount As Integer Implements IEntityView.FixedColumnCount

#End Region

#Region "Methods/Properties related to whether data can be changed by the user"

    ''' <summary>
    ''' For use by consumers that want to control this property dynamically based on state.
    ''' <para>If false, user changes to this view are never allowed</para>
    ''' <para>If true, changes may be allowed, subject to the checking of results/LockedForEdit/Read-only AccessLevel and other categories of run-time errors (see IEntityView.VerifyEditingAllowed)</para>
    ''' </summary>
    Public Property CanEditWithResults As Boolean = False

    ''' <summary>
    ''' NotDeletable refuses with a message. Deleteable allows deletion without a prompt.
    ''' DeleteWithDependencies asks for confirmation when CalculateDependencyCount is above
    ''' zero.
    ''' </summary>
    Public Enum RowDeletabilityType
        NotDeletable
        Deleteable
        DeleteWithDependencies
    End Enum

    ''' <summary>
    ''' An enumerated property capturing the deletability rule for entities in this view
    ''' </summary>
    Public Property DeleteabilityType As RowDeletabilityType = RowDeletabilityType.Deleteable

    ''' <summary>
    ''' Should be overridden by subclasses if entities can be reordered within the table. 
    ''' This plays into decisions whether a "move" operation can be attempted.
    ''' </summary>
    Public Property CanChangeEntityOrder As Boolean = False Implements IEntityView.CanChangeEntityOrder

    ''' <summary>
    ''' Controls whether entities may be added or removed to this view
    ''' </summary>
    Public Property CanAddRemoveEntities As Boolean = True

    Private ReadOnly Property IEntityView_CanAddRemoveEntities As Boolean Implements IEntityView.CanAddRemoveEntities
        Get
            ' Adding and removing is refused while any filter's required value is Nothing,
            ' even when CanAddRemoveEntities is True. With no filters, All returns True and
            ' only CanAddRemoveEntities decides.
            Return CanAddRemoveEntities AndAlso _activeFilters.Values.All(Function(value) value IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' For use by consumers that want to control this property dynamically based on state.
    ''' </summary>
    Public Property CanModifyEntities As Boolean = True Implements IEntityView.CanModifyEntities

    ''' <summary>
    ''' EntityView calls this method to determine whether a cell requires specialized editing.
    ''' Currently only the MultichoiceAssignmentView uses this functionality, but it should be 
    ''' generally available to all derived classes (with a much simpler implementation for entity views 
    ''' without multichoice columns).
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CellEditNeedsApprovalFunc As Func(Of Object, Object, Boolean) = Function(rkey, ckey) False

    ''' <summary>
    ''' By default every proposed cell value is accepted. Replacing this func, or overriding
    ''' BeforeAcceptEdit, lets a view reject edits.
    ''' </summary>
    Public Property CellEditApprovalFunc As Func(Of Object, Object, Object, Boolean) = Function(rkey, ckey, val) True
    Protected Overridable Function EditRequiresApproval(rkey As Object, ckey As Object) As Boolean
        Return Me.CellEditNeedsApprovalFunc(rkey, ckey)
    End Function
    ''' <summary>
    ''' The interface members are private and forward to overridable methods, so subclasses
    ''' override these rather than the interface members.
    ''' </summary>
    Private Function IEntityView_EditRequiresApproval(rkey As Object, ckey As Object) As Boolean Implements IEntityView.EditRequiresApproval
        Return EditRequiresApproval(rkey, ckey)
    End Function

    ''' <summary>
    ''' EntityView calls this method to verify that the disposition proposed for this attribute value is acceptable and should
    ''' be transferred to the underlying relational table.
    ''' </summary>
    ''' <param name="rkey"></param>
    ''' <param name="ckey"></param>
    ''' <param name="newValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function BeforeAcceptEdit(rkey As Object, ckey As Object, newValue As Object) As Boolean
        Return Me.CellEditApprovalFunc(rkey, ckey, newValue)
    End Function
    Private Function IEntityView_BeforeAcceptEdit(rkey As Object, ckey As Object, newValue As Object) As Boolean Implements IEntityView.BeforeAcceptEdit
        Return BeforeAcceptEdit(rkey, ckey, newValue)
    End Function

#End Region

#Region "Methods and properties dealing with sorting"

    Private _sorter As IComparer

    ''' <summary>
    ''' The view may get a comparer triggered by a column click on the grid control. 
    ''' It is up to the comparer to determine whether the column should sort in descending order. 
    ''' This will be accomplished by comparing one of the objects against the "null" object.
    ''' </summary>
    Public Property SortingComparer As IComparer Implements IEntityView.SortingComparer
        Get
            ' A default sorter is built on first read and then kept. If CreateDefaultSorter
            ' returns Nothing, it is called again on every read. Setting the property to
            ' Nothing brings back the default on the next read.
            If _sorter Is Nothing Then
                _sorter = CreateDefaultSorter()
            End If
            Return _sorter
        End Get
        Set(value As IComparer)
            _sorter = value
        End Set
    End Property

    ''' <summary>
    ''' Subclasses must return null for any column that they don't support sorting on.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' Implementers may choose to sort entities by comparing any combination of ckeys they choose.
    ''' <para>
    ''' Implementers should compare against Nothing for all unsorted columns, to support the ability 
    ''' to sort the column in a descending fashion.
    ''' </para> 
    ''' </remarks>
    Protected Overridable Function CreateDefaultSorter() As IComparer
        Return Nothing
    End Function

#End Region


#Region "Methods and properties that dictate what Entities to display"

    Private _activeFilters As New Dictionary(Of Object, Object)

    ''' <summary>
    ''' Subclasses should override this to verify that all non-Bit columns are populated
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function BeforeAddEntities() As Boolean Implements IEntityView.BeforeAddEntities
        ' Adding checks only editing permission here. CanAddRemoveEntities is checked
        ' separately through the interface property.
        Return VerifyEditingAllowed()
    End Function

    ''' <summary>
    ''' Subclasses should override this to verify that no other rows depend on the selected entities
    ''' </summary>
    ''' <param name="rkeys"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function BeforeDeleteEntities(rkeys As IEnumerable(Of Object)) As Boolean Implements IEntityView.BeforeDeleteEntities
        ' The editing check runs first, so a results warning or refusal comes before any
        ' deletability message or dependency count.
        If Not VerifyEditingAllowed() Then
            Return False
        Else
            If Me.DeleteabilityType = RowDeletabilityType.NotDeletable Then
                MessageBox.Show("Items in this view cannot be deleted")
                Return False
            ElseIf Me.DeleteabilityType = RowDeletabilityType.DeleteWithDependencies Then
                Dim numDependencies As Integer = CalculateDependencyCount(rkeys)
                ' The dialog is skipped when the count is zero or negative. Any answer other
                ' than No counts as consent.
                Return numDependencies <= 0 OrElse
                                 MessageBox.Show(String.Format(Message.ConfirmDeleteDependentData, numDependencies),
                             "Confirm Deletion",
                             MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.No
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Can be used by subclasses to restrict the names of entities that are exposed through this entity view.
    ''' <para>When the "final" name filter is defined, call NotifyNameFilterChanged to cause the view to be updated</para>
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ValueEqualsFilters As IReadOnlyDictionary(Of Object, Object)
        Get
            ' This is the live dictionary rather than a snapshot, so later filter changes show
            ' through it.
            Return _activeFilters
        End Get
    End Property

    ''' <summary>
    ''' Subclasses overriding this method should first call it then reset the values displayed in their EntityView
    ''' </summary>
    ''' <param name="ckey"></param>
    ''' <param name="requiredValue"></param>
    ''' <remarks></remarks>
    Public Overridable Sub SetValueEqualsFilter(ckey As Object, requiredValue As Object) Implements IEntityView.SetValueEqualsFilter
        ' This overwrites any existing filter on the same column. VisibleEntitiesChanged is
        ' raised even when the value is unchanged.
        _activeFilters(ckey) = requiredValue
        RaiseEvent VisibleEntitiesChanged(Me)
    End Sub

    ''' <summary>
    ''' If a filter exists for this column, remove it and raise VisibleEntitiesChanged
    ''' </summary>
    ''' <param name="ckey"></param>
    ''' <remarks></remarks>
    Public Sub ClearColumnFilter(ckey As Object) Implements IEntityView.ClearColumnFilter
        ' No event is raised when the column had no filter.
        If _activeFilters.ContainsKey(ckey) Then
            _activeFilters.Remove(ckey)
            RaiseEvent VisibleEntitiesChanged(Me)
        End If
    End Sub

    ''' <summary>
    ''' Returns false if the specified row does not pass all active filter conditions. 
    ''' </summary>
    ''' <param name="rkey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function PassesAllFilters(rkey As Object) As Boolean
        For Each ckey In _activeFilters.Keys
            ' A row is hidden as soon as any one filter fails. With no filters, every row
            ' passes.
            If Not ValuePassesColumnFilter(ckey, GetCellValue(rkey, ckey)) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' If value equals filter is specified, the entity is automatically assigned the required value.
    ''' <para> This method may be helpful to the application when an entity is added, to ensure that it satisfies 
    ''' all column filter conditions.</para>
    ''' </summary>
    ''' <param name="rkey"></param>
    ''' <remarks></remarks>
    Protected Sub ApplyFilterValuesToEntity(rkey As Object)
        For Each kvp In _activeFilters
            ' Each filter's required value is written through SetCellValue so the new row
            ' passes PassesAllFilters. The Boolean result of each write is ignored.
            SetCellValue(rkey, kvp.Key, kvp.Value)
        Next
    End Sub

    Public Function IsColumnFiltered(ckey As Object) As Boolean
        Return _activeFilters.ContainsKey(ckey)
    End Function

    ''' <summary>
    ''' Returns false if the value fails to satisfy the filter on the specified column
    ''' </summary>
    ''' <param name="ckey"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function ValuePassesColumnFilter(ckey As Object, value As Object) As Boolean
        Dim requiredValue As Object = Nothing
        If _activeFilters.TryGetValue(ckey, requiredValue) Then
            ' Object.Equals on boxed values also compares their types, so a boxed Integer 1
            ' does not match a boxed Long 1. A required value of Nothing matches only cells
            ' whose value is Nothing.
            Return Object.Equals(value, requiredValue)
        End If
        Return True
    End Function

#End Region


#Region "Methods and properties that control column definitions"

    Private _columnDefs As IList(Of IEntityView.Column)
    Public Overridable ReadOnly Property Columns As IReadOnlyList(Of IEntityView.Column) Implements IEntityView.Columns
        Get
            Return _columnDefs
        End Get
    End Property

    Public Function GetColumn(ckey As Object) As IEntityView.Column Implements IEntityView.GetColumn
        Return Columns.FirstOrDefault(Function(def) Object.Equals(def.Key, ckey))
    End Function

    ''' <summary>
    ''' Concrete classes must call this to initialize the data model, including defining the Columns 
    ''' that are displayed/edited in the EntityView.
    ''' </summary>
    ''' <param name="initialColumns"></param>
    ''' <remarks></remarks>
    Public Sub New(initialColumns As IEnumerable(Of IEntityView.Column))
        ' The initial columns are copied into a new list. Later column changes go through this
        ' list, not the caller's sequence.
        _columnDefs = New List(Of IEntityView.Column)(initialColumns)
    End Sub

    Public Class ColumnAddingEventArgs : Inherits EventArgs
        Public Column As IEntityView.Column
        Public Position As Integer
    End Class

    Public Sub AddColumnDef(col As IEntityView.Column)
        InsertColumnDef(col, Nothing)
    End Sub

    Public Sub InsertColumnDef(newCol As IEntityView.Column, insertBeforeCol As IEntityView.Column)
        ' insertBeforeCol must be in the list. Otherwise IndexOf gives -1, and Insert throws
        ' unless a ColumnAdding handler replaces the position with one in the range 0 to
        ' Count.
        Dim index = If(insertBeforeCol Is Nothing, _columnDefs.Count, _columnDefs.IndexOf(insertBeforeCol))
        ' The position returned by the handlers is used both for the insert and for the
        ' ColumnAdded event, so they always agree.
        index = OnColumnAdding(newCol, index)
        _columnDefs.Insert(index, newCol)
        OnColumnAdded(newCol, index)
    End Sub

    Public Sub RemoveColumnDef(colDef As IEntityView.Column)
        ' ColumnDeleted is raised even when colDef was not in the list and Remove did nothing.
        _columnDefs.Remove(colDef)
        OnColumnDeleted(colDef.Key)
    End Sub

#End Region


#Region "Methods to marshal CRUD operations to not only modify data but also raise/cascade entity-level events"

    Protected _nonStandardOps As New List(Of OperationDescriptor)

    Public ReadOnly Property NonStandardOperations As IEnumerable(Of OperationDescriptor) Implements IEntityView.NonStandardOperations
        Get
            Return _nonStandardOps
        End Get
    End Property

    Public Sub AddNonStandardOperation(name As String, tooltip As String, method As OperationDescriptor.OperationDelegate)
        ' Names are not checked for duplicates. Operations appear in the order they were
        ' added.
        _nonStandardOps.Add(New OperationDescriptor With {
            .Name = name,
            .ToolTip = tooltip,
            .OperationMethod = method
        })
    End Sub

    Public MustOverride Sub BeginModificationSet() Implements IEntityView.BeginModificationSet
    Public MustOverride Sub EndModificationSet() Implements IEntityView.EndModificationSet

    Protected Overridable Function CalculateDependencyCount(rkeys As IEnumerable(Of Object)) As Integer
        ' The default of zero means DeleteWithDependencies never prompts unless a subclass
        ' counts dependencies.
        Return 0
    End Function

    ''' <summary>
    ''' Modifying an entity uses the same permission check as adding one.
    ''' </summary>
    Private Function BeforeModifyEntity() As Boolean Implements IEntityView.BeforeModifyEntity
        Return VerifyEditingAllowed()
    End Function

    ''' <summary>
    ''' Return true if the operation is allowed (and which generally follows the call to this method)
    ''' Return false if the run control or results class has initiated an error modal.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function VerifyEditingAllowed() As Boolean
        ' AndAlso binds tighter than OrElse, so this reads: Not CanModifyEntities OrElse (Not
        ' CanEditWithResults AndAlso ResultsExist AndAlso Not WarnNoEditWithResults()). The
        ' warning is shown only when results exist and CanEditWithResults is False. If the
        ' warning returns True, the edit goes ahead. When CanModifyEntities is False, the edit
        ' is refused without any message.
        If Not Me.CanModifyEntities OrElse
        Not Me.CanEditWithResults AndAlso ApplicationState.ResultsExist AndAlso
            Not UI.Utilities.WarnNoEditWithResults() Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Subclasses for entities with cell entities (e.g. MultichoiceAssignments) should override this method
    ''' </summary>
    ''' <param name="rkeys"></param>
    ''' <remarks></remarks>
    Public Overridable Sub DeleteCellEntities(rkeys As IReadOnlyCollection(Of Object), ckeys As IReadOnlyCollection(Of Object)) Implements IEntityView.DeleteCellEntities
    End Sub


    Public MustOverride Function AddNewEntity() As Object Implements IEntityView.AddNewEntity
    Public MustOverride Sub DeleteEntity(rkey As Object) Implements IEntityView.DeleteEntity
    Public MustOverride Function SetCellValue(r As Object, c As Object, value As Object) As Boolean Implements IEntityView.SetCellValue

#End Region


#Region "Local styling"


    ''' <summary>
    ''' Methods and properties related to the local and global styles that dictate the appearance of attributes and entities
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property StyleProvider As IStyleProvider Implements IEntityView.StyleProvider

    Public Sub NotifyStyleUpdate()
        OnStyleUpdate()
    End Sub

    Protected Overridable Sub OnStyleUpdate()
        ' An override that does not call the base method suppresses StylesChanged.
        RaiseEvent StylesChanged(Me)
    End Sub

#End Region


    Public MustOverride ReadOnly Property RowKeys As IEnumerable(Of Object) Implements IEntityView.RowKeys
    Public MustOverride Function GetCellValue(rkey As Object, ckey As Object) As Object Implements IEntityView.GetCellValue

End Class
