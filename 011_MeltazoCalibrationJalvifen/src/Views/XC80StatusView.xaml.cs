namespace Meltazo.Calibration.Jalvifen.Views
{
    using Meltazo.Calibration.Jalvifen.ViewModels;
    using System.Diagnostics.CodeAnalysis;
    using System.Windows.Controls;
    
    public class XC80StatusView : UserControl, System.Windows.Markup.IComponentConnector
    {
        public XC80StatusView(MonitorXC80ViewModel viewModel)
        {
            InitializeComponent();
            this.DataContext = viewModel;
        }
        
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        internal System.Windows.Controls.Expander XC80Expander;
        
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        internal System.Windows.Controls.ColumnDefinition colIcon;
        
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        internal System.Windows.Controls.ColumnDefinition colGap1;
        
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        internal System.Windows.Controls.ColumnDefinition colMain;
        
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        internal System.Windows.Controls.ColumnDefinition colGap2;
        
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        internal System.Windows.Controls.ColumnDefinition colUnits;
        
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        internal System.Windows.Controls.RowDefinition rowImage1;
        
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        internal System.Windows.Controls.RowDefinition rowItem1;
        
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        internal System.Windows.Controls.RowDefinition rowItem2;
        
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        internal System.Windows.Controls.RowDefinition rowItem3;
        
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        internal System.Windows.Controls.RowDefinition rowImage2;
        
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        internal System.Windows.Controls.RowDefinition rowItem4;
        
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        internal System.Windows.Controls.RowDefinition rowItem5;
        
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        internal System.Windows.Controls.RowDefinition rowItem6;
        
        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")]
        internal System.Windows.Controls.RowDefinition rowItem7;
        
        private bool _contentLoaded;
        public void InitializeComponent()
        {

			if (_contentLoaded)
			{
				return;
			}
			_contentLoaded = true;
			System.Uri resourceLocater = new System.Uri("/Capture;component/views/xc80statusview.xaml", System.UriKind.Relative);
			System.Windows.Application.LoadComponent(this, resourceLocater);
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
				this.XC80Expander = ((System.Windows.Controls.Expander)(target));
				return;
			case 2:
				this.colIcon = ((System.Windows.Controls.ColumnDefinition)(target));
				return;
			case 3:
				this.colGap1 = ((System.Windows.Controls.ColumnDefinition)(target));
				return;
			case 4:
				this.colMain = ((System.Windows.Controls.ColumnDefinition)(target));
				return;
			case 5:
				this.colGap2 = ((System.Windows.Controls.ColumnDefinition)(target));
				return;
			case 6:
				this.colUnits = ((System.Windows.Controls.ColumnDefinition)(target));
				return;
			case 7:
				this.rowImage1 = ((System.Windows.Controls.RowDefinition)(target));
				return;
			case 8:
				this.rowItem1 = ((System.Windows.Controls.RowDefinition)(target));
				return;
			case 9:
				this.rowItem2 = ((System.Windows.Controls.RowDefinition)(target));
				return;
			case 10:
				this.rowItem3 = ((System.Windows.Controls.RowDefinition)(target));
				return;
			case 11:
				this.rowImage2 = ((System.Windows.Controls.RowDefinition)(target));
				return;
			case 12:
				this.rowItem4 = ((System.Windows.Controls.RowDefinition)(target));
				return;
			case 13:
				this.rowItem5 = ((System.Windows.Controls.RowDefinition)(target));
				return;
			case 14:
				this.rowItem6 = ((System.Windows.Controls.RowDefinition)(target));
				return;
			case 15:
				this.rowItem7 = ((System.Windows.Controls.RowDefinition)(target));
				return;
			}
			this._contentLoaded = true;
		}
	}
}
