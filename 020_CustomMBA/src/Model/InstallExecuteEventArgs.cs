/*
 * Event arguments carrying two independent flags that say whether each of two named components
 * should be installed.
 */
using System;

namespace CustomMBA.Model
{
    //  ReSharper disable once InconsistentNaming
    public class InstallExecuteEventArgs : EventArgs
        {
        public bool InstallXM60
            {
            get;
            set;
        }

        public bool InstallXL80
        {
            get;
            set;
        }
    }
}
