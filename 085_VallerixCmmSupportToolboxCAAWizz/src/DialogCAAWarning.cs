/*
 * A fixed notice with one OK button, shown when host PC based GEC is chosen. It returns OK from
 * the button; there is no CancelButton, so Esc does nothing, and the close box gives Cancel.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    /// <summary>Notification shown when host PC based GEC is chosen.</summary>
    public class DialogCAAWarning : Form
    {
        public DialogCAAWarning()
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = false;
            ClientSize = new Size(380, 120);
            // As AcceptButton, this button also answers Enter.
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(286, 84), Size = new Size(82, 26) };
            Controls.AddRange(new Control[] { new Label { Text = "Host PC based GEC: the compensation is applied by this PC, not by the controller.", Location = new Point(12, 12), Size = new Size(356, 60) }, ok });
            AcceptButton = ok;
        }
    }
}
