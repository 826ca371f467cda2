/*
 * Declares an empty internal class with no members or base.
 */
using System.Windows.Forms;
using Vallerix.Cmm.Driver.Interface;

namespace Vallerix.Cmm.Support.Forms
{
    class LegendBase
    {
    }
}
