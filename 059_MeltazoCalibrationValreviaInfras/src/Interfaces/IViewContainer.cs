/*
 * A view that hosts child views, each added under a tab name.
 */
using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    public interface IViewContainer : IView
    {
        IList<string> ChildViewNames { get; }

        void AddView(IView ctrl, string tabName);
    }
}
