Imports System.IO
Imports System.Reflection

''' <summary>
''' Hooks AppDomain.AssemblyResolve on construction so references built against one solver version
''' load whichever version is installed. Dispose to unhook it.
''' </summary>
Public Class GurobiAssemblyResolver : Implements IDisposable

    Private _buildTimePrefix As String
    Sub New()
        ' The trailing comma limits matches to full names whose simple name is exactly this, not
        ' longer names that start the same way.
        Me.New("gurobi95.netstandard20,")
    End Sub
    Sub New(buildTimeAssemblyNamePrefix As String)
        _buildTimePrefix = buildTimeAssemblyNamePrefix
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveAssembly
    End Sub

    Private Function ResolveAssembly(sender As Object, args As ResolveEventArgs) As Assembly
        Dim rv As Assembly = Nothing
        ' Only requests matching the build-time prefix are redirected. Any other failed load gets
        ' Nothing, so the runtime fails as usual.
        If args.Name.StartsWith(_buildTimePrefix) Then
            '' our references have changed.  find the new gurobi library
            Dim gurobiHome As String = Environment.GetEnvironmentVariable("GUROBI_HOME")

            '' first, check $GUROBI_HOME/lib
            Dim libFolder As String = Path.Combine(gurobiHome, "lib")
            ' A missing folder or a failed load is swallowed so the second location is still
            ' tried.
            Try
                For Each sfn As String In Directory.GetFiles(libFolder, "gurobi*.netstandard20.dll")
                    '; not sure if we need Assembly .Load or .LoadFile to load it
                    rv = Assembly.LoadFile(sfn)
                    ' The first match wins. If several versions are present, the pick follows
                    ' Directory.GetFiles order.
                    Return rv
                Next
            Catch ex As Exception
            End Try

            '' second, check gurobiHome directly.
            '; $GUROBI_HOME/gurobi<ver>.netstandard20.dll
            Try
                For Each sfn As String In Directory.GetFiles(gurobiHome, "gurobi*.netstandard20.dll")
                    '; not sure if we need Assembly .Load or .LoadFile to load it
                    rv = Assembly.LoadFile(sfn)
                    Return rv
                Next
            Catch ex As Exception
            End Try

        End If
        Return rv
    End Function

#Region "IDisposable Support"
    ' To detect redundant calls
    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                '' remove our event handler
                RemoveHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveAssembly
            End If
            ' Set even when disposing is False, so later calls do nothing.
            Me.disposedValue = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


End Class
