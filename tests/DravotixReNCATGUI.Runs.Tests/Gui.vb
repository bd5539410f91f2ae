Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports DBEngine
Imports Dravotix.ReNCAT.GUI

''' <summary>Runs a script against the main window inside its own message loop, answering
''' message boxes the way a user would (Yes, else OK) and noting their text.</summary>
Friend Class Gui
    Public ReadOnly Main As frmMainMDI
    Public ReadOnly Messages As New List(Of String)

    Private Sub New(main As frmMainMDI)
        Me.Main = main
    End Sub

    ' One message loop for all tests: Mono's WinForms stays bound to the first thread that uses it.
    ' It ends with the tests (MessageLoop); a display that can't be opened fails the tests.
    Private Shared _ui As Control
    Private Shared _loop As Thread

    Private Shared Sub StartUiThread()
        Dim ready As New ManualResetEventSlim()
        Dim failure As ExceptionDispatchInfo = Nothing
        _loop = New Thread(Sub()
                               Try
                                   _ui = New Control()
                                   _ui.CreateControl()
                               Catch ex As Exception
                                   failure = ExceptionDispatchInfo.Capture(ex)
                                   Return
                               Finally
                                   ready.Set()
                               End Try
                               Application.Run()
                           End Sub) With {.IsBackground = True}
        _loop.SetApartmentState(ApartmentState.STA)
        _loop.Start()
        ready.Wait()
        failure?.Throw()
    End Sub

    Public Class MessageLoop
        Implements IDisposable
        Public Sub New()
            StartUiThread()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            _ui.Invoke(New Action(AddressOf Application.ExitThread))
            _loop.Join()
        End Sub
    End Class

    Public Shared Sub Run(script As Func(Of Gui, Task))
        Dim failure As ExceptionDispatchInfo = Nothing
        Dim done As New ManualResetEventSlim()
        _ui.BeginInvoke(
            Sub()
                Dim g As New Gui(New frmMainMDI())
                Dim closer As New System.Windows.Forms.Timer With {.Interval = 150}
                AddHandler closer.Tick, Sub() g.AnswerDialogs()
                AddHandler g.Main.Shown,
                    Async Sub()
                        closer.Start()
                        Try
                            Await script(g)
                        Catch ex As Exception
                            failure = ExceptionDispatchInfo.Capture(ex)
                        End Try
                        closer.Stop()
                        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                            f.Dispose()
                        Next
                        If g.FileName IsNot Nothing Then IO.File.Delete(g.FileName)
                        done.Set()
                    End Sub
                g.Main.Show()
            End Sub)
        Assert.True(done.Wait(TimeSpan.FromMinutes(2)), "GUI script timed out")
        failure?.Throw()
    End Sub

    ''' <summary>The name typed into file dialogs; the file is deleted when the script ends.</summary>
    Public FileName As String
    Private ReadOnly _answered As New HashSet(Of Form)

    Private Sub AnswerDialogs()
        Dim forms = Application.OpenForms.Cast(Of Form)().ToList()
        For Each f In forms.Where(Function(x) x.GetType().Name = "MessageBoxForm" AndAlso _answered.Add(x))
            Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)))
            Dim buttons = f.Controls.OfType(Of Button)()
            Dim answer = If(buttons.FirstOrDefault(Function(b) b.Text = "Yes"), buttons.FirstOrDefault(Function(b) b.Text = "OK"))
            Main.BeginInvoke(Sub() Press(answer))
        Next
        If forms.Any(Function(x) x.GetType().Name = "MessageBoxForm") Then Return
        For Each f In forms.Where(Function(x) x.GetType().Name = "DialogForm" AndAlso x.Visible)
            ' Mono's file dialog: type the name, press its Save/Open button (posted, so a box it
            ' raises is answered by the next tick).
            Dim dlg = f.GetType().GetField("owner", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)
            CType(GetType(FileDialog).GetField("fileNameComboBox", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dlg), Control).Text = FileName
            Main.BeginInvoke(Sub() GetType(FileDialog).GetMethod("OnClickOpenSaveButton", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(dlg, {Nothing, EventArgs.Empty}))
        Next
    End Sub

    ' A click on a button, also where Mono's PerformClick finds it not selectable.
    Public Shared Sub Press(b As Button)
        GetType(Button).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(b, {EventArgs.Empty})
    End Sub

    Public Function Field(Of T)(name As String) As T
        ' WithEvents fields are stored as "_" & name.
        Dim f = If(GetType(frmMainMDI).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic),
                   GetType(frmMainMDI).GetField("_" & name, BindingFlags.Instance Or BindingFlags.NonPublic))
        Return CType(f.GetValue(Main), T)
    End Function

    Public Sub Click(itemName As String)
        Field(Of ToolStripItem)(itemName).PerformClick()
    End Sub

    Public ReadOnly Property Model As RencatDbModel
        Get
            Return Field(Of RencatDbModel)("moDataModel")
        End Get
    End Property

    ''' <summary>Runs the main window's Run (or Warm Run) handler and waits until the run has
    ''' ended and its closing message box is answered.</summary>
    Public Async Function RunOptimization(Optional item As String = "tsProjectRun") As Task
        Dim before = Messages.Count
        Click(item)
        Await WaitUntil(Function() Messages.Count > before AndAlso Field(Of Object)("sbMain").Text.StartsWith("Optimization run") AndAlso
                            Not Application.OpenForms.Cast(Of Form)().Any(Function(f) f.GetType().Name = "MessageBoxForm"), 60)
    End Function

    Public Shared Async Function WaitUntil(condition As Func(Of Boolean), Optional seconds As Integer = 120) As Task
        Dim until = Now.AddSeconds(seconds)
        While Not condition()
            Assert.True(Now < until, "condition not reached in time")
            Await Task.Delay(100)
        End While
    End Function

    ''' <summary>Opens a results-menu screen as a click on its row does.</summary>
    Public Function OpenResultScreen(name As String) As Form
        Dim nav = Field(Of NavigationMenu)("fgNavResults")
        For r = 0 To nav.Rows.Count - 1
            If CStr(nav(r, 0)) = name Then
                nav.Row = r
                Return Main.ActiveMdiChild
            End If
        Next
        Throw New ArgumentException(name)
    End Function

    Public Shared Function AddRow(table As DBTable, ParamArray values() As Object) As DBRow
        Dim row = table.NewRow()
        For i = 0 To values.Length - 1 Step 2
            row(CStr(values(i))) = values(i + 1)
        Next
        table.AddRow(row)
        Return row
    End Function

    ''' <summary>File > New, then a small project: one source on line L1 with a switch to L2,
    ''' three shelters, one service, two blocks, the default threat; CBC, population 8.</summary>
    Public Sub NewSmallProject(Optional solver As String = "CBC")
        Click("tsFileNew")
        Dim ds = Model.DataSet
        Dim opts = ds.Tables("iAlgorithmOptions").Rows.First()
        opts("SolverName") = solver : opts("PopulationSize") = 8 : opts("MaxGenerations") = 3
        AddRow(ds.Tables("iPowerLines"), "ID", 1, "Name", "L1", "Capacity", 1000.0)
        AddRow(ds.Tables("iPowerLines"), "ID", 2, "Name", "L2", "Capacity", 1000.0)
        AddRow(ds.Tables("iPowerSources"), "ID", 1, "Name", "S1", "Capacity", 1000.0, "PowerLineID", 1)
        AddRow(ds.Tables("iSimpleSwitches"), "ID", 1, "Name", "SW", "PowerLineID1", 1, "PowerLineID2", 2, "ClosedCost", 50D)
        AddRow(ds.Tables("iFacilityCategories"), "ID", 1, "Name", "Shelter")
        For i = 1 To 3
            AddRow(ds.Tables("iFacilities"), "ID", i, "Name", "F" & i, "FacilityCategoryID", 1, "PowerLineID", If(i = 3, 2, 1),
                   "Latitude", 35.0 + 0.01 * i, "Longitude", -106.0, "Load", 10.0, "CanDisconnect", True,
                   "ActivationCost", 100D * i, "ZeroDistanceEffort", 10.0, "EffortPerFootDistance", 0.01)
        Next
        AddRow(ds.Tables("iFacilityServices"), "ID", 1, "Name", "Shelter", "Weight", 1.0)
        ds.Tables("iBenefitMap").Rows.Single()("BenefitLevel") = 1S  ' the row the service's monitor added
        AddRow(ds.Tables("iPopulationBlocks"), "ID", 1, "Name", "B1", "CentroidLatitude", 35.0, "CentroidLongitude", -106.0, "Population", 100)
        AddRow(ds.Tables("iPopulationBlocks"), "ID", 2, "Name", "B2", "CentroidLatitude", 35.03, "CentroidLongitude", -106.05, "Population", 300)
        ds.Tables("iThreatProfiles").Rows.First()("Weight") = 1.0
    End Sub
End Class
