using Dravotix.ANOMLE.SolverInterface;

namespace Dravotix.ANOMLE.HighsSolver
{
    public partial class HighsSolver
    {
        // A run that ends in one of these statuses leaves no solution to read back.
        private static bool IndicatesNoResults(RunTerminationStatus status)
        {
            switch (status)
            {
                case RunTerminationStatus.Infeasible:
                case RunTerminationStatus.PreProcessingError:
                case RunTerminationStatus.PostProcessingError:
                case RunTerminationStatus.DidNotAttempt:
                case RunTerminationStatus.SolverSetupError:
                    return true;
                default:
                    return false;
            }
        }
    }
}
