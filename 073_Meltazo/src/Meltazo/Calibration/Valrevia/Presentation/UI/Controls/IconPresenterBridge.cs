/*
 * Keeps an icon's IsSelected in step with a selectable view model: the constructor copies the
 * current value, then each IsSelected change notification is copied onto the icon.
 */
using System.ComponentModel;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.UI.Icons.LCPD;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Controls
{
    class IconPresenterBridge
    {
        private readonly IconPresenter m_icon;
        private readonly ISelectableItem m_viewModel;

        public IconPresenterBridge(ISelectableItem viewModel, IconPresenter icon)
        {
            m_viewModel = viewModel;
            // The handler references this bridge, so the view model's event keeps the bridge
            // reachable.
            m_viewModel.PropertyChanged += ViewModel_PropertyChanged;
            m_icon = icon;
            m_icon.IsSelected = m_viewModel.IsSelected;
        }

        public IconPresenter Icon
        {
            get
            {
                return m_icon;
            }
        }

        void ViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "IsSelected")
            {
                Icon.IsSelected = m_viewModel.IsSelected;
            }
        }
    }
}
