''' <summary>Indicates decision variable type</summary>
Public Enum DecisionDomain As Byte
    ''' <summary>
    ''' Stored as Byte in declaration order, so reordering members changes the number each one
    ''' carries.
    ''' </summary>
    Continuous
    Binary
    [Integer]
End Enum

''' <summary>Comparison sense</summary>
Public Enum ComparisonSense As Byte
    ''' <summary>
    ''' LessEqual is the zero member, so an unset sense means less-or-equal.
    ''' </summary>
    LessEqual
    Equal
    GreaterEqual
End Enum

''' <summary>Direction of optimization</summary>
Public Enum OptimizationSense As Byte
    ''' <summary>
    ''' Minimize is the zero member, so an unset sense means minimization.
    ''' </summary>
    Minimize
    Maximize
End Enum

''' <summary>
''' Values are explicit, so members may be reordered but must not be renumbered. Automatic is
''' zero, so an unset field selects it.
''' </summary>
Public Enum MipVariableSelectionStrategy As Integer
    MinimumInfeasibility = -1
    Automatic = 0
    MaximumInfeasibility = 1
    PseudoCosts = 2
    StrongBranching = 3
    PseudoReducedCosts = 4
End Enum

''' <summary>
''' Down and Up sit as signed values on either side of the zero Automatic.
''' </summary>
Public Enum MipBranchingDirection As Integer
    Down = -1
    Automatic = 0
    Up = 1
End Enum

''' <summary>
''' The numbers in the summaries match the explicit values. Zero is Automatic, so an unset field
''' selects it.
''' </summary>
Public Enum MipStrategy As Integer
    ''' <summary>(0) MIP setting "Automatic": let CPLEX choose, the default. We selected mipEmphasis=0 (automatic) in late 2018 so that if the MIP problem is set up to prove optimality, but has many poor-quality solutions (some feasible, some infeasible), the MIP solver finds a quality solution sooner</summary>
    ''' <remarks>For information on setting MipEmphasis (mipSearchParameter), see http://www.ibm.com/support/knowledgecenter/SSSA5P_12.7.0/ilog.odms.cplex.help/Content/Optimization/Tasks/CPLEX_tuning_tools.htm </remarks>
    Automatic = 0
    ''' <summary>(1) MIP setting "Feasibility": focuses on finding feasible solutions quickly rather than on proving optimality</summary>
    Feasibility = 1
    ''' <summary>(2) MIP setting "Optimality": focuses on proving optimality, may find solution more slowly, may find local optimal only</summary>
    Optimality = 2
    ''' <summary>(3) MIP setting "Best bound": focuses on pushing the best objective bound, which may be more efficient than "optimality" in closing gap, but "feasibility" better at generating feasible solutions quickly. "Best bound" can be useful when trying to close optimality gap on problems with difficulty in finding feasible solutions</summary>
    BestBound = 3
    ''' <summary>(4) MIP setting "Hidden feasibility": focuses on finding feasible solutions that are difficult to find</summary>
    HiddenFeasibility = 4
End Enum

''' <summary>
''' Zero is Automatic, so an unset field selects it. Values 2 and 3 apply only together with
''' MipStrategy.HiddenFeasibility.
''' </summary>
Public Enum NumericalEmphasis As Integer
    ''' <summary>(0) NumericalEmphasis = False: problems with extreme range in non-zero coefficients of constraints can take longer to solve</summary>
    Automatic = 0
    ''' <summary>(1) NumericalEmphasis = True: CPLEX will typically be slower in determining the optimal solution, but will be more numerically stable and may produce feasible solutions in circumstances where it otherwise would not</summary>
    NumericalEmphasis = 1
    ''' <summary>(2) ModerateNumericalEmphasis: only for when running with MipStrategy.HiddenFeasibility, set lower tolerance values and preprocessing limitations (to ensure more robust/numerically stable solutions)</summary>
    ModerateNumericalEmphasis = 2
    ''' <summary>(3) ExtremeNumericalEmphasis: only for when running with MipStrategy.HiddenFeasibility, set lower tolerance values and preprocess limitations, as well as turning off other solution strategies (to ensure more robust/numerically stable solutions, at cost of longer solve times)</summary>
    ExtremeNumericalEmphasis = 3
End Enum
