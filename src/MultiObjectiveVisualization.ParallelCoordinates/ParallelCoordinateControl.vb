' Declares a Windows Forms user control that draws data records as lines crossing a row of axes,
' with its toolbar, status-bar and context-menu members, its state fields and the events it
' raises. Lines are kept in layered collections: one holds every line, one holds only those not
' filtered out, and a third holds the selection, while two dictionaries cache axis screen
' positions and point arrays of selected lines. Before events carry cancel-style argument types,
' while After and Canceled events carry plain ones. Native window messages go through the
' SendMessage import.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports CustomControls

''' <summary>
''' The main parallel coordinate control.
''' </summary>
''' <remarks></remarks>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<ComplexBindingProperties("DataSource", "DataMember")> Partial Public Class ParallelCoordinateControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are disposed only on the explicit Dispose path, where disposing is True,
        ' because on the finalizer path managed objects may already be collected; components stays
        ' Nothing when the designer created nothing that needs disposal.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs on both paths, so the control's own window handle and base resources
        ' are released even when components is Nothing.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handler methods bind to these designer-created items through Handles
    ''' clauses; assigning a new instance moves those bindings to the new object.
    ''' </summary>
    Friend WithEvents toolTip As System.Windows.Forms.ToolTip
    Friend WithEvents tsdColor As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsItemBackground As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbLineColorScheme As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbMaxRanges As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbMinRanges As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbShowSelected As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsdLayout As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents labTotal As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents labTotalData As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents labVisible As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents labVisibleData As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents labSelected As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents labSelectedData As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents cmsMain As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsbShowAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents labAxes As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents labAxesData As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsItemGradient As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsItemPrimary As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsItemSecondary As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbMaxAxes As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbMinAxes As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator

