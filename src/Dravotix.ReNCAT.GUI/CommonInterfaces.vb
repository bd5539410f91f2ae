Option Explicit On

Imports DBEngine
Imports ReNCAT

''' <summary>
''' A simple interface to communicate to the DockableTree control, so that it 
''' has access to the main menu action functions, without needing access to the parent.
''' </summary>
Public Interface IOperationTarget
  ''' <summary>
  ''' Tells the dock tree menu which items to enable or disable
  ''' based on the state of the active form
  ''' </summary>
  ReadOnly Property OperationState() As IOperationTargetState
  ''' <summary>
  ''' Raised so that listeners re-read OperationState and refresh which menu items are enabled.
  ''' </summary>
  Event OperationStateChanged(sender As IOperationTarget)

  Sub FilterSelected()
  Sub RemoveFilters()
  Sub AddEntity()
  Sub AddMultipleEntities()
  Sub DeleteEntity()

  Sub Cut()
  Sub Copy()

  Sub Paste()
  Sub PasteAsNew()

  Sub Delete()
  Sub SelectAll()
  Sub FillUp()
  Sub FillDown()
  Sub FillRight()
  Sub FillLeft()
  Sub Duplicate()

  ''' <summary>
  ''' Specific operations performed by this form
  ''' </summary>
  ReadOnly Property NonStandardOperations() As IEnumerable(Of OperationDescriptor)
End Interface

''' <summary>
''' Supplies the current selection. SelectionChanged tells listeners to re-read SelectedEntities and
''' FirstSelectedEntity.
''' </summary>
Public Interface IEntitySelectionSource
  Event SelectionChanged(sender As IEntitySelectionSource)

  ReadOnly Property SelectedEntities() As ICollection(Of Object)
  ReadOnly Property FirstSelectedEntity() As Object
End Interface

''' <summary>
''' This State class contains exactly which operations are currenly
''' available to be performed for a given Form.
''' </summary>
Public Interface IOperationTargetState
  ReadOnly Property EntityName As String
  ReadOnly Property EntityNamePlural As String

  ReadOnly Property CanFilterSelected As Boolean
  ReadOnly Property CanRemoveFilters As Boolean
  ReadOnly Property CanAddEntity As Boolean
  ReadOnly Property CanAddMultipleEntities As Boolean
  ReadOnly Property CanDeleteEntity As Boolean

  ReadOnly Property CanCut As Boolean
  ReadOnly Property CanCopy As Boolean
  ReadOnly Property CanPaste As Boolean
  ReadOnly Property CanPasteAsNew As Boolean
  ReadOnly Property CanDelete As Boolean
  ReadOnly Property CanSelectAll As Boolean
  ReadOnly Property CanFillUp As Boolean
  ReadOnly Property CanFillDown As Boolean
  ReadOnly Property CanFillRight As Boolean
  ReadOnly Property CanFillLeft As Boolean
  ReadOnly Property CanDuplicate As Boolean
End Interface

''' <summary>
''' This is a value type, so copying it copies the delegate reference. A default instance has
''' Nothing for all three fields, including OperationMethod.
''' </summary>
Public Structure  OperationDescriptor
  ''' <summary>
  ''' Delegate method that will be called relative to the given GUI screen.
  ''' </summary>
  Public Delegate Sub OperationDelegate()

  ''' <summary>
  ''' The short name of the operation.  This will typically be shown in a list of operations.
  ''' </summary>
  Public Name As String
  ''' <summary>
  ''' A longer name or description of the operation.  This will typically be shown in a tool tip.
  ''' </summary>
  Public ToolTip As String
  ''' <summary>
  ''' The method that will be executed in response to this operation.
  ''' </summary>
  Public OperationMethod As OperationDelegate
End Structure

Public Interface IDbMonitor
  Sub Close()
End Interface

