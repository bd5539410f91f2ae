''' <summary>
''' MenuBuilder is a class that adds the standard
''' screens to the navigation menu.
''' </summary>
Public Class MenuBuilder

    ' Save a reference of the model.
    Private _model As DbModel


    ''' <summary>
    ''' The model is stored without a null check, so a Nothing model only shows up later, when a
    ''' menu item's factory runs and reads _model.DataSet.
    ''' </summary>
    Public Sub New(ByVal model As DbModel)
        _model = model
    End Sub

    ''' <summary>
    ''' Build the input portion of the menu.
    ''' </summary>
    Public Sub BuildInputMenu(
            ByVal gui As ITreeMenu)

        ' Build algorithm menu
        gui.AddHeader(0, "Algorithm")

        ' Each lambda is stored, not run: NavigationMenu keeps it in the row's FormFactory column,
        ' and GetOrCreateForm calls it when the row has no form or its form is disposed. So
        ' _model.DataSet is read when the screen opens, not when the menu is built.
        gui.AddScreen(1, "Algorithm Options", Function()
                                                  Return Screens.AlgorithmOptions.CreateForm(_model.DataSet)
                                              End Function)

        ' Build Power Infrastructure
        gui.AddHeader(0, "Power Infrastructure")
        ' Rows are appended in call order, and each level-1 screen becomes a child of the most
        ' recent level-0 header. Each AddHeader call must therefore come before the screens meant
        ' to sit under it.
        gui.AddScreen(1, "Power Lines", Function()
                                            Return Screens.PowerLines.CreateForm(_model.DataSet)
                                        End Function)
        gui.AddScreen(1, "Power Line Capacity Upgrades", Function()
                                                             Return Screens.LineCapacityUpgrades.CreateForm(_model.DataSet)
                                                         End Function)
        gui.AddScreen(1, "Power Sources", Function()
                                              Return Screens.PowerSources.CreateForm(_model.DataSet)
                                          End Function)
        gui.AddScreen(1, "Switches", Function()
                                         Return Screens.Switches.CreateForm(_model.DataSet)
                                     End Function)
        gui.AddScreen(1, "Discrete Generators", Function()
                                                    Return Screens.DiscreteGenerators.CreateForm(_model.DataSet)
                                                End Function)

        ' Build facilities
        gui.AddHeader(0, "Facilities")

        ' This "Facilities" screen row is a level-1 child of the "Facilities" header above; the
        ' shared text does not merge the two rows.
        gui.AddScreen(1, "Facilities", Function()
                                           Return Screens.Facilities.CreateForm(_model.DataSet)
                                       End Function)
        gui.AddScreen(1, "Non-Grid Facilities", Function()
                                                    Return Screens.NonGridFacilities.CreateForm(_model.DataSet)
                                                End Function)
        gui.AddScreen(1, "Variable Effort", Function()
                                                Return Screens.VaryingEffort.CreateForm(_model.DataSet)
                                            End Function)
        ' Build services
        gui.AddHeader(0, "Services")

        gui.AddScreen(1, "Services", Function()
                                         Return Screens.Services.CreateForm(_model.DataSet)
                                     End Function)

        gui.AddScreen(1, "Service Mapping", Function()
                                                Return Screens.ServiceMapping.CreateForm(_model.DataSet)
                                            End Function)

        gui.AddScreen(1, "Per-Block Service Weights", Function()
                                                          Return Screens.PerBlockServiceWeights.CreateForm(_model.DataSet)
                                                      End Function)
        ' Build population blocks form
        gui.AddHeader(0, "Population Blocks")
        gui.AddScreen(1, "Population Blocks", Function()
                                                  Return Screens.PopulationBlocks.CreateForm(_model.DataSet)
                                              End Function)

        ' Build threats form
        gui.AddHeader(0, "Threats")
        ' Threat Profiles is a level-1 screen that also acts as the parent node for the two
        ' level-2 damage screens added after it.
        gui.AddScreen(1, "Threat Profiles", Function()
                                                Return Screens.ThreatProfiles.CreateThreatProfileForm(_model.DataSet)
                                            End Function)

        gui.AddScreen(2, "Facility Damage", Function()
                                                Return Screens.ThreatFacilityDamage.CreateFacilityDamageForm(_model.DataSet)
                                            End Function)
        gui.AddScreen(2, "Power Line Damage", Function()
                                                  Return Screens.ThreatLineDamage.CreateLineDamageForm(_model.DataSet)
                                              End Function)

    End Sub

    ''' <summary>
    ''' Builds the screens for the results menu.
    ''' </summary>
    Public Sub BuildOutputMenu(ByVal gui As ITreeMenu)

        ' Build results screens
        gui.AddHeader(0, "Results")
        ' Results screens receive both the data set and _model.Results, which is read when the
        ' form is created. The results are therefore whatever the model holds at that moment.
        gui.AddScreen(1, "Pareto", Function()
                                       Return Screens.ParetoChart.CreateForm(_model.DataSet, _model.Results)
                                   End Function)
        gui.AddScreen(1, "Solution Table", Function()
                                               Return Screens.ResultsTable.CreateForm(_model.DataSet, _model.Results)
                                           End Function)
        ' Burden Details is given only _model.Results and no data set.
        gui.AddScreen(1, "Burden Details", Function()
                                               Return Screens.BurdenDetail.CreateForm(_model.Results)
                                           End Function)

        ' Build calculator screens
        gui.AddHeader(0, "Calculator Mode")

        ' Although it sits in the output menu, the burden calculator is built from the input data
        ' set alone and receives no results.
        gui.AddScreen(1, "Calculate Burden", Function()
                                                 Return Screens.BurdenCalculatorScreen.CreateForm(_model.DataSet)
                                             End Function)
    End Sub


End Class