#Region "  Constants, Class Variables & Properties, and Enumerations  "

    Public Const DEFAULT_LINE_WIDTH As Integer = 1
    Public Const DEFAULT_AXIS_WIDTH As Integer = 100

    ''' <summary>
    ''' Reference fields such as these start as Nothing until assigned, so code that reads them
    ''' before setup must allow for that.
    ''' </summary>
    Private _axes As AxisCollection
    Private _allLines As LineCollection          ' contains every line
    Private _visLines As VisibleLineCollection   ' contains visible (not filtered) lines only

    Private _dataMember As String

    Private _dataSource As Object                ' supports data sources that return DataView, DataTable or DataSet objects

    ''' <summary>
    ''' Holds the AxisControl instances as an ordered list, so their order can follow the order of
    ''' the axes.
    ''' </summary>
    Private _axisConts As List(Of AxisControl)

    Private _axisXLocCache As Dictionary(Of Axis, Integer)   ' display locations of the axis columns (after scrolling)
    Private _pointCache As Dictionary(Of Line, Point())   ' point arrays of selected data lines (used for regions)
    Private _selLines As SelectedLineCollection
    ''' <summary>
    ''' A single Line alongside the _selLines collection; as a reference field it is Nothing until
    ''' set.
    ''' </summary>
    Private _selLine As Line
    Private _lastAxPanHeight As Integer    ' holds the value of the axis panel height when it was last in use

    Private _currScheme As ColorSchemes    ' current color scheme
    Private _constColor As Color           ' constant color
    Private _gradColor1 As Color
    Private _gradColor2 As Color           '  two gradient colors
    ''' <summary>
    ''' Integer fields here start at zero, so zero is also the value before any selection has been
    ''' recorded.
    ''' </summary>
    Private _prevColorAxSel As Integer

    Private _beginSize As Size

    ''' <summary>
    ''' The BitArray holds the control's state flags, indexed by the Bools enum.
    ''' </summary>
    Private _bools As BitArray    ' holds the control's state flags, indexed by Bools
    ''' <summary>
    ''' The pen, brush and bitmap are GDI+ objects that implement IDisposable and hold unmanaged
    ''' drawing resources while alive.
    ''' </summary>
    Private _lPen As Pen
    Private _pBrush As SolidBrush
    Private _lImage As Bitmap

    ''' <summary>
    ''' Typed as Object, so it is Nothing whenever no position has been saved.
    ''' </summary>
    Private _lostFocPt As Object   ' scroll position saved on LostFocus, restored on GotFocus
    ''' <summary>
    ''' Both counters start at zero; as nesting counts, each Suspend call must be matched by one
    ''' Resume call so the count can return to zero, and an extra Resume would push it below zero.
    ''' </summary>
    Private _suspendFilteringCount As Integer   ' nesting count of SuspendFiltering/ResumeFiltering

    Private _suspendSelectionEventsCount As Integer   ' nesting count of SuspendSelectionEvents/ResumeSelectionEvents
    Private _secondaryColor As Color   ' alternative to the usual scroll color (user-defined alpha alternative color)

    Private _posDel As ResetAutoScrollPositionDelegate
    ''' <summary>
    ''' The two Point fields start at (0, 0) before any drag takes place.
    ''' </summary>
    Private _dragSelecting As Boolean
    Private _dragSelInitPt As Point
    Private _dragSelCurrPt As Point

#End Region

    'Events---------------------------------------------------------------------------------
#Region " Events "

#Region " Axis & Line Events "

    ''' <summary>
    ''' Each change kind comes as a triple of events, Before, After and Canceled; the Before event's
    ''' cancel-style argument lets a handler ask for the change to be stopped.
    ''' </summary>
    Public Event BeforeAddAxis As EventHandler(Of AxisCancelEventArgs)

    Public Event AfterAddAxis As EventHandler(Of AxisEventArgs)

    Public Event AddAxisCanceled As EventHandler(Of AxisEventArgs)

    Public Event BeforeRemoveAxis As EventHandler(Of AxisCancelEventArgs)

    Public Event AfterRemoveAxis As EventHandler(Of AxisEventArgs)

    Public Event RemoveAxisCanceled As EventHandler(Of AxisEventArgs)

    Public Event BeforeAddLine As EventHandler(Of LineCancelEventArgs)

    Public Event AfterAddLine As EventHandler(Of LineEventArgs)

    Public Event AddLineCanceled As EventHandler(Of LineEventArgs)


    Public Event BeforeRemoveLine As EventHandler(Of LineCancelEventArgs)

    Public Event AfterRemoveLine As EventHandler(Of LineEventArgs)

    Public Event RemoveLineCanceled As EventHandler(Of LineEventArgs)

    Public Event BeforeChangeVertex As EventHandler(Of VertexCancelEventArgs)

    Public Event AfterChangeVertex As EventHandler(Of VertexEventArgs)

    Public Event ChangeVertexCanceled As EventHandler(Of VertexEventArgs)

    ''' <summary>
    ''' Raised with an axis-filter argument, which separates it from the plain axis and line events
    ''' above.
    ''' </summary>
    Public Event AfterFilter As EventHandler(Of AxisFilterEventArgs)

#End Region
    ''' <summary>
    ''' These use the plain EventHandler signature, so handlers get only the sender and an
    ''' EventArgs, with no details about the change.
    ''' </summary>
    Public Event SelectionChanged As EventHandler

    Public Event OnViewOnlySelected As EventHandler

    Public Event OnViewAllInRange As EventHandler

    Public Event AfterColorSchemeApplied As EventHandler(Of AxisEventArgs)

    ''' <summary>
    ''' Declared Shadows, so these event names hide any inherited member of the same name rather
    ''' than overloading it.
    ''' </summary>
    Public Shadows Event PaintAxisPanel As PaintAxisPanelEventHandler

    Public Shadows Event PaintMainPanel As PaintMainPanelEventHandler

    Public Event AxisHeaderClicked As AxisHeaderClickedEventHandler

#End Region

    'Control Properties & Functions----------------------------------------------------------
#Region " Classes, Properties & Functions "

    ''' <summary>
    ''' Binds to the ANSI entry point of the Win32 SendMessage function, which sends message wMsg
    ''' with wParam and lParam to window hwnd and returns only after that window's procedure has
    ''' handled it; the meaning of the returned Integer depends on the message.
    ''' </summary>
    Public Declare Function SendMessage Lib "user32" _
    Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, _
    ByVal wParam As Integer, ByVal lParam As Integer) As Integer

#End Region

End Class
