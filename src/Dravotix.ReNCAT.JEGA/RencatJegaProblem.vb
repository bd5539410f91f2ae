Option Explicit On
Option Strict On

Imports Dravotix.ReNCAT.Model

Imports JEGA.FrontEnd.Managed

''' <summary>
''' Builds the JEGA problem from a model: two minimized objectives and one 0/1 integer variable per
''' facility.
''' </summary>
Friend Class RencatJegaProblem

#Region "Properties"

    Public ReadOnly Property JegaProblemConfig As MProblemConfig

    ''' <summary>
    ''' Objectives are added in this order, so index 0 is cost and index 1 is burden.
    ''' </summary>
    Public Shared ReadOnly Property OrderedObjectiveNames As IReadOnlyList(Of String) =
            {
                "Cost",
                "Burden"
            }

    ''' <summary>
    ''' Maps a facility to the index of the variable relating to its existence
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>The JEGA implementation decodes the solution vector variables into booleans representing whether to include the facility in the model.
    ''' Each such variable appears in JEGA at the index equivalent to its position in the Model <see cref="ReadOnlyCollection(Of Facility)">Evaluator.FacilitySequence</see>.
    ''' Therefore, to map variables back to facilities, this index is needed.
    ''' </remarks>
    Private ReadOnly _facilityIndexMap As IReadOnlyDictionary(Of Facility, Integer)

#End Region


    Public Sub New(model As Model.Model)

        JegaProblemConfig = New MProblemConfig

        For Each name In OrderedObjectiveNames
            JegaProblemConfig.AddNonlinearMinimizeObjective(name)
        Next

        ' Add the facility decision variables to the problem.
        ' Every facility is either (0) in the model (default) or absent (1). This models facility uncertainty.
        Dim i = 0
        Dim facilityIndexMap = New Dictionary(Of Facility, Integer)
        For Each facility In model.Domain.AllFacilities
            ' The variable index equals the facility's position in AllFacilities. A facility that
            ' appears twice makes Add throw, and the constructor fails.
            JegaProblemConfig.AddContinuumIntegerVariable("Facility:" & facility.Name, 0, 1)
            facilityIndexMap.Add(facility, i)
            i += 1
        Next

        _facilityIndexMap = facilityIndexMap
    End Sub


    ''' <summary>
    ''' Returns -1 for a facility that was not in the model's domain when the problem was built.
    ''' </summary>
    Public Function GetFacilityVariableIndex(facility As Facility) As Integer
        Dim result As Integer = -1
        If Not _facilityIndexMap.TryGetValue(facility, result) Then
            Return -1
        End If
        Return result
    End Function
End Class
