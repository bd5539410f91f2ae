// Stand-in for the managed HiGHS binding (namespace Highs): only the members that Dravotix.ANOMLE.HighsSolver
// calls, each a thin P/Invoke of the HiGHS C API in the real native library libhighs.
using System;
using System.Runtime.InteropServices;

namespace Highs
{
    public enum HighsStatus { kError = -1, kOk = 0, kWarning = 1 }

    /// <summary>
    /// Only continuous and integer are declared here, while the HiGHS binding also has
    /// semi-continuous, semi-integer and implicit-integer kinds.
    /// </summary>
    public enum HighsIntegrality { kContinuous = 0, kInteger = 1 }

    public enum HighsObjectiveSense { kMinimize = 1, kMaximize = -1 }

    public enum HighsModelStatus
    {
        kNotset = 0, kLoadError, kModelError, kPresolveError, kSolveError, kPostsolveError, kModelEmpty,
        kOptimal, kInfeasible, kUnboundedOrInfeasible, kUnbounded, kObjectiveBound, kObjectiveTarget,
        kTimeLimit, kIterationLimit, kUnknown, kSolutionLimit, kInterrupt
    }

    public class HighsSolution
    {
        public double[] colvalue, coldual, rowvalue, rowdual;

        public HighsSolution(double[] colvalue, double[] coldual, double[] rowvalue, double[] rowdual)
        {
            this.colvalue = colvalue;
            this.coldual = coldual;
            this.rowvalue = rowvalue;
            this.rowdual = rowdual;
        }
    }

    public class SolutionInfo
    {
        public double ObjectiveValue;
        public double MipGap;
    }

    public class HighsLpSolver : IDisposable
    {
        const string Lib = "highs";

        [DllImport(Lib)] static extern IntPtr Highs_create();
        [DllImport(Lib)] static extern void Highs_destroy(IntPtr h);
        [DllImport(Lib)] static extern int Highs_run(IntPtr h);
        [DllImport(Lib)] static extern int Highs_setDoubleOptionValue(IntPtr h, string option, double value);
        [DllImport(Lib)] static extern int Highs_setIntOptionValue(IntPtr h, string option, int value);
        [DllImport(Lib)] static extern int Highs_setStringOptionValue(IntPtr h, string option, string value);
        [DllImport(Lib)] static extern int Highs_addCol(IntPtr h, double cost, double lower, double upper, int nnz, int[] index, double[] value);
        [DllImport(Lib)] static extern int Highs_addRow(IntPtr h, double lower, double upper, int nnz, int[] index, double[] value);
        [DllImport(Lib)] static extern int Highs_changeColsIntegralityByRange(IntPtr h, int from, int to, int[] integrality);
        [DllImport(Lib)] static extern int Highs_deleteRowsByRange(IntPtr h, int from, int to);
        [DllImport(Lib)] static extern int Highs_clearModel(IntPtr h);
        [DllImport(Lib)] static extern int Highs_clearSolver(IntPtr h);
        [DllImport(Lib)] static extern int Highs_changeColCost(IntPtr h, int col, double cost);
        [DllImport(Lib)] static extern int Highs_changeObjectiveSense(IntPtr h, int sense);
        [DllImport(Lib)] static extern int Highs_setSolution(IntPtr h, double[] colValue, double[] rowValue, double[] colDual, double[] rowDual);
        [DllImport(Lib)] static extern int Highs_getSolution(IntPtr h, double[] colValue, double[] colDual, double[] rowValue, double[] rowDual);
        [DllImport(Lib)] static extern int Highs_getModelStatus(IntPtr h);
        [DllImport(Lib)] static extern int Highs_getNumCol(IntPtr h);
        [DllImport(Lib)] static extern int Highs_getNumRow(IntPtr h);
        [DllImport(Lib)] static extern double Highs_getObjectiveValue(IntPtr h);
        [DllImport(Lib)] static extern int Highs_getDoubleInfoValue(IntPtr h, string info, out double value);

        IntPtr _h = Highs_create();

        public HighsStatus run() => (HighsStatus)Highs_run(_h);
        public HighsStatus setDoubleOptionValue(string option, double value) => (HighsStatus)Highs_setDoubleOptionValue(_h, option, value);
        public HighsStatus setIntOptionValue(string option, int value) => (HighsStatus)Highs_setIntOptionValue(_h, option, value);
        public HighsStatus setStringOptionValue(string option, string value) => (HighsStatus)Highs_setStringOptionValue(_h, option, value);
        public HighsStatus addCol(double cost, double lower, double upper, int[] indices, double[] values) => (HighsStatus)Highs_addCol(_h, cost, lower, upper, indices.Length, indices, values);
        public HighsStatus addRow(double lower, double upper, int[] indices, double[] values) => (HighsStatus)Highs_addRow(_h, lower, upper, indices.Length, indices, values);
        public HighsStatus changeColsIntegralityByRange(int from, int to, HighsIntegrality[] integrality) =>
            (HighsStatus)Highs_changeColsIntegralityByRange(_h, from, to, Array.ConvertAll(integrality, i => (int)i));
        public HighsStatus deleteRowsByRange(int from, int to) => (HighsStatus)Highs_deleteRowsByRange(_h, from, to);
        public HighsStatus clearModel() => (HighsStatus)Highs_clearModel(_h);
        public HighsStatus clearSolver() => (HighsStatus)Highs_clearSolver(_h);
        public HighsStatus changeColCost(int col, double cost) => (HighsStatus)Highs_changeColCost(_h, col, cost);
        public HighsStatus changeObjectiveSense(HighsObjectiveSense sense) => (HighsStatus)Highs_changeObjectiveSense(_h, (int)sense);
        public HighsStatus setSolution(HighsSolution s) => (HighsStatus)Highs_setSolution(_h, s.colvalue, s.rowvalue, s.coldual, s.rowdual);
        public HighsModelStatus GetModelStatus() => (HighsModelStatus)Highs_getModelStatus(_h);

        public HighsSolution getSolution()
        {
            int nc = Highs_getNumCol(_h), nr = Highs_getNumRow(_h);
            var s = new HighsSolution(new double[nc], new double[nc], new double[nr], new double[nr]);
            Highs_getSolution(_h, s.colvalue, s.coldual, s.rowvalue, s.rowdual);
            return s;
        }

        /// <summary>
        /// Only the objective value and the MIP gap are read here, while the HiGHS binding's
        /// getInfo also fills iteration counts and other solve statistics.
        /// </summary>
        public SolutionInfo getInfo()
        {
            var info = new SolutionInfo { ObjectiveValue = Highs_getObjectiveValue(_h) };
            Highs_getDoubleInfoValue(_h, "mip_gap", out info.MipGap);
            return info;
        }

        public void Dispose()
        {
            if (_h != IntPtr.Zero) Highs_destroy(_h);
            _h = IntPtr.Zero;
        }
    }
}
