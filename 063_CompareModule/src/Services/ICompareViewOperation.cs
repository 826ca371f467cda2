/*
 * Defines an operation that changes one named channel of an analysis test document.
 */
using Meltazo.Calibration.Valrevia.Model.Test;

namespace CompareModule.Services
{
    public interface ICompareViewOperation
    {
        void Apply(AnalysisTestDocument test, string channelName);
    }
}
