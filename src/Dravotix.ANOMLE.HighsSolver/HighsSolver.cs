/*
 * Adapts the ISolver interface to the HiGHS linear and mixed-integer solver held in _h.
 * InitializeOptimizationSeries creates the HiGHS instance and InitializeRun sets its options;
 * decision variables then become HiGHS columns and constraints become rows. Permanent rows must
 * come before removeable ones, so the removeable ones always form a tail that
 * ClearRemoveableConstraints can delete by range. SetObjective writes column costs and keeps the
 * constant term locally. Solve passes the values in _varVals as a start, runs HiGHS, and copies
 * the column values back into _varVals, which Evaluate reads; _varVals therefore holds start
 * values before the first successful solve and the latest solution after it.
 */
using Highs;
using Dravotix.ANOMLE.SolverInterface;
using System;
using System.IO;
using System.Collections.Generic;
using System.Linq;

namespace Dravotix.ANOMLE.HighsSolver
{
    public partial class HighsSolver : ISolver
    {
        bool disposedValue;

        /// <summary>
        /// Owned by this object: Dispose disposes it, including a writer handed to
        /// InitializeOptimizationSeries.
        /// </summary>
        TextWriter _out;

        /// <summary>
        /// Null until InitializeOptimizationSeries runs; every model-building and solving method
        /// dereferences it, so they must be called after that.
        /// </summary>
        HighsLpSolver _h;

        /// <summary>
        /// One entry per HiGHS column, in column order, so a position here is the variable index
        /// used by expressions and by Evaluate.
        /// </summary>
        List<double> _varVals;

        /// <summary>
        /// Permanent rows occupy HiGHS rows 0 to _permConstraintCount - 1, and removeable rows
        /// follow directly after them.
        /// </summary>
        int _permConstraintCount;
        int _removeableConstraintCount;

        /// <summary>
        /// HiGHS gets only the column costs, so Solve adds this constant back onto the objective
        /// and bound it reports.
        /// </summary>
        double _objectiveNumericTerm;
        OptimizationSense _objectiveSense;

        bool _hasResults;

        public HighsSolver()
        {
            disposedValue = false;
            _out = TextWriter.Null;
            _h = null;
            _varVals = new List<double>();
            _permConstraintCount = 0;
            _removeableConstraintCount = 0;
            _hasResults = false;
        }

        public event ISolver.ProgressUpdateEventHandler ProgressUpdate;

        public bool HasResults { get => _hasResults; }

        public bool InitializeOptimizationSeries(TextWriter output_stream)
        {
            // A null stream becomes TextWriter.Null so Dispose can dispose _out without a null
            // check.
            _out = output_stream ?? TextWriter.Null;

            _h = new HighsLpSolver();

            return true;
        }

        public bool InitializeRun(PhaseControlParameters parameters)
        {
            _h.setDoubleOptionValue("mip_rel_gap", parameters.TargetGap);
            _h.setDoubleOptionValue("time_limit", parameters.TimeLimitSeconds);
            _h.setIntOptionValue("random_seed", parameters.RandomSeed);
            // Parallel mode is turned off below two cores, e.g. NumOfCores 1 gives parallel off
            // with one thread, and 4 gives parallel on with four threads.
            _h.setStringOptionValue("parallel", (parameters.NumOfCores < 2) ? "off" : "on");
            _h.setIntOptionValue("threads", parameters.NumOfCores);
            _h.setDoubleOptionValue("primal_feasibility_tolerance", parameters.FeasibilityTolerance);

            return true;
        }

        public void DecisionVariablesBegin(int expectedVariableCount) { }       

        public void AddDecisionVariable(DecisionDomain domain, string name, double lower_bound, double upper_bound, double start_value)
        {
            // The new column's HiGHS index equals the count before adding, because columns are
            // only added here and only removed by ClearModel, which also empties _varVals.
            int newVarIdx = _varVals.Count;

            // Binary bounds are clamped into 0 to 1, e.g. -5 to 10 becomes 0 to 1; integrality is
            // set on the next call.
            if (domain == DecisionDomain.Binary) { lower_bound = Math.Max(lower_bound, 0); upper_bound = Math.Min(upper_bound, 1); }
            // The column starts with zero cost and no coefficients; rows supply coefficients and
            // SetObjective supplies the cost.
            _h.addCol(0, lower_bound, upper_bound, Array.Empty<int>(), Array.Empty<double>());
            _h.changeColsIntegralityByRange(newVarIdx, newVarIdx, 
                new[] { DomainToHighs(domain) });
            
            // A start value of double.MaxValue for any variable makes Solve pass no start for all
            // of them.
            _varVals.Add(start_value);
        }
        
        public void DecisionVariablesEnd() { }

        public void ConstraintsBegin() { }

