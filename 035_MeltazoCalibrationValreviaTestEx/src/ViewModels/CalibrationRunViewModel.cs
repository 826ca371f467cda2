/*
 * Holds one calibration run's number, name and direction for display. It also keeps a selection
 * flag that raises change notification, so bound views can track which runs are picked.
 */
using Microsoft.Practices.Prism.Mvvm;

namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    public class CalibrationRunViewModel : BindableBase
    {
        public CalibrationRunViewModel(int num, bool forwardDir, string runName)
        {
            ForwardDirection = forwardDir;
            RunNumber = num;
            RunName = runName;
        }        

        public bool ForwardDirection { get; set; }

        private bool m_selected = false;
        public bool IsSelected
        {
            get { return m_selected; }
            set
            {
                m_selected = value;
                // The notification is raised on every set, even when the value is unchanged.
                this.OnPropertyChanged("IsSelected");
            }
        }
        public string RunName { get; set; }

        public int RunNumber { get; set; }

        public override string ToString()
        {
            // For example, RunName "Run", RunNumber 3 and a forward direction give "Run3 (+)", and
            // the reverse direction gives "Run3 (-)".
            string runName = RunName + RunNumber + " ";
            if (ForwardDirection)
            {
                runName += "(+)";
            }
            else
            {
                runName += "(-)";
            }
            return runName;
        }
    }
}
