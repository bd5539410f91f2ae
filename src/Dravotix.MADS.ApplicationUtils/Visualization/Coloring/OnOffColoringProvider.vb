' Switches another color provider on and off: while it is disabled or has no inner provider, each
' index gets Color.Empty, and otherwise the inner provider's color passes through. Changing either
' setting raises a change for the index list given at construction, and the inner provider's
' change events are relayed as they are. A new instance starts disabled because _enabled defaults
' to False.
Imports System.Drawing
Imports Dravotix.MADS.ApplicationUtils.Visualization.Coloring

Namespace Visualization.Coloring

    Public Class OnOffColoringProvider

        Inherits AbstractColorProvider

        Dim _enabled As Boolean
        Private WithEvents _inner As IColorProvider
        ''' <summary>
        ''' Indices reported as changed when Enabled or InnerProvider changes; only the constructor
        ''' sets this list.
        ''' </summary>
        Dim _allIndices As IEnumerable(Of Integer)

        Public Sub New(innerProvider As IColorProvider, allIndices As IEnumerable(Of Integer))
            _inner = innerProvider
            _allIndices = allIndices
        End Sub

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                If _enabled <> value Then
                    _enabled = value
                    ' With no inner provider every color is Empty in both states, so no change is
                    ' raised.
                    If InnerProvider IsNot Nothing Then
                        Me.OnSolutionColorsChanged(_allIndices)
                    End If
                End If
            End Set
        End Property

        Public Property InnerProvider As IColorProvider
            Get
                Return _inner
            End Get
            Set(value As IColorProvider)
                If Not value Is _inner Then
                    ' Assigning the WithEvents field also moves the change handler to the new
                    ' provider; while disabled, every color stays Empty, so no change is raised.
                    _inner = value
                    If Enabled Then
                        Me.OnSolutionColorsChanged(_allIndices)
                    End If
                End If
            End Set
        End Property

        Public Overrides Function GetSolutionColor(solutionIndex As Integer) As Color
            If Not Enabled OrElse InnerProvider Is Nothing Then Return Color.Empty
            Return _inner.GetSolutionColor(solutionIndex)
        End Function

        Private Sub inner_SolutionColorsChanged(sender As Dravotix.MADS.ApplicationUtils.Visualization.Coloring.IColorProvider, selections As System.Collections.Generic.IEnumerable(Of Integer)) Handles _inner.SolutionColorsChanged
            OnSolutionColorsChanged(selections)
        End Sub
    End Class

End Namespace
