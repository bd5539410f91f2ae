' Adapts a ReNCAT result set to the MADS IResultsSet interface so that a results view can list,
' label and plot solutions. Each solution is addressed by its position in the wrapped set's
' AllDesigns sequence. Two numeric responses, Cost and Burden, are read from a solution through
' delegates. A generic TypeDescriptionProvider lets component-model code reflect on and create a
' concrete type wherever an abstract type is requested.
Imports System.Windows.Forms
Imports Dravotix.ReNCAT.Results
Imports ReNCAT=Dravotix.ReNCAT
Imports MADS=Dravotix.MADS
Imports Dravotix.MADS.ResultsInterface
Imports System.Linq
Imports BaseGrid = Dravotix.ReNCAT.MultiGrid.BaseGrid
Imports SubGrid = Dravotix.ReNCAT.MultiGrid.SubGrid
Imports System.ComponentModel
Imports Dravotix.ReNCAT.OptEngines.CoreDesign
Imports Dravotix.ReNCAT.OptEngines.Burden
Imports Dravotix.ReNCAT.MultiGrid.TransmissionLine
Imports System.ComponentModel.Design
Imports Dravotix.ReNCAT.Contingency
Imports Dravotix.ReNCAT.ComponentModel
Imports Dravotix.ReNCAT.MultiGrid

#Region "Plot Solution Set"
Public Class RencatResults
    Implements IResultsSet

    ''' <summary>
    ''' Every index-based member reads from this set's AllDesigns sequence, so index i means the
    ''' i-th design in its enumeration order.
    ''' </summary>
    Private _results As ReNCAT.Results.ResultsSet

    Public Event SolutionsUpdated As IResultsSet.SolutionsUpdatedEventHandler Implements IResultsSet.SolutionsUpdated
    Public Event SolutionsUpdateFinalized As IResultsSet.SolutionsUpdateFinalizedEventHandler _
        Implements IResultsSet.SolutionsUpdateFinalized

#Region "Constructors"
    Public Sub New(ByVal results As ReNCAT.Results.ResultsSet)
        _results = results
    End Sub
