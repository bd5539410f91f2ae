' Supplies the model an optimization run works on, via one parameterless call.
Imports Dravotix.ReNCAT.Model

Public Interface IModelProvider
    Function GetModel() As Model.Model
End Interface
