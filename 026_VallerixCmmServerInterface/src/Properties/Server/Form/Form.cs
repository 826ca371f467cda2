/*
 * Holds three on/off display flags for a form as plain read/write properties on a Property
 * subclass. The Server settings object creates one instance and exposes it through its Form
 * property, and these members neither validate nor react to a change.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Server.Form
{
    using Vallerix.Cmm;
    using System.Xml.Serialization;

    public class Form : Vallerix.Cmm.Server.Interface.Property
    {
        /// <summary>
        /// Defaults to false, as do the other two flags, because no initializer is given.
        /// </summary>
        private bool isDebugWindowVisible;
        /// <summary>
        /// DebugWindow property
        /// </summary>
        public bool IsDebugWindowVisible
        {
            get
            {
                return isDebugWindowVisible;
            }
            set
            {
                isDebugWindowVisible = value;
            }
        }

        private bool isBalloonTipVisible;
        /// <summary>
        /// BalloonTip property
        /// </summary>
        public bool IsBalloonTipVisible
        {
            get
            {
                return isBalloonTipVisible;
            }
            set
            {
                isBalloonTipVisible = value;
            }
        }
        private bool isNotifyIconVisible;

        public bool IsNotifyIconVisible
        {
            get { return isNotifyIconVisible; }
            set { isNotifyIconVisible = value; }
        }
    }
}
