''' <summary>
''' Holds the entity names and the on/off flags that tell which editing commands a target currently
''' supports. Every flag defaults to False until it is set. EntityName defaults to "Row". The plural
''' name is derived from EntityName unless it is set explicitly.
''' </summary>
Public Class OperationTargetState
	Implements IOperationTargetState
	Public Property EntityName As String = "Row" Implements IOperationTargetState.EntityName

	Public Property EntityNamePlural As String Implements IOperationTargetState.EntityNamePlural
		Get
			If String.IsNullOrEmpty(_entityNamePlural) Then
				' The plural is derived when none is stored: "Row" gives "Rows" and "Class" gives
				' "Classes". The check is case-sensitive, so an uppercase final S still gets "s".
				Return EntityName & (If(EntityName.EndsWith("s"), "es", "s"))
			Else
				Return _entityNamePlural
			End If
		End Get
		Set
			' Storing Nothing or an empty string brings back the derived plural.
			_entityNamePlural = value
		End Set
	End Property
	Private _entityNamePlural As String

	Public Property CanFilterSelected As Boolean Implements IOperationTargetState.CanFilterSelected

	Public Property CanRemoveFilters As Boolean Implements IOperationTargetState.CanRemoveFilters

	Public Property CanAddEntity As Boolean Implements IOperationTargetState.CanAddEntity
	Public Property CanAddMultipleEntities As Boolean Implements IOperationTargetState.CanAddMultipleEntities

	Public Property CanDeleteEntity As Boolean Implements IOperationTargetState.CanDeleteEntity

	Public Property CanCut As Boolean Implements IOperationTargetState.CanCut
	Public Property CanCopy As Boolean Implements IOperationTargetState.CanCopy
	Public Property CanPaste As Boolean Implements IOperationTargetState.CanPaste
	Public Property CanPasteAsNew As Boolean Implements IOperationTargetState.CanPasteAsNew
	Public Property CanDelete As Boolean Implements IOperationTargetState.CanDelete
	Public Property CanSelectAll As Boolean Implements IOperationTargetState.CanSelectAll

	Public Property CanFillUp As Boolean Implements IOperationTargetState.CanFillUp
	Public Property CanFillDown As Boolean Implements IOperationTargetState.CanFillDown
	Public Property CanFillRight As Boolean Implements IOperationTargetState.CanFillRight
	Public Property CanFillLeft As Boolean Implements IOperationTargetState.CanFillLeft
	Public Property CanDuplicate As Boolean Implements IOperationTargetState.CanDuplicate
End Class