        /// <summary>
        /// Rewrites the constraint as (left vars - right vars) &gt;= right constant - left
        /// constant, after swapping sides for &lt;=. Example: 2x + 3 &lt;= y + 7 becomes y - 2x
        /// &gt;= -4, a row with lower bound -4 and upper bound infinity; Equal uses -4 for both
        /// bounds. Any sense other than LessEqual or Equal is treated as &gt;=.
        /// </summary>
        private void AddConstraintToHighs(ILinearExpression left, ComparisonSense sense, ILinearExpression right)
        {
            if (sense == ComparisonSense.LessEqual)
            {
                sense = ComparisonSense.GreaterEqual;
                ILinearExpression tmp = left;
                left = right;
                right = tmp;
            }

            Dictionary<int, double> combinedVarCoeffs = new Dictionary<int, double>(left.VariableCoefficients.Count());
            foreach (var kvp in left.VariableCoefficients)
            {
                // Dictionary.Add throws if left lists the same variable twice.
                combinedVarCoeffs.Add(kvp.Key, kvp.Value);
            }
            foreach (var kvp in right.VariableCoefficients)
            {
                if (combinedVarCoeffs.ContainsKey(kvp.Key))
                {
                    // A variable on both sides gets the difference, which may be zero and is still
                    // passed to HiGHS.
                    combinedVarCoeffs[kvp.Key] -= kvp.Value;
                }
                else
                {
                    combinedVarCoeffs.Add(kvp.Key, -kvp.Value);
                }
            }
            double rhsConstant = right.NumericTerm - left.NumericTerm;

            _h.addRow(rhsConstant, 
                (sense == ComparisonSense.Equal) ? rhsConstant : double.PositiveInfinity,
                combinedVarCoeffs.Keys.ToArray(),
                combinedVarCoeffs.Values.ToArray());
        }

        public void AddConstraint(ILinearExpression left, ComparisonSense sense, ILinearExpression right)
        {
            // Once removeable rows exist, a permanent row would land after them and be deleted by
            // ClearRemoveableConstraints, so it is refused.
            if (_removeableConstraintCount > 0)
            {
                throw new InvalidOperationException("Adding a non-removeable constraint is not allowed when removeable constraints are present");
            }

            AddConstraintToHighs(left, sense, right);

            // checked makes an overflowing count throw OverflowException instead of wrapping.
            checked { ++_permConstraintCount; }
        }

        public void AddPowerConstraint(int resultVarIndex, int powerVarIndex, double power, string options)
        {
            throw new NotImplementedException("Power constraints not supported when using the HiGHS solver");
        }

        public void ConstraintsEnd() { }

        public void RemoveableConstraintsBegin() { }

        public void AddRemoveableConstraint(ILinearExpression left, ComparisonSense sense, ILinearExpression right)
        {
            AddConstraintToHighs(left, sense, right);

            checked { ++_removeableConstraintCount; }
        }

        public void RemoveableConstraintsEnd() { }

        public void ClearRemoveableConstraints()
        {
            if (_removeableConstraintCount > 0)
            {
                // Deletes the tail rows, e.g. 3 permanent and 2 removeable rows delete rows 3 to
                // 4; the zero-count guard avoids a range that ends before it starts.
                _h.deleteRowsByRange(_permConstraintCount, checked(_permConstraintCount + _removeableConstraintCount - 1));
                _removeableConstraintCount = 0;
            }
        }

        public void ClearModel()
        {
            // The objective sense and constant are not reset here; SetObjective overwrites them.
            _h.clearModel();
            _removeableConstraintCount = 0;
            _permConstraintCount = 0;
            _varVals.Clear();
        }

        public void ShutdownRun()
        {
            _h.clearSolver();
        }

        public void ShutdownOptimizationSeries()
        {
            // _h itself survives; only Dispose releases it.
            ShutdownRun();
            ClearModel();
        }

        public void AbortSolve()
        {
            throw new NotImplementedException();
        }

        public bool SetObjective(ILinearExpression objectiveExpr, OptimizationSense sense)
        {
            // Every cost is zeroed first so variables missing from the new objective don't keep a
            // cost from an earlier one.
            for (int i = 0; i < _varVals.Count; ++i)
            {
                _h.changeColCost(i, 0);
            }
            foreach (var kvp in objectiveExpr.VariableCoefficients)
            {
                _h.changeColCost(kvp.Key, kvp.Value);
            }
            _h.changeObjectiveSense(ObjSenseToHighs(sense));

            _objectiveSense = sense;
            _objectiveNumericTerm = objectiveExpr.NumericTerm;

            return true;
        }

