namespace Meltazo.Calibration.Jalvifen.Views.XM60
{
    using System.Windows;
    using System.Diagnostics.CodeAnalysis;
    using System.Windows.Input;

    /// <summary>
    /// Interaction logic for SignDetectionProgressView.xaml
    /// </summary>
    public class SignDetectionProgressView : Window, System.Windows.Markup.IComponentConnector
    {
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        internal System.Windows.Controls.TextBlock CaptionText;

        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        internal System.Windows.Controls.TextBlock AxisMoveInstruction;

        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        internal System.Windows.Controls.DataGrid m_targetsTable;

        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        internal System.Windows.Controls.TextBlock AxisToggleInstruction;

        private bool _contentLoaded;

        public SignDetectionProgressView(DisplaySignDetectionProgressViewModel displaySignDetectionProgress)
        {
            InitializeComponent();
            this.DataContext = displaySignDetectionProgress;
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
        {
            base.OnRenderSizeChanged(sizeInfo);

            if (sizeInfo.HeightChanged)
            {
                this.Top = this.Top + ((sizeInfo.PreviousSize.Height - sizeInfo.NewSize.Height) / 2);
            }

            if (sizeInfo.WidthChanged)
            {
                this.Left = this.Left + ((sizeInfo.PreviousSize.Width - sizeInfo.NewSize.Width) / 2);
            }
        }

        private void ContentControl_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            this.DragMove();
        }

        public void InitializeComponent()
        {
            if (_contentLoaded)
            {
                return;
            }
            _contentLoaded = true;
            System.Uri resourceLocater = new System.Uri("/Capture;component/views/xm60/signdetectionprogressview.xaml", System.UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocater);
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        [System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")]
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        internal System.Delegate _CreateDelegate(System.Type delegateType, string handler)
        {
            return System.Delegate.CreateDelegate(delegateType, this, handler);
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")]
        [System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")]
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        void System.Windows.Markup.IComponentConnector.Connect(int connectionId, object target)
        {
            switch (connectionId)
            {
            case 1:
                ((System.Windows.Shapes.Rectangle)(target)).MouseLeftButtonDown += new MouseButtonEventHandler(this.ContentControl_MouseLeftButtonDown);
                return;
            case 2:
                this.CaptionText = ((System.Windows.Controls.TextBlock)(target));
                return;
            case 3:
                this.AxisMoveInstruction = ((System.Windows.Controls.TextBlock)(target));
                return;
            case 4:
                this.m_targetsTable = ((System.Windows.Controls.DataGrid)(target));
                return;
            case 5:
                this.AxisToggleInstruction = ((System.Windows.Controls.TextBlock)(target));
                return;
            }
            this._contentLoaded = true;
        }
    }
}