Public Interface ITreeMenu
  ''' <summary>
  ''' Receives a factory rather than a form, so the screen is built only when the factory is called.
  ''' </summary>
  Sub AddScreen(level As Int32, displayText As String, factory_method As Func(Of UIForm))
  ''' <summary>
  ''' This overload also registers a second factory for an alternate view, together with the menu
  ''' text that selects it.
  ''' </summary>
  Sub AddScreen(level As Int32, displayText As String, factory_method As Func(Of UIForm), alt_view_factory As Func(Of UIForm), alt_view_menu_text As String)
  Sub AddHeader(level As Int32, displayText As String)
End Interface


''' <summary>
''' The contract between a grid and the data it edits. Rows and columns are identified by opaque
''' keys, rkey and ckey, which must be used with GetCellValue and SetCellValue.
''' </summary>
Public Interface IEntityView
  ''' <summary>
  ''' Caption to display for this view
  ''' </summary>
  ReadOnly Property Caption() As String
  ReadOnly Property Columns() As IReadOnlyList(Of Column)
  ReadOnly Property RowKeys() As IEnumerable(Of Object)
  ReadOnly Property EntityName() As String
  ReadOnly Property EntityNamePlural() As String
  ReadOnly Property StyleProvider() As IStyleProvider

  Event StylesChanged(view As IEntityView)

  Interface Column
    ReadOnly Property Key() As Object
    ReadOnly Property DataType() As Type
    ReadOnly Property Caption() As String
    ReadOnly Property GroupName() As String
    ReadOnly Property Description() As String
    ReadOnly Property AllowEditing() As Boolean
    ''' <summary>
    ''' Any IDictionary can serve here. RowToColStringMap, for example, maps row keys to display
    ''' names.
    ''' </summary>
    ReadOnly Property DataMap() As IDictionary
    ReadOnly Property DropDownList() As IEnumerable(Of String)
    ReadOnly Property Format() As String
    ReadOnly Property Visible() As Boolean
    ReadOnly Property IsSortOrder() As Boolean
    ReadOnly Property IsSeparator() As Boolean
  End Interface


  Function GetColumn(ByVal ckey As Object) As Column

  ReadOnly Property FixedColumnCount() As Integer

  Property ExtendFinalColumn() As Boolean

  ReadOnly Property CanChangeEntityOrder() As Boolean
  ReadOnly Property SortingComparer() As IComparer

  ReadOnly Property CanAddRemoveEntities() As Boolean
  ReadOnly Property CanModifyEntities() As Boolean


  Function GetCellValue(ByVal rkey As Object, ByVal ckey As Object) As Object
  Function BeforeAddEntities() As Boolean
  Function AddNewEntity() As Object
  Event EntityAdded(ByVal view As IEntityView, ByVal rkey As Object)

  Function BeforeDeleteEntities(ByVal rkeys As IEnumerable(Of Object)) As Boolean
  Sub DeleteEntity(ByVal rkey As Object)
  ''' <summary>
  ''' Takes the row keys and the column keys of the selected cells as two separate collections.
  ''' </summary>
  Sub DeleteCellEntities(ByVal rkey As IReadOnlyCollection(Of Object), ByVal ckey As IReadOnlyCollection(Of Object))
  Event EntityDeleted(ByVal view As IEntityView, ByVal rkey As Object)

  Function BeforeModifyEntity() As Boolean
  Function SetCellValue(ByVal rkey As Object, ByVal ckey As Object, ByVal value As Object) As Boolean
  Event CellModified(ByVal view As IEntityView, ByVal rkey As Object, ByVal ckey As Object)
  Event EntityModified(ByVal view As IEntityView, ByVal rkey As Object)

  Function EditRequiresApproval(rkey As Object, ckey As Object) As Boolean
  Function BeforeAcceptEdit(rkey As Object, ckey As Object, newValue As Object) As Boolean

  ''' <summary>
  ''' Marks the start of a group of edits, which EndModificationSet closes, so each Begin call needs
  ''' a matching End call.
  ''' </summary>
  Sub BeginModificationSet()
  Sub EndModificationSet()


  Event ColumnAdded(ByVal view As IEntityView, ByVal col As IEntityView.Column, ByVal position As Integer)
  Event ColumnDeleted(ByVal view As IEntityView, ByVal ckey As Object)
  Event ColumnModified(ByVal view As IEntityView, ByVal ckey As Object)

  Sub SetValueEqualsFilter(ByVal ckey As Object, ByVal value As Object)
  Sub ClearColumnFilter(ByVal ckey As Object)

  Event VisibleEntitiesChanged(ByVal view As IEntityView)

  ReadOnly Property NonStandardOperations() As IEnumerable(Of OperationDescriptor)

End Interface


Public Interface IResultsStateProvider
  ReadOnly Property ResultsExist() As Boolean

  Event ResultsGenerated(ByVal sender As IResultsStateProvider, ByVal e As EventArgs)
  Event ResultsCleared(ByVal sender As IResultsStateProvider, ByVal e As EventArgs)
End Interface

Public Interface IStyleProvider
  ''' <summary>
  ''' Returns one DisplayStyle for each row key.
  ''' </summary>
  Function ProvideStyle(ByVal rkey As Object) As DisplayStyle
End Interface

Public Enum DisplayStyle
  Normal
  GrayedOut
  Highlight
  End Enum
