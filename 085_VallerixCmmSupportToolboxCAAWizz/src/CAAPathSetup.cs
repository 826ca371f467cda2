/*
 * The wizard page that shows the GEC folder and file stored in ServiceSettings.Default. Each
 * button runs the matching prompt on CAAWizzard and then reads both labels back from the settings.
 * The labels are also refreshed in the constructor and in Load, so values changed elsewhere show
 * when the page is entered again.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    /// <summary>
    /// First page of the wizard: the folder and the file of the GEC compensation data.
    /// </summary>
    public class CAAPathSetup : Wizzard.WizzContent
    {
        public static int ClassKey = 0;

        private readonly Label lblPath = new Label { Location = new Point(16, 40), AutoSize = true };
        private readonly Label lblFile = new Label { Location = new Point(16, 100), AutoSize = true };

        public CAAPathSetup()
        {
            Button btnPath = new Button { Text = "Select path...", Location = new Point(16, 60), Size = new Size(120, 26) };
            Button btnFile = new Button { Text = "Select file...", Location = new Point(16, 120), Size = new Size(120, 26) };
            // The labels are re-read after each prompt whatever its outcome, since the settings
            // are the only source of what is shown.
            btnPath.Click += (s, e) => { CAAWizzard.AskForCAAPath(true); RefreshPaths(); };
            btnFile.Click += (s, e) => { CAAWizzard.AskForCAAFile(true, true); RefreshPaths(); };
            GroupBoxTitle.Controls.AddRange(new Control[] { lblPath, btnPath, lblFile, btnFile });
            RefreshPaths();
        }

        /// <summary>
        /// Key returns the static ClassKey, so every instance of this page reports 0.
        /// </summary>
        public override int Key { get { return ClassKey; } }
        public override string Title { get { return "GEC Path Setup"; } }

        public override void Load()
        {
            // base.Load runs first, and then the labels are refreshed from the current settings.
            base.Load();
            RefreshPaths();
        }

        private void RefreshPaths()
        {
            lblPath.Text = "GEC path: " + ServiceSettings.Default.CAAFilePath;
            lblFile.Text = "GEC file: " + ServiceSettings.Default.CAAFileName;
        }
    }
}
