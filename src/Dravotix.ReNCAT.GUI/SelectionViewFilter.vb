''' <summary>
''' Keeps one view filtered to match the selection in another source. Each SelectionChanged event
''' sets a value-equals filter on one column of the view. The filter value is the first selected
''' entity after it passes through a converter, and the default converter returns it unchanged.
''' </summary>
Public Class SelectionViewFilter
	Private WithEvents _src As IEntitySelectionSource
	Public Property SelectionSource As IEntitySelectionSource
		Get
			Return _src
		End Get
		Set(value As IEntitySelectionSource)
			_src = value
			' Assigning a source re-attaches the event handler and applies the filter at once.
			' Construction only attaches the handler, so no filter is applied until the first
			' selection change.
			OnSrcSelectionChanged(_src)
		End Set
	End Property
	Private _targetView As IEntityView
	Private _colKey As Object
	Private _converter As Func(Of Object, Object)
	Public Sub New(selection_source As IEntitySelectionSource, affected_view As IEntityView, affected_column_key As Object)
		Me.New(selection_source, affected_view, affected_column_key, AddressOf EchoValue)
	End Sub

	Public Sub New(selection_source As IEntitySelectionSource, affected_view As IEntityView, affected_column_key As Object, key_to_value_converter As Func(Of Object, Object))
		_src = selection_source
		_targetView = affected_view
		_colKey = affected_column_key
		' A Nothing converter falls back to EchoValue.
		_converter = If(key_to_value_converter, New Func(Of Object, Object)(AddressOf EchoValue))
	End Sub
	Private Sub OnSrcSelectionChanged(sender As IEntitySelectionSource) Handles _src.SelectionChanged
		_targetView.SetValueEqualsFilter(_colKey, _converter(sender.FirstSelectedEntity))
	End Sub
	Private Shared Function EchoValue(selection_key As Object) As Object
		Return selection_key
	End Function
End Class
