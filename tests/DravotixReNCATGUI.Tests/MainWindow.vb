Imports System.Reflection
Imports System.IO

''' <summary>
''' The application's main form, shown once for all tests, with the means to click its menu items
''' and to answer the dialogs its jobs show.
''' </summary>
Public Class MainWindow
    Implements IDisposable

    Public ReadOnly Form As frmMainMDI
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "rencat-gui-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Dir)
        ' Mono's file dialogs open on the Desktop folder and stop with a message where it is missing.
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
        Form = New frmMainMDI()
        Form.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Modal(Sub() Form.Close(), DialogResult.No)
        Form.Dispose()
        Directory.Delete(Dir, True)
    End Sub

    ''' <summary>A (private WithEvents) member of the main form or of any object, by name.</summary>
    Public Shared Function Member(Of T)(target As Object, name As String) As T
        Const flags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim type = target.GetType()
        Do While type IsNot Nothing
            Dim p = type.GetProperty(name, flags Or BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return CType(p.GetValue(target), T)
            Dim f = type.GetField(name, flags Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return CType(f.GetValue(target), T)
            type = type.BaseType
        Loop
        Throw New MissingMemberException(name)
    End Function

    ''' <summary>Clicks a menu item of the main form as the user does: only when it is enabled.</summary>
    Public Sub Click(item As String)
        Dim menuItem = Member(Of ToolStripItem)(Form, item)
        Assert.True(menuItem.Enabled, item & " is disabled")
        menuItem.PerformClick()
        Application.DoEvents()
    End Sub

    Public ReadOnly Property Model As RencatDbModel
        Get
            Return Member(Of RencatDbModel)(Form, "moDataModel")
        End Get
    End Property

    Public ReadOnly Property Table(name As String) As DBEngine.DBTable
        Get
            Return Model.DataSet.Tables(name)
        End Get
    End Property

    ''' <summary>The grid column showing a table's column (table views key columns by index).</summary>
    Public Function Col(grid As EntityGrid, table As String, column As String) As Integer
        Dim index = Me.Table(table).Columns(column).Index
        Return Enumerable.Range(0, grid.Cols.Count).First(Function(c) Object.Equals(grid.Cols(c).UserData, index))
    End Function

    ''' <summary>Adds a row on a grid and types values into it.</summary>
    Public Sub AddRow(grid As EntityGrid, table As String, ParamArray values() As Object)
        grid.Focus()
        Click("tsEditAddRow")
        For i = 0 To values.Length - 1 Step 2
            grid(grid.Row, Col(grid, table, CStr(values(i)))) = values(i + 1)
        Next
    End Sub

    ''' <summary>Drops a file on a main window as the shell does, answering the messages it shows.</summary>
    Public Function Drop(target As frmMainMDI, file As String, ParamArray answers() As Object) As List(Of String)
        Dim e As New DragEventArgs(New DataObject(DataFormats.FileDrop, {file}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
        Dim onDrop = GetType(Control).GetMethod("OnDragDrop", BindingFlags.Instance Or BindingFlags.NonPublic)
        Return Modal(Sub() onDrop.Invoke(target, {e}), answers)
    End Function

    ''' <summary>The names of a table's active rows, in table order.</summary>
    Public Function Names(table As String) As String()
        Return DbUtilities.ActiveRows(Me.Table(table)).Select(Function(r) CStr(r("Name"))).ToArray()
    End Function

    ''' <summary>File > New, answering No to the offer to save a changed project.</summary>
    Public Sub NewFile()
        Modal(Sub() Click("tsFileNew"), DialogResult.No)
    End Sub

    ''' <summary>Opens an input screen through the navigation menu and returns it.</summary>
    Public Function OpenScreen(caption As String) As frmSingleEntityGrid
        Dim nav = Member(Of NavigationMenu)(Form, "fgNavInput")
        Dim row = Enumerable.Range(1, nav.Rows.Count - 1).Last(Function(r) CStr(nav(r, 0)) = caption) ' after its header
        nav.Select(row, 0)
        Application.DoEvents()
        Dim screen = Form.MdiChildren.OfType(Of frmSingleEntityGrid)().FirstOrDefault(Function(f) f.Visible AndAlso f Is Form.ActiveMdiChild)
        Assert.True(screen IsNot Nothing, $"{caption}: row {row}, {Form.MdiChildren.Length} screens, active {Form.ActiveMdiChild?.Text}")
        Return screen
    End Function

    ''' <summary>
    ''' Runs an action that shows modal dialogs and answers them in turn: a DialogResult closes a
    ''' message box with that answer, a String is typed as the file name of a file dialog and
    ''' accepted, an Action(Of Form) acts on the dialog. Returns the texts of the message boxes shown.
    ''' </summary>
    Public Function Modal(action As Action, ParamArray answers() As Object) As List(Of String)
        Dim shown As New List(Of String)
        Dim pending As New Queue(Of Object)(answers)
        Dim handled As New Dictionary(Of Form, Object)
        Using timer As New Timer() With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    ' Only the topmost dialog can take input.
                    Dim open = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not f.IsDisposed)
                    If open Is Nothing Then Return
                    Dim isMessage = open.GetType().Name = "MessageBoxForm"
                    If Not handled.ContainsKey(open) Then
                        handled(open) = If(pending.Count > 0, pending.Dequeue(), DialogResult.Cancel)
                        If isMessage Then shown.Add(Member(Of String)(open, "msgbox_text"))
                    ElseIf Not TypeOf handled(open) Is String Then
                        Return
                    End If
                    Dim answer = handled(open)
                    If TypeOf answer Is Action(Of Form) Then
                        CType(answer, Action(Of Form))(open)
                    ElseIf TypeOf answer Is String Then
                        ' Typed again on each tick until the file dialog closes.
                        Dim nameBox = FindAll(Of ComboBox)(open).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                        nameBox.Text = CStr(answer)
                        ' Clicked after this tick, so a message the click shows is answered too.
                        open.BeginInvoke(New Action(AddressOf CType(open.AcceptButton, Button).PerformClick))
                    Else
                        open.DialogResult = CType(answer, DialogResult)
                    End If
                End Sub
            timer.Start()
            action()
        End Using
        Application.DoEvents()
        Return shown
    End Function

    Private Shared Iterator Function FindAll(Of T As Control)(parent As Control) As IEnumerable(Of T)
        For Each child As Control In parent.Controls
            If TypeOf child Is T Then Yield DirectCast(child, T)
            For Each inner In FindAll(Of T)(child)
                Yield inner
            Next
        Next
    End Function
End Class

<CollectionDefinition("Main window")>
Public Class MainWindowCollection
    Implements ICollectionFixture(Of MainWindow)
End Class
