/*
 * Event data naming a feature and whether the user wants it installed, with an empty name and
 * false as defaults.
 */
using System;

namespace CustomMBA
{
    internal class FeatureSelectionChangedArgs : EventArgs
    {
        public FeatureSelectionChangedArgs()
        {
            FeatureName = string.Empty;
            Install = false;
        }

        public string FeatureName { get; set; }

        public bool Install { get; set; }
    }
}
