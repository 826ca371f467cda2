/*
 * Windows Forms dialogs used by the chart. ChartSettingsDialog exposes two public flow panels, one
 * per tab, for the caller to fill with ChartSettingsAxis and ChartSettingsSeries controls. These
 * dialogs apply nothing themselves: OK and Cancel only set DialogResult, and the values stay in
 * the public controls for the opener to read back. CommentsDialog returns its text with every line
 * prefixed by "# ".
 */
using System.Drawing;
using System.Windows.Forms;

namespace Vallerix.Cmm.Support.Forms
{
    /// <summary>
    /// Chart settings: one tab with a ChartSettingsAxis per axis, one with a ChartSettingsSeries
    /// per shown series; OK applies them.
    /// </summary>
    public class ChartSettingsDialog : Form
    {
        /// <summary>
        /// SelectTab casts these values to a tab index, so their order must match the order in
        /// which the pages are added below: Axes is 0, Series is 1.
        /// </summary>
        public enum TabType { Axes, Series }

        public FlowLayoutPanel fpSettingsAxes = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true };
        public FlowLayoutPanel fpSettingsSeries = new FlowLayoutPanel { Dock = DockStyle.Top, AutoScroll = true };
        private TabControl tabs = new TabControl { Dock = DockStyle.Fill };

        public ChartSettingsDialog()
        {
            Text = "Chart settings";
            Size = new Size(320, 460);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            TabPage a = new TabPage("Axes");
            a.Controls.Add(fpSettingsAxes);
            TabPage s = new TabPage("Series");
            s.Controls.Add(fpSettingsSeries);
            tabs.TabPages.Add(a);
            tabs.TabPages.Add(s);
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Right };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Right };
            Panel bottom = new Panel { Dock = DockStyle.Bottom, Height = 28 };
            bottom.Controls.Add(ok);
            bottom.Controls.Add(cancel);
            // Dock is laid out from the last added control back, so bottom takes its strip first
            // and the Fill tab control takes what is left. Swapping these two Add calls can let
            // the tabs run under the buttons.
            Controls.Add(tabs);
            Controls.Add(bottom);
            // Enter triggers OK and Esc triggers Cancel; the DialogResult on each button closes
            // the modal dialog with that result.
            AcceptButton = ok;
            CancelButton = cancel;
        }

        public void SelectTab(TabType tab)
        {
            tabs.SelectedIndex = (int)tab;
        }
    }

    /// <summary>
    /// Scale settings of one axis: automatic or min/max, and for X the sliding window.
    /// </summary>
    public class ChartSettingsAxis : UserControl
    {
        public GroupBox gpName = new GroupBox { Dock = DockStyle.Fill };
        public CheckBox cbAuto = new CheckBox { Text = "Automatic", Location = new Point(8, 18), AutoSize = true };
        /// <summary>
        /// NumericUpDown keeps its default range of 0 to 100 here. A caller must widen Minimum and
        /// Maximum before assigning a Value outside that range, or the assignment throws.
        /// </summary>
        public NumericUpDown nMax = new NumericUpDown { Location = new Point(8, 44), Width = 120, DecimalPlaces = 3 };
        public NumericUpDown nMin = new NumericUpDown { Location = new Point(140, 44), Width = 120, DecimalPlaces = 3 };
        public CheckBox cbSlidingWindow = new CheckBox { Text = "Sliding window", Location = new Point(8, 72), AutoSize = true, Visible = false };
        public NumericUpDown nudSlidingWindow = new NumericUpDown { Location = new Point(140, 72), Width = 120, Maximum = decimal.MaxValue, Visible = false };

        public ChartSettingsAxis()
        {
            // 76 is the height without the sliding-window row; ShowSlidingWindowControls switches
            // to 104 to reveal the row placed at y 72.
            Size = new Size(280, 76);
            gpName.Controls.AddRange(new Control[] { cbAuto, nMax, nMin, cbSlidingWindow, nudSlidingWindow });
            Controls.Add(gpName);
            // Fires only on a change of Checked. The box starts unchecked, so both limits start
            // enabled, and setting Checked to true from code disables them.
            cbAuto.CheckedChanged += (o, e) => { nMax.Enabled = nMin.Enabled = !cbAuto.Checked; };
        }

        public void ShowSlidingWindowControls(bool show)
        {
            cbSlidingWindow.Visible = show;
            nudSlidingWindow.Visible = show;
            Height = show ? 104 : 76;
        }
    }

    /// <summary>
    /// The colour of one series; a click on the colour box picks another.
    /// </summary>
    public class ChartSettingsSeries : UserControl
    {
        private Label title = new Label { Location = new Point(4, 6), Width = 180 };
        private Panel color = new Panel { Location = new Point(190, 3), Size = new Size(40, 20), BorderStyle = BorderStyle.FixedSingle };

        public ChartSettingsSeries()
        {
            Size = new Size(260, 28);
            Controls.Add(title);
            Controls.Add(color);
            color.Click += (o, e) =>
            {
                // The picker opens on the current colour; Cancel leaves it unchanged, and the
                // using block disposes the dialog either way.
                using (ColorDialog cd = new ColorDialog { Color = color.BackColor })
                    if (cd.ShowDialog() == DialogResult.OK) color.BackColor = cd.Color;
            };
        }

        public string Title { get { return title.Text; } set { title.Text = value; } }
        public Color Color { get { return color.BackColor; } set { color.BackColor = value; } }
    }

    /// <summary>
    /// Asks for the comment that is written above a saved chart.
    /// </summary>
    public class CommentsDialog : Form
    {
        private TextBox text = new TextBox { Multiline = true, Dock = DockStyle.Fill, ScrollBars = ScrollBars.Vertical };

        public CommentsDialog()
        {
            Text = "Comments";
            Size = new Size(360, 240);
            StartPosition = FormStartPosition.CenterParent;
            // There is only an OK button; closing with the window's close box gives Cancel.
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Controls.Add(text);
            Controls.Add(ok);
        }

        /// <summary>
        /// The comment, each line starting with "# " so that a CSV reader skips it.
        /// </summary>
        public string GetText()
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            // Empty lines also get "# ". An empty box has no lines and yields an empty string.
            foreach (string l in text.Lines) sb.Append("# ").Append(l).Append(System.Environment.NewLine);
            return sb.ToString();
        }
    }
}
