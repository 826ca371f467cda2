namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    /// <summary>
    /// Busy window shown by the ShowBusyService while a task runs.
    /// </summary>
    public partial class ProgressWindow
    {
        public ProgressWindow()
        {
            InitializeComponent();
        }

        public string WindowTitle
        {
            get { return TitleText.Text; }
            set { TitleText.Text = value; }
        }
    }
}