        public SolverResult Solve()
        {
            SolverResult result;
            // After a successful solve _varVals holds that solution, so the next solve starts from
            // the last result.
            HighsSolution highsSolution = new HighsSolution(_varVals.ToArray(), null, null, null);
            // Double.MaxValue means no start value was given; HiGHS then gets no start at all.
            if (!_varVals.Contains(double.MaxValue)) _h.setSolution(highsSolution);
            // The run status reports whether HiGHS itself failed, while the model status below
            // says how the optimization ended.
            HighsStatus status = _h.run();
            HighsModelStatus resultStatus = _h.GetModelStatus();
            RunTerminationStatus terminationStatus = HighsToTerminationStatus(resultStatus);

            var solutionInfo = _h.getInfo();

            // On failure _varVals is left as it was, so Evaluate still returns the earlier values.
            // A run stopped before any feasible solution has an infinite objective and nothing to read.
            if (status == HighsStatus.kError || IndicatesNoResults(terminationStatus) || double.IsInfinity(solutionInfo.ObjectiveValue))
            {
                // If HiGHS result status indicates error, return empty result
                _hasResults = false;
                result = new SolverResult
                {
                    HasResults = false,
                    TerminationStatus = terminationStatus,
                };
            }
            else
            {
                HighsSolution newSolution = _h.getSolution();
                // On a column count mismatch _varVals keeps its earlier values and the exception
                // reaches the caller.
                if (newSolution.colvalue.Length != _varVals.Count)
                {
                    _hasResults = false;
                    throw new InvalidDataException("Data returned from the solver did not have the expected format");
                }
                _varVals.Clear();
                _varVals.AddRange(newSolution.colvalue);
                _hasResults = true;

                double objectiveValue = solutionInfo.ObjectiveValue + _objectiveNumericTerm;
                // HiGHS reports a relative gap. Whether the bound lies above or below the
                // objective depends on the sense and on the sign of HiGHS's own objective, the one the gap scales.
                int lowerBoundRelDir = (solutionInfo.ObjectiveValue > 0) == (_objectiveSense == OptimizationSense.Maximize) ? 1 : -1;
                // Example: minimizing with a HiGHS objective of 100, gap 0.05 and constant 10
                // gives direction -1, bound 0.95 * 100 + 10 = 105, objective 110, and final gap 5
                // / 110, about 0.045.
                double finalBestBound = (1 + solutionInfo.MipGap * lowerBoundRelDir) * solutionInfo.ObjectiveValue + _objectiveNumericTerm;
                double finalGap = Math.Min(
                    Math.Abs(finalBestBound - objectiveValue) / Math.Max(1e-10, Math.Abs(objectiveValue)),
                    Double.MaxValue);

                result = new SolverResult
                {
                    TerminationStatus = terminationStatus,
                    HasResults = _hasResults,
                    FinalObjectiveValue = objectiveValue,
                    FinalGap = finalGap,
                    FinalBestBound = finalBestBound,
                };
            }

            return result;
        }

        public double Evaluate(int variableIndex)
        {
            // Returns the start value before any successful solve; an index outside the variables
            // throws.
            return _varVals[variableIndex];
        }

        private HighsIntegrality DomainToHighs(DecisionDomain domain)
        {
            switch (domain)
            {
                case DecisionDomain.Binary:
                // Binary maps to integer. Its 0 to 1 range comes from the clamp in AddDecisionVariable.
                case DecisionDomain.Integer:
                    return HighsIntegrality.kInteger;
                default:
                    return HighsIntegrality.kContinuous;
            }
        }

        private HighsObjectiveSense ObjSenseToHighs(OptimizationSense sense)
        {
            return (sense == OptimizationSense.Maximize) ? HighsObjectiveSense.kMaximize : HighsObjectiveSense.kMinimize;
        }

        private RunTerminationStatus HighsToTerminationStatus(HighsModelStatus modelStatus)
        {
            // Stops at an objective bound or target count as Optimal, unbounded results count as
            // Infeasible, and any status not listed maps to PostProcessingError.
            switch(modelStatus)
            {
                case HighsModelStatus.kOptimal:
                case HighsModelStatus.kObjectiveBound:
                case HighsModelStatus.kObjectiveTarget:
                    return RunTerminationStatus.Optimal;
                case HighsModelStatus.kTimeLimit:
                    return RunTerminationStatus.TimeLimit;
                case HighsModelStatus.kNotset:
                case HighsModelStatus.kLoadError:
                case HighsModelStatus.kModelError:
                case HighsModelStatus.kPresolveError:
                case HighsModelStatus.kModelEmpty:
                    return RunTerminationStatus.PreProcessingError;
                case HighsModelStatus.kPostsolveError:
                    return RunTerminationStatus.PostProcessingError;
                case HighsModelStatus.kSolveError:
                    return RunTerminationStatus.SolverSetupError;
                case HighsModelStatus.kInfeasible:
                case HighsModelStatus.kUnboundedOrInfeasible:
                case HighsModelStatus.kUnbounded:
                    return RunTerminationStatus.Infeasible;
                case HighsModelStatus.kInterrupt:
                    return RunTerminationStatus.ManualInterrupt;
                default:
                    return RunTerminationStatus.PostProcessingError;
            }
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                // _h and _out are disposed only on an explicit Dispose; the fields are nulled
                // either way, so any later call that uses them throws.
                if (disposing)
                {
                    _h?.Dispose();

                    _out.Dispose();
                }

                _h = null;
                _out = null;
                _varVals = null;

                disposedValue = true;
            }
        }
        
        public void Dispose()
        {
            // Do not change this code. Put cleanup code in 'Dispose(bool disposing)' method
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
    }
}
