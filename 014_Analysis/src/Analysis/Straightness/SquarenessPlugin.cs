namespace Analysis.Straightness
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using System.Reflection;

    using global::Analysis.Straightness.Analysis;

    using Microsoft.Practices.Unity;
    using Microsoft.Practices.Unity.Utility;

    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;

    /// <summary>
    /// Defines the <see cref="SquarenessPlugin" /> class.
    /// </summary>
    public class SquarenessPlugin : IPlugin, IDisposable
    {
        /// <summary>
        /// The container
        /// </summary>
        private readonly IUnityContainer m_container;

        /// <summary>
        /// The squareness controller
        /// </summary>
        private SquarenessController m_squarenessController;

        /// <summary>
        /// The string service used to obtinterfacen a string given the string ID key.
        /// </summary>
        private IStringService m_stringService;
 
        /// <summary>
        /// Initializes a new instance of the <see cref="SquarenessPlugin" /> class.
        /// </summary>
        /// <param name="container">The container.</param>
        public SquarenessPlugin(IUnityContainer container)
        {
            // Guard throws on a null container before anything is resolved from it.
            Guard.ArgumentNotNull(container, "container");

            m_container = container;
            m_stringService = m_container.Resolve<IStringService>();

            // The Id is a fixed value so the application can recognise this plugin across runs;
            // changing it makes it look like a different plugin.
            Id = new Guid("{C11AE3E4-8995-42B5-A154-58A0090F4C4C}");
            // The name is looked up once, here, so it does not follow a later change of language.
            Name = m_stringService.GetString("SquarenessAnalysis");
            Icon = "Squareness";
        }

        /// <summary>
        /// Gets the plugin description.
        /// </summary>
        /// <value>The plugin description.</value>
        public string Description
        {
            get
            {
                // First throws if the assembly carries no AssemblyCopyrightAttribute.
                var test = (AssemblyCopyrightAttribute)Assembly.GetExecutingAssembly()
                    .GetCustomAttributes(typeof(AssemblyCopyrightAttribute), false).First();

                return m_stringService.GetString("SquarenessAnalysis") + "\n" + test.Copyright;
            }
        }

        /// <summary>
        /// Gets the plugin icon.
        /// </summary>
        /// <value>The plugin icon.</value>
        public string Icon { get; private set; }

        /// <summary>
        /// Gets the plugin identifier.
        /// </summary>
        /// <value>The plugin identifier.</value>
        public Guid Id { get; protected set; }

        /// <summary>
        /// Gets the plugin name.
        /// </summary>
        /// <value>The plugin name.</value>
        public string Name { get; protected set; }

        /// <summary>
        /// Gets the squareness controller.
        /// </summary>
        /// <value>The squareness controller.</value>
        public SquarenessController SquarenessController
        {
            get
            {
                return m_squarenessController;
            }
        }

        #region IDisposable Members

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
        }

        /// <summary>
        /// Invokes the specified arguments.
        /// </summary>
        /// <param name="args">The arguments.</param>
        public void Invoke(IPluginArguments args)
        {
            // Each invocation builds a new controller, releasing the previous one and its
            // subscription first.
            if (m_squarenessController != null)
            {
                m_squarenessController.ExitRequest -= SquarenessController_ExitRequest;
                m_squarenessController.Dispose();
            }
            m_squarenessController = new SquarenessController(m_container, AnalysisType.Squareness);
            m_squarenessController.Invoke();

            // The handler is attached after Invoke, so an exit raised during Invoke would not
            // reach the plugin.
            m_squarenessController.ExitRequest += SquarenessController_ExitRequest;
        }

        /// <summary>
        /// Loads this instance.
        /// </summary>
        public void Load()
        {
            // Do nothing
        }

        /// <summary>
        /// Unloads this instance.
        /// </summary>
        public void Unload()
        {
            // Do nothing
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected virtual void Dispose(bool disposing)
        {
            // If we are disposing and the squareness controller exists dispose of it
            if (disposing && m_squarenessController != null)
            {
                // The controller may already have been disposed by the exit handler, so this can
                // dispose it a second time.
                m_squarenessController.Dispose();
            }
        }
        #endregion

#pragma warning disable  3001,3002

        /// <summary>
        /// The plugin closed event
        /// </summary>
        public event EventHandler PluginClosedEvent = delegate { };
#pragma warning restore

        /// <summary>
        /// Squarenesses the controller exit request.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
        private void SquarenessController_ExitRequest(object sender, EventArgs e)
        {
            // The plugin still holds the reference after disposing it, so the Dispose method can
            // dispose it again.
            m_squarenessController.Dispose();

            // Listeners are told the plugin has closed only after the controller's subscription
            // and view model have been released.
            PluginClosedEvent.Invoke(this, EventArgs.Empty);
        }
    }
}
