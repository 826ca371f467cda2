using System;
using System.Collections.Generic;
using System.Threading;

namespace Meltazo.Net.DeviceIO
{
    /// <summary>
    /// Class for managing device change events such as device attachment and removal.
    /// </summary>
    public partial class DeviceEvents : IDisposable
    {    
        #region Public Methods

        /// <summary>
        /// Unregister for events from a previously registered device.
        /// </summary>
        /// <param name="guid">GUID of the device to unregister from.</param>
        public static void UnregisterDevice(Guid guid)
        {
            // Reading Instance first can start the window thread, even when guid was never
            // registered and nothing is removed below.
            DeviceEvents events = DeviceEvents.Instance;

            // s_regLock guards m_lookup. Shutdown and Instance take s_procLock while this is held,
            // so any code taking both locks must take them in this order.
            lock (s_regLock)
            {
                IntPtr notificationFilter;

                if (events.m_lookup.TryGetValue(guid, out notificationFilter))
                {
                    // The entry is dropped before the native call, so it is gone from the lookup
                    // even when that call fails and throws.
                    events.m_lookup.Remove(guid);

                    if(UnsafeNativeMethods.UnregisterDeviceNotification(notificationFilter) == 0)
                    {
                        // If TRUE then the function succeeded
                        throw new InvalidOperationException("Device already unregistered");
                    }

                    // If after removal we don't have any registrations then shutdown.
                    if(events.m_lookup.Count == 0)
                    {
                        // Removing the last registration stops the window thread and clears the
                        // singleton. A later access builds a fresh one.
                        Shutdown();
                    }
                }
            }
        }

        /// <summary>
        /// Releases every registered class for all subscribers of the static events, then stops the
        /// window thread even when nothing was registered.
        /// </summary>
        public static void UnregisterAllDevices()
        {
            DeviceEvents events = DeviceEvents.Instance;

            lock (s_regLock)
            {
                 foreach (IntPtr notificationFilter in events.m_lookup.Values)
                {
                    if (UnsafeNativeMethods.UnregisterDeviceNotification(notificationFilter) == 0)
                    {
                        // If TRUE then the function succeeded
                        throw new InvalidOperationException("Device already unregistered");
                    }
                }

                events.m_lookup.Clear();

                // Shutdown the background processing.
                Shutdown();
            }
        }
        #endregion

        #region Public / Protected Events

        /// <summary>
        /// Static event raised by all instances of the class when a device is attached.
        /// </summary>
        public static event EventHandler<DeviceChangedEventArgs> DeviceAttachedEvent;

        /// <summary>
        /// Static event raised by all instances of the class when a device is detached.
        /// </summary>
        public static event EventHandler<DeviceChangedEventArgs> DeviceDetachedEvent;

        #endregion

        #region Friend/Internal Events
        /// <summary>
        /// Handlers run on the thread that calls this, and exceptions they throw reach that caller.
        /// </summary>
        internal static void OnDeviceDetachment(Guid classGuid, string deviceName)
        {
            DeviceChangedEventArgs args = new DeviceChangedEventArgs(classGuid, deviceName);
            // The sender is always the singleton, and reading Instance here can create it.
            object sender = DeviceEvents.Instance;

            // Copying to a local means an unsubscribe on another thread between the null check and
            // the call cannot leave a null delegate.
            EventHandler<DeviceChangedEventArgs> d = DeviceDetachedEvent;
            if (d != null)
            {
                d(sender, args);
            }
        }

        internal static void OnDeviceAttachment(Guid classGuid, string deviceName)
        {
            DeviceChangedEventArgs args = new DeviceChangedEventArgs(classGuid, deviceName);
            object sender = DeviceEvents.Instance;

            EventHandler<DeviceChangedEventArgs> d = DeviceAttachedEvent;
            if (d != null)
            {
                d(sender, args);
            }
        }
        #endregion

        #region Private/Static Variables
        /// <summary>
        /// s_procLock guards creation and teardown of s_instance and the window thread.
        /// </summary>
        private static object s_procLock = new object();
        private static object s_regLock = new object();
        #endregion

        #region Protected Methods
        /// <summary>
        /// Posts WM_QUIT to the window and waits at most one second for its thread. s_instance is
        /// cleared whether or not that thread has ended.
        /// </summary>
        static void Shutdown()
        {
            if (s_instance != null)
            {
                if (s_instance.m_hWnd != IntPtr.Zero)
                {
                    lock (s_procLock)
                    {
                        // Check to make sure nothing beat us through the lock.
                        if (s_instance != null)
                        {
                            UnsafeNativeMethods.PostMessage(s_instance.m_hWnd, WM_QUIT, 0, 0);

                            // Wait one second for background thread and window procedure to shut down.
                            // Should not take that long as it is more than enough time for PostMessage to deliver
                            // the quit message, and as background thread and window procedure are otherwise asleep.
                            windowThread.Join(1000);

                            s_instance = null;
                        }
                    }
                }
            }
        }
        #endregion

        #region Private/Static Properties
        /// <summary>
        /// Lazily creates the singleton with double-checked locking. The first caller blocks until
        /// the window thread sets eventWindowReady.
        /// </summary>
        private static DeviceEvents Instance
        {
            get
            {
                if (s_instance == null)
                {
                    lock (s_procLock)
                    {
                        if (s_instance == null)
                        {
                            DeviceEvents events = new DeviceEvents();

                            eventWindowReady = new ManualResetEvent(false);
                            windowThread = new Thread(new ParameterizedThreadStart(events.WindowThreadProc));
                            // As a background thread it never keeps the process alive on exit.
                            windowThread.IsBackground = true;
                            windowThread.Name = "Meltazo DeviceEvents";
                            windowThread.Start(events);
                            eventWindowReady.WaitOne();

                            // Only assign instance after successful initialization, otherwise next access may use instance without shutdown being able to clean it up
                            s_instance = events;
                        }
                    }
                }

                return s_instance;
            }
        }
        #endregion

        #region Private/Static Variables
        /// <summary>
        /// Ends the window thread's message loop when posted by Shutdown.
        /// </summary>
        private const uint WM_QUIT = 0x0012;
        private static DeviceEvents s_instance;
        private static Thread windowThread;
        private static ManualResetEvent eventWindowReady;
        private static string className;
        #endregion

        #region Private Variables
        /// <summary>
        /// Maps each registered interface class GUID to its device notification handle, one entry
        /// per GUID.
        /// </summary>
        private Dictionary<Guid, IntPtr> m_lookup;
        private IntPtr m_hWnd;
        #endregion

        #region IDisposable Members

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                OnDispose();
            }
            else
            {
                OnFinalise();
            }
        }

        /// <summary>
        /// OnDispose and OnFinalise do nothing, so disposing an instance neither releases
        /// registrations nor stops the window thread. UnregisterAllDevices does both.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion

        #region IDisposable Methods

        private void OnFinalise()
        {
        }

        private void OnDispose()
        {

        }
        #endregion
    }
}
