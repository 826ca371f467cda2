/*
 * A modal prompt for the folder of the GEC files. Path reads and writes the text box. The browse
 * button opens a folder picker seeded with the current text and copies the chosen folder back on
 * OK. OK and Cancel only set DialogResult, and the text is not checked, so the caller decides what
 * to do with Path.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    /// <summary>Asks for the folder that holds the GEC files.</summary>
    public class DialogCAAPath : Form
    {
        private readonly TextBox txtPath = new TextBox { Location = new Point(12, 32), Width = 330 };

        public string Path
        {
            get { return txtPath.Text; }
            set { txtPath.Text = value; }
        }

        public DialogCAAPath()
        {
            Text = "GEC Path";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = false;
            ClientSize = new Size(440, 110);
            Button browse = new Button { Text = "...", Location = new Point(350, 30), Size = new Size(78, 24) };
            browse.Click += (s, e) =>
            {
                // The picker starts at the typed path and is owned by this dialog. On Cancel the
                // text box keeps what it had.
                using (FolderBrowserDialog fbd = new FolderBrowserDialog { SelectedPath = Path })
                    if (fbd.ShowDialog(this) == DialogResult.OK)
                        Path = fbd.SelectedPath;
            };
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(256, 72), Size = new Size(82, 26) };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(346, 72), Size = new Size(82, 26) };
            // Enter returns OK and Esc returns Cancel through AcceptButton and CancelButton.
            Controls.AddRange(new Control[] { new Label { Text = "Folder of the GEC files:", Location = new Point(12, 12), AutoSize = true }, txtPath, browse, ok, cancel });
            AcceptButton = ok;
            CancelButton = cancel;
        }
    }
}
