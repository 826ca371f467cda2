using System;
using System.Diagnostics.CodeAnalysis;
using Microsoft.Practices.Prism.PubSubEvents;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    /// <summary>Class provides mouse event handling to trigger capture</summary>
    public class MouseTriggerHandler : IMouseTriggerHandler, IDisposable
    {
        /// <summary>
        /// Low-level mouse hook id; it sees mouse input from every application, not only this one.
        /// </summary>
        private const int WH_MOUSE_LL = 14; // from winuser.h

        private bool m_disposed;
        /// <summary>
        /// Kept in a field so the delegate passed to native code lives as long as this object.
        /// </summary>
        private NativeMethods.HookDelegate m_mouseDelegate;

        [SuppressMessage("Microsoft.Reliability", "CA2006:UseSafeHandleToEncapsulateNativeResources")]
        private MouseDeviceSafeHandle m_mouseHandle;
        private IEventAggregator m_eventAggregator;

        public bool IsEnabled { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="MouseTriggerHandler"/> class.
        /// </summary>
        public MouseTriggerHandler(IEventAggregator eventAggregator)
        {
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");

            m_eventAggregator = eventAggregator;
            m_mouseDelegate = MouseHookDelegate;
            IsEnabled = false;
        }

        /// <summary>
        /// Enables the low level mouse hook.
        /// </summary>
        /// <param name="enable">If true, enable, if false disable.</param>
        public void EnableMouseHook(bool enable)
        {
            // Calling enable twice installs only one hook.
            IsEnabled = enable;
            if (enable)
            {
                if (m_mouseHandle == null)
                {
                    // create a hook to listen to mouse events anywhere
                    m_mouseHandle = new MouseDeviceSafeHandle(NativeMethods.SetWindowsHookEx(WH_MOUSE_LL, m_mouseDelegate, IntPtr.Zero, 0));
                }
            }
            else
            {
                if (m_mouseHandle != null)
                {
                    // Remove the hook we created previously
                    NativeMethods.UnhookWindowsHookEx(m_mouseHandle.GetHandle());
                    m_mouseHandle.Dispose();
                    m_mouseHandle = null;
                }
            }
        }

        /// <summary>
        /// Mouse event hook delegate. Passes mouse events to the event aggregator.
        /// </summary>
        /// <param name="Code">The code.</param>
        /// <param name="wParam">The w parameter.</param>
        /// <param name="lParam">The l parameter.</param>
        /// <returns></returns>
        private IntPtr MouseHookDelegate(int Code, IntPtr wParam, IntPtr lParam)
        {
            // If negative we cannot process (pass it on immediately)
            if (Code < 0)
            {
                return NativeMethods.CallNextHookEx(m_mouseHandle.GetHandle(), Code, wParam, lParam);
            }

            // Process the event (remember this has to be quick)

            // For information on Mouse Events see http://msdn.microsoft.com/en-us/library/windows/desktop/ms644970.aspx
            if (Enum.IsDefined(typeof(MouseTriggerEventKind), (int)wParam) &&
                ((MouseTriggerEventKind)wParam == MouseTriggerEventKind.MouseMiddleButton))
            {
                // Middle mouse button pressed.

                // Tell the main application about it.
                m_eventAggregator.GetEvent<ManualTriggerRequestedEvent>().Publish(EventArgs.Empty);
            }

            // Every message is passed on, so other hooks and applications still get the click.
            return NativeMethods.CallNextHookEx(m_mouseHandle.GetHandle(), Code, wParam, lParam);
        }

        #region Dispose
        /// <summary>
        /// Dispose the MouseTriggerHandler.
        /// </summary>
        public void Dispose()
        {
            // Dispose of the managed and unmanaged resouces
            Dispose(true);

            // This object will be cleaned up by the Dispose method. 
            // Therefore, you should call GC.SupressFinalize to 
            // take this object off the finalization queue 
            // and prevent finalization code for this object from running.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Performs disposal checks
        /// </summary>
        /// <param name="disposing">pass true to dispose managed objects
        /// Pass false to dispose unmanaged objects</param>
        protected virtual void Dispose(bool disposing)
        {
            // Only dispose once.
            if (m_disposed == false)
            {
                // The field is not cleared here, but m_disposed stops a second pass.
                if (m_mouseHandle != null)
                {
                    NativeMethods.UnhookWindowsHookEx(m_mouseHandle.GetHandle());
                    m_mouseHandle.Dispose();
                }

                m_disposed = true;
            }
        }

        // Use C# destructor syntax for finalization code.
        ~MouseTriggerHandler()
        {
            // Simply call Dispose(false).
            Dispose(false);
        }
        #endregion Dispose
    }
}
