' Combines registered color providers into one color per solution index. Override providers are
' asked first, then standard ones, each in registration order. The first result other than
' Color.Empty wins, and DefaultColor is the fallback when none answers. The manager subscribes to
' each registered provider's SolutionColorsChanged and re-raises it as its own, so listeners only
' need to watch the manager.
Imports System.Drawing

Namespace Visualization.Coloring
    Public Class ColorManager
        Inherits AbstractColorProvider

        Private _standardColors As New List(Of IColorProvider)
        Private _overrideColors As New List(Of IColorProvider)

        ''' <summary>
        ''' Shared by all managers, so changing it changes every manager's fallback.
        ''' </summary>
        Public Shared DefaultColor As Color = Color.Chocolate

        ''' <summary>
        ''' Handlers are removed before the lists are cleared, so no removed provider can still
        ''' trigger this manager's event.
        ''' </summary>
        Public Sub Clear()
            For Each provider In _standardColors
                RemoveHandler provider.SolutionColorsChanged, AddressOf AfterSolutionColorsChanged
            Next
            For Each provider In _overrideColors
                RemoveHandler provider.SolutionColorsChanged, AddressOf AfterSolutionColorsChanged
            Next
            _standardColors.Clear()
            _overrideColors.Clear()
        End Sub

        Public Sub RegisterStandardColor(ByVal provider As IColorProvider)
            _standardColors.Add(provider)
            AddHandler provider.SolutionColorsChanged, AddressOf AfterSolutionColorsChanged
        End Sub
        Public Sub RegisterOverrideColor(ByVal provider As IColorProvider)
            _overrideColors.Add(provider)
            AddHandler provider.SolutionColorsChanged, AddressOf AfterSolutionColorsChanged
        End Sub

        Public Sub UnregisterStandardColor(ByVal provider As IColorProvider)
            _standardColors.Remove(provider)
            RemoveHandler provider.SolutionColorsChanged, AddressOf AfterSolutionColorsChanged
        End Sub

        Public Sub UnregisterOverrideColor(ByVal Provider As IColorProvider)
            _overrideColors.Remove(Provider)
            RemoveHandler provider.SolutionColorsChanged, AddressOf AfterSolutionColorsChanged
        End Sub

        Public Overrides Function GetSolutionColor(ByVal solution_index As Integer) As Color
            For Each Provider In _overrideColors
                Dim c As Color = provider.GetSolutionColor(solution_index)
                ' Color.Empty means this provider has no color for the index, so the search moves
                ' on.
                If c <> Color.Empty Then
                    Return c
                End If
            Next

            For Each Provider In _standardColors
                Dim c As Color = provider.GetSolutionColor(solution_index)
                If c <> Color.Empty Then
                    Return c
                End If
            Next

            Return DefaultColor
        End Function

        Private Sub AfterSolutionColorsChanged(ByVal sender As IColorProvider, ByVal selections As IEnumerable(Of Integer))
            ' Forwards the selections unchanged, with the manager as sender.
            OnSolutionColorsChanged(selections)
        End Sub
    End Class
End Namespace
