/*
 * Wraps an ITest with display text for its name, run count and target count, built from localised
 * labels. The constructor reads both counts once from the test's method target info and composes a
 * multi-line Description. TargetInfoDesription rebuilds a one-line summary from those stored
 * counts on every read. If the test passed in is null, DiagonalTest, TestName and Description stay
 * null and both counts stay zero.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Entities
{
    public class DiagonalTestInfo
    {
        public readonly ITest DiagonalTest;

        public string TestName {
            get;
            set;
        }

        public string DiagonalName {
            get;
            set;
        }

        private int m_targetCount;
        private int m_runCount;

        /// <summary>
        /// With 3 runs and 5 targets this yields the runs label, " : 3 ,", the targets label, then
        /// " : 5".
        /// </summary>
        public string TargetInfoDesription {
            get {
                return LocalisedResourceService.Instance.GetString("LblRuns") + " : " + m_runCount.ToString() + " ," +
                       LocalisedResourceService.Instance.GetString("LblTargets") + " : " + m_targetCount.ToString();
            }
        }

        public string Description {
            get;
            set;
        }

        public DiagonalTestInfo(ITest diagonalTest)
        {
            if (diagonalTest != null) {
                string description = string.Empty;
                DiagonalTest = diagonalTest;
                TestName = diagonalTest.TestDoc.Name;
                m_targetCount = diagonalTest.TestDoc.Method.TargetInfo.NumberOfTargets;
                m_runCount = diagonalTest.TestDoc.Method.TargetInfo.NumberOfRuns;

                // Only the Test label is trimmed, and every line, including the last, ends in a
                // newline.
                description += LocalisedResourceService.Instance.GetString("Test").Trim() + " : " + TestName + "\n";
                description += LocalisedResourceService.Instance.GetString("LblRuns") + " : " + m_runCount + "\n";
                description += LocalisedResourceService.Instance.GetString("LblTargets") + " : " + m_targetCount + "\n";
                Description = description;
            }
        }
    }
}
