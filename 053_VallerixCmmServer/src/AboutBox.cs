using System;
using System.Reflection;
using System.Windows.Forms;

namespace Vallerix.Cmm.Server
{
    /// <summary>
    /// About window: product, version, copyright and description from the assembly attributes.
    /// </summary>
    public class AboutBox : Form
    {
        public AboutBox()
        {
            Text = "About " + AssemblyProduct;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            // The dialog can't be resized to full screen or minimized, and it gets no taskbar
            // button of its own.
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Label label = new Label { Dock = DockStyle.Fill, Padding = new Padding(12),
                Text = AssemblyProduct + Environment.NewLine + "Version " + AssemblyVersion + Environment.NewLine + AssemblyCopyright + Environment.NewLine + AssemblyDescription };
            // When the form is shown with ShowDialog, a button with DialogResult OK closes it;
            // AcceptButton below lets Enter press it.
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Controls.Add(label);
            Controls.Add(ok);
            AcceptButton = ok;
        }

        public string AssemblyProduct
        {
            // Falls back to the assembly's simple name when no product attribute is present.
            get { return Attribute<AssemblyProductAttribute>()?.Product ?? Assembly.GetExecutingAssembly().GetName().Name; }
        }

        public string AssemblyVersion
        {
            // The version from the assembly name, not any file version attribute.
            get { return Assembly.GetExecutingAssembly().GetName().Version.ToString(); }
        }

        public string AssemblyCopyright
        {
            // A missing attribute gives an empty line in the label rather than null.
            get { return Attribute<AssemblyCopyrightAttribute>()?.Copyright ?? ""; }
        }

        public string AssemblyDescription
        {
            get { return Attribute<AssemblyDescriptionAttribute>()?.Description ?? ""; }
        }

        private static T Attribute<T>() where T : System.Attribute
        {
            // GetCustomAttribute returns null when the attribute is absent, which the callers turn
            // into a default.
            return (T)System.Attribute.GetCustomAttribute(Assembly.GetExecutingAssembly(), typeof(T));
        }
    }
}
