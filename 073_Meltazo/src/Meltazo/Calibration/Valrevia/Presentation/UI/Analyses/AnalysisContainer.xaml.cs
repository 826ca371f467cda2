/*
 * Hosts analysis views as tabs: AddView wraps each view in a new TabItem of tabControl1 headed by
 * the given name and appends that name to a list, so ChildViewNames reports names in the order the
 * tabs were added. Dispose clears all bindings on the control and drops its DataContext.
 */
using System;
using System.Collections.Generic;
using System.Windows.Controls;
using System.Windows.Data;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Analyses
{
    /// <summary>
    /// Interaction logic for AnlaysisContainer.xaml
    /// </summary>
    public partial class AnalysisContainer : UserControl, IViewContainer, IDisposable
	{
		private readonly IList<string> m_viewNames;

        public AnalysisContainer()
        {
            InitializeComponent();
            m_viewNames = new List<string>();
        }

        public void Dispose()
        {
            BindingOperations.ClearAllBindings(this);
            this.DataContext = null;
        }

		public void AddView(IView ctrl, string tabName)
		{
			this.tabControl1.Items.Add(new TabItem() { Header = tabName, Content = ctrl });
			this.m_viewNames.Add(tabName);
		}

        public IList<string> ChildViewNames 
        {
            get 
            {
                // Hands out the stored list itself, not a copy, and duplicate names are kept.
                return this.m_viewNames;
            }            
        }
	}
}
