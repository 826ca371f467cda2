/*
 * Carries a single PointF value in a settable auto-property.
 */
using System.Windows.Forms;
using Vallerix.Cmm.Driver.Interface;
using System.Drawing;

namespace Vallerix.Cmm.Support.Forms
{
    public class ItemEventArgs
    {
        public PointF Value { get; set; }
    }
}
