/*
 * Attaches this laser's two handlers to the dx10 adaptor's events and detaches them again. Both
 * methods do nothing while dx10 is null.
 */
namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    public partial class DX10Laser
    {
        /// <summary>Joins the adaptor's status and update events to this laser's handlers.</summary>
        private void AddHandlers()
        {
            if (dx10 == null)
                return;
            // Each += adds another subscription, so AddHandlers should be balanced by
            // RemoveHandlers before it runs again. Otherwise every event reaches the handlers
            // twice.
            dx10.ML10StatusChanged += dx10_ML10StatusChanged;
            dx10.ML10Updated += dx10_ML10Updated;
        }

        private void RemoveHandlers()
        {
            if (dx10 == null)
                return;
            dx10.ML10StatusChanged -= dx10_ML10StatusChanged;
            dx10.ML10Updated -= dx10_ML10Updated;
        }
    }
}
