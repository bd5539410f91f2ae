Imports JEGA.FrontEnd.Managed

''' <summary>
''' Keeps the latest front metrics that JEGA's metric tracker posts on its message board, from
''' construction until StopMonitoring.
''' </summary>
Friend Class JegaMetricsMonitor

    Public Property Density As Double
    Public Property Depth As Double
    Public Property Expanse As Double
    Public Property PercentChange As Double
    Public Property ParetoMetric As Double

    Public Sub New()
        AddHandler MMessageBoard.MessagePosted, AddressOf OnMessagePosted
    End Sub

    Private Sub OnMessagePosted(message As String, value As Double)
        Select Case message
            Case "density" : Density = value
            Case "depth" : Depth = value
            Case "expanse" : Expanse = value
            Case "percent_change" : PercentChange = value
            Case "pareto_metric" : ParetoMetric = value
        End Select
    End Sub

    Public Sub StopMonitoring()
        RemoveHandler MMessageBoard.MessagePosted, AddressOf OnMessagePosted
    End Sub
End Class
