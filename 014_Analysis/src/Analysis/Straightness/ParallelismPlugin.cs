using System;
using System.Linq;
using System.Reflection;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;

namespace Analysis.Straightness
{
    /// <summary>
    /// Plugin Wrapper for Sqaureness Controller to allow use of 3rd party plugin interface
    /// </summary>
    public class ParallelismPlugin : IPlugin
    {
        #region Class/instance fields
        /// <summary>
        /// Dependancy Injection Container
        /// </summary>
        private readonly IUnityContainer m_container;

        /// <summary>
        /// The Squareness Controller for the plugin
        /// </summary>
        private SquarenessController m_squarenessController;

        /// <summary>
        /// String service application wide
        /// </summary>
        private IStringService m_stringService;
        #endregion

        #region Implementation of IPlugin

        /// <summary>
        /// default constructor
        /// </summary>
        /// <param name="container">IUnityContainer</param>
        public ParallelismPlugin(IUnityContainer container)
        {
            // Throws at once if the container is null, instead of failing later on the Resolve
            // call.
            Guard.ArgumentNotNull(container, "container");
            
            m_container = container;
            m_stringService = m_container.Resolve<IStringService>();

            // Fixed plugin identity; it must stay different from the other analysis plugins so the
            // host can tell them apart.
            Id = new Guid("{15559A64-4D07-43C5-A848-0201949C0460}");
            // The display name is looked up once, so the language in use at construction is the
            // one kept.
            Name = m_stringService.GetString("LinearParallelismAnalysis");
            Icon = "Parallelism";
        }

        /// <summary>
        /// The Description of the Plugin
        /// </summary>
        public string Description
        {
            get
            {
                var copyrightAttr = (AssemblyCopyrightAttribute)Assembly.GetExecutingAssembly()
                    .GetCustomAttributes(typeof (AssemblyCopyrightAttribute), false).First();

                return m_stringService.GetString("LinearParallelismAnalysis") + "\n" + copyrightAttr.Copyright;
            }
        }

        /// <summary>
        /// Get icon
        /// </summary>
        public string Icon { get; private set; }

        /// <summary>
        /// Get ID
        /// </summary>
        public Guid Id { get; protected set; }
        
        /// <summary>
        /// Get name of the Plugin
        /// </summary>
        public string Name { get; protected set; }

        /// <summary>
        /// Sqaureness Controller link, used for Unit Test
        /// </summary>
        public SquarenessController SquarenessController
        {
            get { return m_squarenessController; }
        }

        #region Implementation of IDisposable
        /// <summary>
        /// Disposable of Sqaureness Controller wrapper.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
        }
        #endregion

        /// <summary>
        /// Invoke the SquarenessController.
        /// </summary>
        /// <param name="args"></param>
        public void Invoke(IPluginArguments args)
        {
            // Each Invoke replaces the controller, releasing the previous one and its subscription
            // first.
            if (m_squarenessController != null)
            {
                m_squarenessController.ExitRequest -= SquarenessController_ExitRequest;
                m_squarenessController.Dispose();
            }
            m_squarenessController = new SquarenessController(m_container, AnalysisType.Parallelism);
            m_squarenessController.Invoke();
            // The handler is attached after Invoke, so an exit raised during Invoke is not seen
            // here.
            m_squarenessController.ExitRequest += SquarenessController_ExitRequest;
        }

        /// <summary>
        /// Load the plugin.
        /// </summary>
        public void Load()
        {
        }

        /// <summary>
        /// Unload the plugin.
        /// </summary>
        public void Unload()
        {
        }

        /// <summary>
        /// The plug-in has been closed event.
        /// </summary>
        public event EventHandler PluginClosedEvent =
            (e, r) => { };
        #endregion

        /// <summary>
        /// Disposable of Sqaureness Controller.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            // Dispose(true) on its own does nothing if the plugin was never invoked.
            if (disposing && m_squarenessController != null)
            {
                m_squarenessController.Dispose();
            }
        }

        /// <summary>
        /// SquarenessController ExitRequest Event await response
        /// </summary>
        /// <param name="sender">SquarenessController - Sqaureness Controller</param>
        /// <param name="e"></param>
        private void SquarenessController_ExitRequest(object sender, EventArgs e)
        {
            // Disposing here and again in Dispose means the controller can be disposed twice.
            m_squarenessController.Dispose();
            // The event starts with an empty handler, so invoking it never throws on null.
            PluginClosedEvent.Invoke(this, EventArgs.Empty);
        }
    }
}
