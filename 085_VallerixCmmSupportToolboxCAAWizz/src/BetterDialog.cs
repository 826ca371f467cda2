/*
 * A modal message dialog built and shown by the static ShowDialog. The constructor is private, so
 * the form is always created, shown and disposed within that one call. The left button always
 * returns OK. The right button returns Cancel and appears only when its text is given. An optional
 * icon shifts the text to the right.
 */
using System.Drawing;
using System.Windows.Forms;

namespace DotNetPerls
{
    /// <summary>Message box with a large heading, an explanation and two named buttons (OK and Cancel).</summary>
    public class BetterDialog : Form
    {
        /// <summary>
        /// Returns OK or Cancel; closing the window with its close box also gives Cancel.
        /// </summary>
        public static DialogResult ShowDialog(string title, string largeHeading, string smallExplanation,
            string leftButton, string rightButton, Image iconSet)
        {
            using (BetterDialog dialog = new BetterDialog(title, largeHeading, smallExplanation, leftButton, rightButton, iconSet))
                return dialog.ShowDialog();
        }

        private BetterDialog(string title, string largeHeading, string smallExplanation,
            string leftButton, string rightButton, Image iconSet)
        {
            Text = title;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            ClientSize = new Size(420, 190);
            int x = 12;
            if (iconSet != null)
            {
                Controls.Add(new PictureBox { Image = iconSet, Location = new Point(12, 12), Size = new Size(48, 48), SizeMode = PictureBoxSizeMode.Zoom });
                // Text starts at 70 beside the icon: its 12 margin, 48 width and a 10 gap. Without
                // an icon it starts at 12.
                x = 70;
            }
            // The width 408 - x keeps the right edge at 408, leaving a 12 margin in the 420 client
            // width; with an icon that is 338.
            Controls.Add(new Label { Text = largeHeading, Font = new Font(Font.FontFamily, 11f, FontStyle.Bold), Location = new Point(x, 12), Size = new Size(408 - x, 24) });
            Controls.Add(new Label { Text = smallExplanation, Location = new Point(x, 42), Size = new Size(408 - x, 100) });
            Button ok = new Button { Text = leftButton, DialogResult = DialogResult.OK, Location = new Point(220, 152), Size = new Size(90, 26) };
            Controls.Add(ok);
            AcceptButton = ok;
            // With null or empty text there is a single button and no CancelButton, so Esc does
            // not close the dialog.
            if (!string.IsNullOrEmpty(rightButton))
            {
                Button cancel = new Button { Text = rightButton, DialogResult = DialogResult.Cancel, Location = new Point(318, 152), Size = new Size(90, 26) };
                Controls.Add(cancel);
                CancelButton = cancel;
            }
        }
    }
}
