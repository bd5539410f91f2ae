// Stand-in for the Gurobi .NET library (assembly gurobi95.netstandard20): only the types and members
// that Dravotix.BELVITRA.GurobiBridge and Dravotix.ANOMLE.GurobiSolver call. No licence can be found on this machine, so
// new GRBEnv() always throws GRBException; without an environment no model can be built.
using System;

namespace Gurobi
{
    public class GRBException : Exception
    {
        public GRBException(string message) : base(message) { }
    }

    public static class GRB
    {
        public const char CONTINUOUS = 'C', BINARY = 'B', INTEGER = 'I';
        public const char LESS_EQUAL = '<', GREATER_EQUAL = '>', EQUAL = '=';
        public const int MINIMIZE = 1, MAXIMIZE = -1;
        public const int VERSION_MAJOR = 9, VERSION_MINOR = 5, VERSION_TECHNICAL = 0;

        public static class Status
        {
            public const int OPTIMAL = 2, INFEASIBLE = 3, INF_OR_UNBD = 4, UNBOUNDED = 5, TIME_LIMIT = 9, INTERRUPTED = 11;
        }

        public static class Callback
        {
            public const int MIP = 3, MIPSOL = 4, MESSAGE = 6;
            public const int MIP_OBJBST = 3000, MIP_OBJBND = 3001, MIPSOL_OBJBST = 4001, MIPSOL_OBJBND = 4002, MSG_STRING = 6001;
        }
    }

    public class GRBEnv : IDisposable
    {
        public GRBEnv() { throw new GRBException("No Gurobi license found"); }
        public int LogToConsole { get; set; }
        public int VarBranch { get; set; }
        public void Release() { }
        public void Dispose() { }
    }

    public class GRBParameters
    {
        public int LogToConsole, VarBranch, Threads, MIPFocus, NumericFocus, BranchDir, Seed;
        public double TimeLimit, MIPGap, NodefileStart, FeasibilityTol;
        public string NodefileDir;
    }

    public class GRBVar
    {
        public double Start { get; set; }
        public double X { get; }
    }

    public class GRBConstr { }

    public class GRBLinExpr
    {
        public void AddConstant(double c) { }
        /// <summary>
        /// The term is dropped, so every expression stays empty, unlike Gurobi, which accumulates
        /// coefficient-variable pairs.
        /// </summary>
        public void AddTerm(double coeff, GRBVar v) { }
    }

    public abstract class GRBCallback
    {
        protected int where;
        protected abstract void Callback();
        /// <summary>
        /// Both info getters always throw here, even when called from inside a callback, where
        /// Gurobi returns the requested progress value or message.
        /// </summary>
        protected double GetDoubleInfo(int what) => throw new GRBException("Not in a callback");
        protected string GetStringInfo(int what) => throw new GRBException("Not in a callback");
        protected void Abort() { }
    }

    // A model needs an environment, and no environment can be had without a licence.
    public class GRBModel : IDisposable
    {
        readonly GRBEnv _env;
        public GRBModel(GRBEnv env) { _env = env ?? throw new GRBException("No Gurobi environment"); }
        public GRBParameters Parameters { get; } = new GRBParameters();
        public GRBEnv GetEnv() => _env;
        public void SetCallback(GRBCallback cb) { }
        public GRBVar AddVar(double lb, double ub, double obj, char type, string name) => new GRBVar();
        public GRBConstr AddConstr(GRBLinExpr lhs, char sense, GRBLinExpr rhs, string name) => new GRBConstr();
        public void AddGenConstrPow(GRBVar x, GRBVar y, double a, string name, string options) { }
        public void Remove(GRBConstr c) { }
        public void SetObjective(GRBLinExpr expr, int sense) { }
        public void Update() { }
        /// <summary>
        /// Nothing is solved here, so Status, ObjVal, ObjBound, MIPGap and SolCount keep their
        /// default of 0, whereas Gurobi sets them after optimizing.
        /// </summary>
        public void Optimize() { }
        public void Reset() { }
        public void Dispose() { }
        public int Status { get; }
        public double ObjVal { get; }
        public double ObjBound { get; }
        public double MIPGap { get; }
        public int SolCount { get; }
    }
}