#End Region 'Constructors

    Public ReadOnly Property SolutionCount As Integer Implements IResultsSet.SolutionCount
        Get
            Return _results.AllDesigns.Count
        End Get
    End Property

    Public ReadOnly Property SolutionIndices As IEnumerable(Of Integer) Implements IResultsSet.SolutionIndices
        Get
            ' Indices run from 0 to SolutionCount - 1; for example, three designs give 0, 1, 2.
            Return Enumerable.Range(0, SolutionCount)
        End Get
    End Property
    Private _Responses As New ResponseSet
    Public ReadOnly Property Responses As ResponseSet
        Get
            Return _Responses
        End Get
    End Property

    ''' <summary>
    ''' Pairs a display label with a delegate that pulls a number from a Solution. GetValue is not
    ''' part of IResponse, so callers reach it by casting.
    ''' </summary>
    Private Class SolutionResponse
        Implements IResponse
        Private _name As String
        Private _getValue As Func(Of Solution, Double)
        Public Sub New(ByVal name As String, ByVal value_delegate As Func(Of Solution, Double))
            _name = name
            _getValue = value_delegate
        End Sub
        Public ReadOnly Property DisplayText As String Implements IResponse.DisplayText
            Get
                Return _name
            End Get
        End Property

        Public Function GetValue(ByVal soln As Solution) As Double
            Return _getValue(soln)
        End Function

        ''' <summary>
        ''' These are shared instances, so the responses handed out by ResponseSet are the same
        ''' objects that GetSolutionResponseValue casts back. Cost is converted to Double with CDbl.
        ''' </summary>
        Public Shared Cost As IResponse = New SolutionResponse("Cost", Function(soln) CDbl(soln.Cost))
        Public Shared Burden As IResponse = New SolutionResponse("Burden", Function(soln) soln.Burden)

    End Class

    Public Class ResponseSet
        Implements IEnumerable(Of IResponse)
        Public Cost As IResponse = SolutionResponse.Cost
        Public Burden As IResponse = SolutionResponse.Burden

        ''' <summary>
        ''' The enumeration order is fixed as Cost, then Burden.
        ''' </summary>
        Private _responseList As IReadOnlyList(Of IResponse) = {Cost, Burden}

        Public Function GetEnumerator() As IEnumerator(Of IResponse) Implements IEnumerable(Of IResponse).GetEnumerator
            Return _responseList.GetEnumerator
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _responseList.GetEnumerator
        End Function
    End Class

    Public Function GetSolutionResponseValue(ByVal solutionIndex As Integer, ByVal response As IResponse) As Double? Implements IResultsSet.GetSolutionResponseValue
        ' The cast throws InvalidCastException for any IResponse that is not a SolutionResponse.
        ' ElementAt walks the sequence and throws ArgumentOutOfRangeException for an index outside
        ' 0 to SolutionCount - 1.
        Dim rencatResponse = CType(response, SolutionResponse)
        Return rencatResponse.GetValue(_results.AllDesigns.ElementAt(solutionIndex))
    End Function


    Public Function GetSolutionName(ByVal solutionIndex As Integer) As String Implements IResultsSet.GetSolutionName
        ' Display numbers are one-based: index 0 becomes "Portfolio 1" here and "P1" in the
        ' condensed name.
        Return String.Format("Portfolio {0}", solutionIndex + 1)
    End Function

    Public Function GetSolutionCondensedName(ByVal solutionIndex As Integer) As String Implements IResultsSet.GetSolutionCondensedName
        Return String.Format("P{0}", solutionIndex + 1)
    End Function

    Public Function GetSolutionHoverText(ByVal solutionIndex As Integer) As String Implements IResultsSet.GetSolutionHoverText
        Dim soln_obj = _results.AllDesigns.ElementAt(solutionIndex)

        Dim messageString As String = String.Format("Portfolio {0}", solutionIndex + 1) + vbNewLine
        ' The "n0" format adds group separators and rounds to whole units. For example, 1234567.8
        ' shows as "$1,234,568" under an en-US culture.
        messageString += String.Format("       Cost: ${0:n0}", soln_obj.Cost) + vbNewLine
        messageString += String.Format("     Burden: {0}", soln_obj.Burden) + vbNewLine
        ' Shows the number of subgrids in this solution's base grid.
        messageString += String.Format(" Microgrids: {0}", soln_obj.MultiGrid.BaseGrid.SubGrids.Count)


        Return messageString
    End Function

    Public Function GetResultsTitle() As String Implements IResultsSet.GetResultsTitle
        Return "Pareto-Optimal Portfolios"
    End Function
End Class
#End Region

#Region "Misc"
''' <summary>
''' Wraps the default provider for TAbstract and substitutes TBase wherever TAbstract is asked for.
''' Component-model tools then reflect on and instantiate the concrete type instead of the abstract
''' one.
''' </summary>
Public Class AbstractTypeDescriptionProvider(Of TAbstract, TBase) : Inherits TypeDescriptionProvider

    Public Sub New()
        MyBase.New(TypeDescriptor.GetProvider(GetType(TAbstract)))
    End Sub


    Public Overrides Function GetReflectionType(ByVal objectType As Type, ByVal instance As Object) As Type
        ' Types are matched by FullName, not by reference. All other types fall through to the
        ' wrapped provider.
        If objectType.FullName = GetType(TAbstract).FullName Then
            Return GetType(TBase)
        End If
        Return MyBase.GetReflectionType(objectType, instance)
    End Function

    Public Overrides Function CreateInstance(ByVal provider As IServiceProvider, ByVal objectType As Type, ByVal argTypes() As Type, ByVal args() As Object) As Object
        ' Swapping the type before delegating makes the base provider construct a TBase, using the
        ' argument types and values it was given.
        If objectType.FullName = GetType(TAbstract).FullName Then
            objectType = GetType(TBase)
        End If
        Return MyBase.CreateInstance(provider, objectType, argTypes, args)
    End Function

End Class
#End Region
