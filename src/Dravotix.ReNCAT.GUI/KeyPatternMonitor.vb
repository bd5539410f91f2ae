' Watches the KeyUp events of every control added to it and raises KeyPatternDetected once the
' eight keys in _pattern are released in order. One index is shared by all monitored controls, so
' keys from different controls advance the same match.
Imports System.ComponentModel

Public Class KeyPatternMonitor
    Inherits Component

    Private _myControls As New List(Of Control)

    Private _pattern As ICollection(Of Keys) = {Keys.Up, Keys.Up, Keys.Down, Keys.Down, Keys.Left, Keys.Right, Keys.Left, Keys.Right}
    Private _nextPatternIndex As Integer = 0

    Public Event KeyPatternDetected(sender As KeyPatternMonitor, control As Control)

    Public Sub New()
        ' We don't want to do anything here
    End Sub

    Public Sub New(toMonitor As Control)
        AddControlToMonitor(toMonitor)
    End Sub

    Public Sub AddControlToMonitor(toMonitor As Control)
        _myControls.Add(toMonitor)
        AddHandler toMonitor.KeyUp, AddressOf OnControlKeyUp
    End Sub

    Private Sub OnControlKeyUp(sender As Object, e As KeyEventArgs)
        ExamineKey(e.KeyCode, sender)
    End Sub

    Private Sub ExamineKey(key As Keys, sender As Control)
        ' A wrong key drops progress to zero and is not itself counted. After Up, Up, a third Up
        ' resets the index to 0.
        If Not key.Equals(_pattern(_nextPatternIndex)) Then
            _nextPatternIndex = 0
            Return
        End If

        _nextPatternIndex += 1
        If _nextPatternIndex = _pattern.Count Then
            _nextPatternIndex = 0
            RaiseEvent KeyPatternDetected(Me, sender)
        End If
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        For Each monitored In _myControls
            RemoveHandler monitored.KeyUp, AddressOf OnControlKeyUp
        Next
        _myControls.Clear()
    End Sub

End Class
