/*
 * Event delegate signatures pairing a sender with view-message or feature-selection argument
 * objects.
 */
namespace CustomMBA
{
    delegate void InstallerViewMessageDelegate(object sender, InstallerViewMessageArgs args);

    delegate void FeatureSelectionChangedDelegate(object sender, FeatureSelectionChangedArgs args);
}
