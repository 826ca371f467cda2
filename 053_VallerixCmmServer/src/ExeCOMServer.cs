using System;
using System.Windows.Forms;

namespace Vallerix.Cmm.Server
{
    /// <summary>
    /// Start of the server program: creates the tray window with the command-line arguments and
    /// runs it until Exit. There is no COM here, so registering a class factory is the COM host's
    /// part and not done; server instances are shown in the window as they register.
    /// </summary>
    public sealed class ExeCOMServer
    {
        private static readonly ExeCOMServer instance = new ExeCOMServer();

        private FormServer form;

        private ExeCOMServer() { }

        public static ExeCOMServer Instance
        {
            get { return instance; }
        }

        /// <summary>
        /// The tray window; null before Run.
        /// </summary>
        internal FormServer Form
        {
            get { return form; }
        }

        public void Run(string[] args)
        {
            form = new FormServer();
            form.Args(args);
            Application.Run(form);
        }

        /// <summary>
        /// Closes every instance, saves the window settings and ends the message loop.
        /// </summary>
        public void Exit()
        {
            if (form == null)
                return;
            form.ExitCOMServer();
            Application.Exit();
        }

        public static void RegisterCOMServer(COMServer srv, bool isCOM)
        {
            if (instance.form != null)
                instance.form.RegisterCOMServer(srv, isCOM);
        }

        /// <summary>
        /// Also called from COMServer's finalizer, which may run after the window is gone (at exit);
        /// then there is no tab left to remove.
        /// </summary>
        public static void UnregisterCOMServer(COMServer srv, bool isCOM)
        {
            FormServer f = instance.form;
            if (f != null && f.IsHandleCreated && !f.IsDisposed)
                f.UnregisterCOMServer(srv, isCOM);
        }
    }
}
