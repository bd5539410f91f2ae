''' <summary>
''' Pairs this abstract form with Form, the usual way to let the Windows Forms designer open
''' derived forms.
''' </summary>
<System.ComponentModel.TypeDescriptionProvider(GetType(AbstractTypeDescriptionProvider(Of UIForm, System.Windows.Forms.Form)))>
Public MustInherit Class UIForm
    Inherits System.Windows.Forms.Form
    Implements IOperationTarget

    ''' <summary>
    ''' Protected, so instances come only from derived forms.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
    End Sub

    Public MustOverride ReadOnly Property Category As eFormCategory

    ''' <summary>
    ''' Each form supplies both a current result view style, which callers can set, and a read-only
    ''' allowed style.
    ''' </summary>
    Public MustOverride Property ResultViewType As eResultViewStyle
    Public MustOverride ReadOnly Property ResultViewAllow As eResultViewStyle
    ''' <summary>
    ''' When this is False, StackSeries has no effect to offer.
    ''' </summary>
    Public MustOverride ReadOnly Property CanStackChart As Boolean
    ''' <summary>
    ''' The chart display switches are all read-write and left to each derived form to store and
    ''' apply.
    ''' </summary>
    Public MustOverride Property StackSeries As Boolean
    Public MustOverride Property ShowChart3D As Boolean
    Public MustOverride Property ShowChartClustered As Boolean
    Public MustOverride Property ShowLegend As Boolean
    Public MustOverride Property ShowChartToolbar As Boolean

    ''' <summary>
    ''' Takes a DBRow itself rather than an entity key such as a row ID.
    ''' </summary>
    Public MustOverride Sub FindAndFocusRow(row As DBEngine.DBRow)

    Public MustOverride Sub UpdateMenu()

    Public MustOverride Sub SetGridRedraw(redraw As Boolean)

    ''' <summary>
    ''' OnOperationStateChanged raises this with the form itself as the sender.
    ''' </summary>
    Public Event OperationStateChanged As IOperationTarget.OperationStateChangedEventHandler Implements IOperationTarget.OperationStateChanged

    ''' <summary>
    ''' Raise this after anything changes which operations apply, so listeners read
    ''' OperationState again.
    ''' </summary>
    Protected Overridable Sub OnOperationStateChanged()
        ' In Visual Basic, RaiseEvent does nothing when no handler is attached, so this is
        ' harmless before any listener subscribes.
        RaiseEvent OperationStateChanged(Me)
    End Sub

    ''' <summary>
    ''' New OperationDescriptor(-1) {} gives -1 as the upper bound, so the array has zero elements,
    ''' and a new array is built on every read.
    ''' </summary>
    Public ReadOnly Property NonStandardOperations As IEnumerable(Of OperationDescriptor) Implements IOperationTarget.NonStandardOperations
        Get
            ' This member is not Overridable, so every form reports an empty list.
            Return New OperationDescriptor(-1) {}
        End Get
    End Property

    Public MustOverride Sub AdjustThemeStyle()
    ''' <summary>
    ''' Every IOperationTarget command is abstract here, so each derived form must implement all of
    ''' them; AdjustThemeStyle and AutoResizeColumns belong to the form alone, not the interface.
    ''' </summary>
    Public MustOverride Sub AddEntity() Implements IOperationTarget.AddEntity
    Public MustOverride Sub AddMultipleEntities() Implements IOperationTarget.AddMultipleEntities
    Public MustOverride Sub Copy() Implements IOperationTarget.Copy
    Public MustOverride Sub Cut() Implements IOperationTarget.Cut
    Public MustOverride Sub Delete() Implements IOperationTarget.Delete
    Public MustOverride Sub DeleteEntity() Implements IOperationTarget.DeleteEntity
    Public MustOverride Sub Duplicate() Implements IOperationTarget.Duplicate
    Public MustOverride Sub FillDown() Implements IOperationTarget.FillDown
    Public MustOverride Sub FillLeft() Implements IOperationTarget.FillLeft
    Public MustOverride Sub FillRight() Implements IOperationTarget.FillRight
    Public MustOverride Sub FillUp() Implements IOperationTarget.FillUp
    Public MustOverride Sub FilterSelected() Implements IOperationTarget.FilterSelected
    Public MustOverride Sub PasteAsNew() Implements IOperationTarget.PasteAsNew
    Public MustOverride Sub AutoResizeColumns()
    ''' <summary>
    ''' Read-only and abstract, so each form builds its own state object for listeners to query.
    ''' </summary>
    Public MustOverride ReadOnly Property OperationState As IOperationTargetState Implements IOperationTarget.OperationState
    Public MustOverride Sub Paste() Implements IOperationTarget.Paste
    Public MustOverride Sub RemoveFilters() Implements IOperationTarget.RemoveFilters
    Public MustOverride Sub SelectAll() Implements IOperationTarget.SelectAll
End Class
