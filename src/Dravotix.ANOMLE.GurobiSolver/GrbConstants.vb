''' <summary>
''' Holds the solver's variable-type, constraint-sense, objective-sense, status and callback codes
''' as shared fields that the rest of the solver code can read by name. None of the values are
''' written in the source; the shared constructor fills every field once by asking the bridge's
''' VersionCompatibility helpers for the constant with a given name. Char and objective-sense codes
''' come from name-only lookups. Status and callback codes are read as integer fields of the
''' Gurobi.GRB.Status and Gurobi.GRB.Callback types.
''' </summary>
Friend Class GrbConstants
    ''' <summary>
    ''' Variable-type codes; INTEGER is bracketed because Integer is a Visual Basic keyword.
    ''' </summary>
    Public Shared [INTEGER] As Char
    Public Shared BINARY As Char
    Public Shared CONTINUOUS As Char
    ''' <summary>
    ''' Constraint sense codes, stored as Char like the variable types.
    ''' </summary>
    Public Shared LESS_EQUAL As Char
    Public Shared EQUAL As Char
    Public Shared GREATER_EQUAL As Char

    ''' <summary>
    ''' Objective sense codes, fetched as integers rather than chars.
    ''' </summary>
    Public Shared MINIMIZE As Integer
    Public Shared MAXIMIZE As Integer

    ''' <summary>
    ''' Model status codes, read as fields of Gurobi.GRB.Status.
    ''' </summary>
    Public Shared Status_OPTIMAL As Integer
    Public Shared Status_TIME_LIMIT As Integer
    Public Shared Status_INTERRUPTED As Integer
    Public Shared Status_INF_OR_UNBD As Integer
    Public Shared Status_INFEASIBLE As Integer

    ''' <summary>
    ''' MIPSOL and MIP are callback where-codes; the OBJBST and OBJBND fields are the codes queried
    ''' under each.
    ''' </summary>
    Public Shared Callback_MIPSOL As Integer
    Public Shared Callback_MIPSOL_OBJBST As Integer
    Public Shared Callback_MIPSOL_OBJBND As Integer

    Public Shared Callback_MIP As Integer
    Public Shared Callback_MIP_OBJBND As Integer
    Public Shared Callback_MIP_OBJBST As Integer

    Public Shared Callback_MESSAGE As Integer
    Public Shared Callback_MSG_STRING As Integer

    ''' <summary>
    ''' Runs once, before the first access to any shared field. If any lookup throws, the type fails
    ''' to initialize, and every later access raises TypeInitializationException.
    ''' </summary>
    Shared Sub New()
        [INTEGER] = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetGrbCharConstant("INTEGER")
        BINARY = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetGrbCharConstant("BINARY")
        CONTINUOUS = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetGrbCharConstant("CONTINUOUS")
        LESS_EQUAL = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetGrbCharConstant("LESS_EQUAL")
        EQUAL = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetGrbCharConstant("EQUAL")
        GREATER_EQUAL = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetGrbCharConstant("GREATER_EQUAL")

        MINIMIZE = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetGrbIntConstant("MINIMIZE")
        MAXIMIZE = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetGrbIntConstant("MAXIMIZE")

        ' The Type is fetched once and reused, so each lookup only needs a field name.
        Dim statusType As Type = GetType(Gurobi.GRB.Status)
        Status_OPTIMAL = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetIntegerFieldValue(statusType, "OPTIMAL")
        Status_TIME_LIMIT = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetIntegerFieldValue(statusType, "TIME_LIMIT")
        Status_INTERRUPTED = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetIntegerFieldValue(statusType, "INTERRUPTED")
        Status_INF_OR_UNBD = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetIntegerFieldValue(statusType, "INF_OR_UNBD")
        Status_INFEASIBLE = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetIntegerFieldValue(statusType, "INFEASIBLE")

        Dim callbackType As Type = GetType(Gurobi.GRB.Callback)
        Callback_MIPSOL = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetIntegerFieldValue(callbackType, "MIPSOL")
        Callback_MIPSOL_OBJBST = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetIntegerFieldValue(callbackType, "MIPSOL_OBJBST")
        Callback_MIPSOL_OBJBND = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetIntegerFieldValue(callbackType, "MIPSOL_OBJBND")

        Callback_MIP = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetIntegerFieldValue(callbackType, "MIP")
        Callback_MIP_OBJBND = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetIntegerFieldValue(callbackType, "MIP_OBJBND")
        Callback_MIP_OBJBST = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetIntegerFieldValue(callbackType, "MIP_OBJBST")

        ' Message callback where-code and the code for reading its text.
        Callback_MESSAGE = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetIntegerFieldValue(callbackType, "MESSAGE")
        Callback_MSG_STRING = Dravotix.BELVITRA.GurobiBridge.VersionCompatibility.GetIntegerFieldValue(callbackType, "MSG_STRING")
    End Sub

End Class
