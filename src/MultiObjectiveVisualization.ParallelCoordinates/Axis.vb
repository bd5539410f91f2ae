Imports System.ComponentModel

''' <summary>
''' One axis of the control: the value range LowerBound..UpperBound and the filter range
''' Bottom..Top a line's vertex must lie in for the line to stay visible. Changes go to the owner
''' and out through PropertyChanged, which the axis control's slider is bound to. Unless checks are
''' suspended, a filter position outside LowerBound..UpperBound or past the other one throws; a new
''' range pulls the positions into it, and a maximized axis stays maximized.
''' </summary>
Public Class Axis
    Inherits AxisLine
    Implements INotifyPropertyChanged

    Private _caption As String
    Private _lower As Double = 0.0
    Private _upper As Double = 1.0
    Private _bottom As Double = 0.0
    Private _top As Double = 1.0
    Private _decimalPrecision As Integer = 6
    Private _showStem As Boolean = True
    Private _numberFormat As String = "0.00#"
    Private _dataMap As IDictionary
    Private _popupMap As IDictionary
    Private _rangeHilightColor As Color = Color.FromArgb(255, 255, 192)
    Private _showRangeHilight As Boolean
    Private _allowSliding As Boolean = True
    Private _headerPushed As Boolean
    Private _checksSuspended As Integer

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Friend Sub New(pcc As ParallelCoordinateControl, index As Integer)
        MyBase.New(pcc, index)
    End Sub

    Private Function SetField(Of T)(ByRef field As T, value As T, name As String) As Boolean
        If Equals(field, value) Then Return False
        field = value
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
        Return True
    End Function

    Private Sub CheckOrder(low As Double, value As Double, high As Double, name As String)
        If _checksSuspended = 0 AndAlso (value < low OrElse value > high) Then
            Throw New ArgumentOutOfRangeException(name, value, String.Format("{0} of axis '{1}' must lie between {2} and {3}.", name, _caption, low, high))
        End If
    End Sub

    Public Property Caption As String
        Get
            Return _caption
        End Get
        Set(value As String)
            SetField(_caption, value, "Caption")
        End Set
    End Property

    ''' <summary> When set, the range follows the lines' values on this axis </summary>
    Public Property AutoScale As Boolean

    Public Property DecimalPrecision As Integer
        Get
            Return _decimalPrecision
        End Get
        Set(value As Integer)
            SetField(_decimalPrecision, value, "DecimalPrecision")
        End Set
    End Property

    Public Property ShowStem As Boolean
        Get
            Return _showStem
        End Get
        Set(value As Boolean)
            SetField(_showStem, value, "ShowStem")
        End Set
    End Property

    Public Property NumberFormat As String
        Get
            Return _numberFormat
        End Get
        Set(value As String)
            SetField(_numberFormat, value, "NumberFormat")
        End Set
    End Property

    ''' <summary> Text shown in place of values (value -> text) </summary>
    Public Property DataMap As IDictionary
        Get
            Return _dataMap
        End Get
        Set(value As IDictionary)
            If SetField(_dataMap, value, "DataMap") Then Owner.OnDataMapChanged(Me)
        End Set
    End Property

    Public Property PopupMap As IDictionary
        Get
            Return _popupMap
        End Get
        Set(value As IDictionary)
            SetField(_popupMap, value, "PopupMap")
        End Set
    End Property

    Public Property RangeHilightColor As Color
        Get
            Return _rangeHilightColor
        End Get
        Set(value As Color)
            SetField(_rangeHilightColor, value, "RangeHilightColor")
        End Set
    End Property

    Public Property ShowRangeHilight As Boolean
        Get
            Return _showRangeHilight
        End Get
        Set(value As Boolean)
            SetField(_showRangeHilight, value, "ShowRangeHilight")
        End Set
    End Property

    Public Property AllowSliding As Boolean
        Get
            Return _allowSliding
        End Get
        Set(value As Boolean)
            SetField(_allowSliding, value, "AllowSliding")
        End Set
    End Property

    Public Property HeaderPushed As Boolean
        Get
            Return _headerPushed
        End Get
        Set(value As Boolean)
            SetField(_headerPushed, value, "HeaderPushed")
        End Set
    End Property

    Public Property Top As Double
        Get
            Return _top
        End Get
        Set(value As Double)
            CheckOrder(_bottom, value, _upper, "Top")
            If SetField(_top, value, "Top") Then Owner.OnTopChanged(Me)
        End Set
    End Property

    Public Property Bottom As Double
        Get
            Return _bottom
        End Get
        Set(value As Double)
            CheckOrder(_lower, value, _top, "Bottom")
            If SetField(_bottom, value, "Bottom") Then Owner.OnBottomChanged(Me)
        End Set
    End Property

    Public Property UpperBound As Double
        Get
            Return _upper
        End Get
        Set(value As Double)
            If ChangeRange(_lower, value) Then Owner.OnMaxChanged(Me)
        End Set
    End Property

    Public Property LowerBound As Double
        Get
            Return _lower
        End Get
        Set(value As Double)
            If ChangeRange(value, _upper) Then Owner.OnMinChanged(Me)
        End Set
    End Property

    Public ReadOnly Property IsMaximized As Boolean
        Get
            Return _bottom <= _lower AndAlso _top >= _upper
        End Get
    End Property

    Public Sub SetBottomTop(bottom As Double, top As Double)
        CheckOrder(_lower, bottom, top, "Bottom")
        CheckOrder(bottom, top, _upper, "Top")
        If SetField(_bottom, bottom, "Bottom") Or SetField(_top, top, "Top") Then Owner.OnBottomTopChanged(Me)
    End Sub

    Public Sub SetLowerUpper(lower As Double, upper As Double)
        If ChangeRange(lower, upper) Then
            Owner.OnMinChanged(Me)
            Owner.OnMaxChanged(Me)
            Owner.OnMinMaxChanged(Me)
        End If
    End Sub

    ''' <summary> True when the range changed; a filter position it moves is reported as such </summary>
    Private Function ChangeRange(lower As Double, upper As Double) As Boolean
        CheckOrder(Double.NegativeInfinity, lower, upper, "LowerBound")
        Dim wasMaximized = IsMaximized
        Dim changed = SetField(_lower, lower, "LowerBound") Or SetField(_upper, upper, "UpperBound")
        Dim bottom = If(wasMaximized, lower, Math.Min(Math.Max(_bottom, lower), upper))
        Dim top = If(wasMaximized, upper, Math.Min(Math.Max(_top, lower), upper))
        If SetField(_bottom, bottom, "Bottom") Or SetField(_top, top, "Top") Then Owner.OnBottomTopChanged(Me)
        Return changed
    End Function

    ''' <summary> With AutoScale, sets the range to the lowest and highest value of the lines on this axis </summary>
    Public Sub DiscoverLowerUpper()
        If Not AutoScale OrElse Owner.Lines.Count = 0 Then Return
        Dim values = Owner.Lines.Select(Function(l) l.Vertices(Index)).ToList()
        SetLowerUpper(values.Min(), values.Max())
    End Sub

    ''' <summary> The range back to the lines' values and the filter opened to all of it </summary>
    Public Sub ResetScale()
        DiscoverLowerUpper()
        SetBottomTop(_lower, _upper)
    End Sub

    Public Function IsInVisibleRange(l As Line) As Boolean
        Dim v = l.Vertices(Index)
        Return v >= _bottom AndAlso v <= _top
    End Function

    Public Function IsInFullRange(l As Line) As Boolean
        Dim v = l.Vertices(Index)
        Return v >= _lower AndAlso v <= _upper
    End Function

    ''' <summary> The text for a value: its DataMap entry, else the value in NumberFormat </summary>
    Public Function InnerString(value As Double) As String
        If _dataMap IsNot Nothing AndAlso _dataMap.Contains(value) Then Return _dataMap(value).ToString()
        Return value.ToString(_numberFormat)
    End Function

    Friend Sub OnLineAdded(l As Line)
        OnVertexChanged(l)
    End Sub

    Friend Sub OnLineRemoved(l As Line)
        DiscoverLowerUpper()
    End Sub

    ''' <summary> With AutoScale, widens the range to take in the line's value </summary>
    Friend Sub OnVertexChanged(l As Line)
        Dim v = l.Vertices(Index)
        If AutoScale AndAlso (v < _lower OrElse v > _upper) Then SetLowerUpper(Math.Min(v, _lower), Math.Max(v, _upper))
    End Sub

    Public Sub SuspendChecks()
        _checksSuspended += 1
    End Sub

    Public Sub ResumeChecks()
        _checksSuspended -= 1
    End Sub

    Public Overrides Function ToString() As String
        Return _caption
    End Function

