' Groups line upgrade options by the line they apply to. AddLineUpgradeOption builds each option
' and files it under its line, and the lookups return either one line's options or every option
' flattened.
Imports System.Collections.ObjectModel
Imports Dravotix.ReNCAT.Evaluation

Namespace Model
    ''' <summary>
    ''' Represents a collection of line upgrade options by which transmission lines
    ''' can have their capacity increased.  Upgrade capacities are specified in kW.
    ''' </summary>
    Public Class LineUpgradeOptions
        Implements ILineUpgradeOptionProvider

        Private ReadOnly _upgradesPerLine As New Dictionary(Of PowerLine, List(Of LineUpgradeOption))

        ''' <summary>
        ''' Options are appended in call order with no duplicate check, so adding the same values
        ''' twice stores two entries; the new option is returned boxed as Object.
        ''' </summary>
        Public Function AddLineUpgradeOption(line As PowerLine, cost As Decimal, capacity_kW As Double, tag As Object) As Object
            Dim opt = New LineUpgradeOption(line, cost, capacity_kW, tag)
            If _upgradesPerLine.ContainsKey(line) Then
                _upgradesPerLine(line).Add(opt)
            Else
                _upgradesPerLine(line) = New List(Of LineUpgradeOption) From {opt}
            End If
            Return opt
        End Function

        Public Function GetLineUpgradeOptions(line As PowerLine) As IReadOnlyCollection(Of LineUpgradeOption) Implements ILineUpgradeOptionProvider.GetLineUpgradeOptions
            Dim result As ICollection(Of LineUpgradeOption) = Nothing
            If _upgradesPerLine.TryGetValue(line, result) Then
                Return result
            Else
                ' A line with no options yields an empty array rather than Nothing, so callers can
                ' always enumerate the result.
                Return {}
            End If
        End Function

        Public Function GetAllUpgradeOptions() As IEnumerable(Of LineUpgradeOption) Implements ILineUpgradeOptionProvider.GetAllUpgradeOptions
            ' Flattens the per-line lists; within a line the options keep insertion order, while
            ' the order across lines follows the dictionary's enumeration.
            Return _upgradesPerLine.Values.SelectMany(Function(optList) optList)
        End Function
    End Class
End Namespace