End Class

''' <summary> The axes in display order; adding and removing go through the owning control </summary>
Public Class AxisCollection
    Implements IEnumerable(Of Axis)

    Private ReadOnly _guts As New List(Of Axis)
    Private ReadOnly _pcc As ParallelCoordinateControl

    Friend Sub New(pcc As ParallelCoordinateControl)
        _pcc = pcc
    End Sub

    Default Public ReadOnly Property Item(index As Integer) As Axis
        Get
            Return _guts(index)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _guts.Count
        End Get
    End Property

    ''' <summary> Nothing when a BeforeAddAxis handler cancels </summary>
    Public Function Add() As Axis
        Return _pcc.OnInsertAxis(_guts.Count)
    End Function

    Public Function Remove(index As Integer) As Axis
        Return _pcc.OnRemoveAxis(index)
    End Function

    Public Function Contains(ax As Axis) As Boolean
        Return _guts.Contains(ax)
    End Function

    Public Sub Clear()
        For j As Integer = _guts.Count - 1 To 0 Step -1
            If Remove(j) Is Nothing Then Exit For
        Next
    End Sub

    Friend Function SimpleInsert(index As Integer) As Axis
        Dim ax As New Axis(_pcc, index)
        _guts.Insert(index, ax)
        Return ax
    End Function

    Friend Function SimpleRemove(index As Integer) As Axis
        Dim ax = _guts(index)
        _guts.RemoveAt(index)
        Return ax
    End Function

    Public Function GetEnumerator() As IEnumerator(Of Axis) Implements IEnumerable(Of Axis).GetEnumerator
        Return _guts.GetEnumerator()
    End Function

    Private Function IEnumerableGetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class

''' <summary> Axis carries the axis's index, -1 for none </summary>
Public Class AxisEventArgs
    Inherits EventArgs
    Public ReadOnly Property Axis As Integer
    Friend Sub New(index As Integer)
        Axis = index
    End Sub
End Class

Public Class AxisCancelEventArgs
    Inherits CancelEventArgs
    Public ReadOnly Property Axis As Integer
    Friend Sub New(index As Integer)
        Axis = index
    End Sub
End Class

Public Class AxisFilterEventArgs
    Inherits AxisEventArgs
    Public ReadOnly Property LineVisibilityChanged As Boolean
    Friend Sub New(index As Integer, lineVisibilityChanged As Boolean)
        MyBase.New(index)
        Me.LineVisibilityChanged = lineVisibilityChanged
    End Sub
End Class
