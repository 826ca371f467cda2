/*
 * Hosts the ISO 230-6 diagonal analysis as a Prism module. Both Analyse overloads end by showing a
 * diagonal type selection view in the shell's MainRegion, backed by a new
 * DiagonalTypeSelectionViewModel. The module subscribes to that view model's three exit events.
 * Each handler removes a view from MainRegion by the name it was added under, then activates the
 * region's first view. Leaving the selection view also runs Unload, which detaches the handlers
 * and disposes the view model, and Dispose reaches the same Unload.
 */
namespace Meltazo.Calibration.Valrevia.Iso230.Part6
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Reflection;
    using Infrastructure.DataAccess;
    using Infrastructure.Entities;
    using Infrastructure.Interfaces;
    using Infrastructure.Library.Services;
    using Infrastructure.Services;
    using Microsoft.Practices.Prism.Modularity;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Microsoft.Practices.Prism.Regions;
    using Microsoft.Practices.Unity;
    using Microsoft.Practices.Unity.Utility;
    using Model.Interface;
    using Model.Test;
    using Meltazo.Calibration.UnitService.Interface;
    using Specifications;
    using ViewModels;

    /// <summary>
    /// Prism module entry point; the analysis host drives it through Analyse with a list of inputs,
    /// the review toolbar through the single-test overload, which hands its test on as one input.
    /// </summary>
    [Module(ModuleName = "AnalysisModule")]
    public class AnalysisModule
        : IAnalysisModule,
        IModule,
        IDisposable,
        ISupportMultiInputAnalysis
    {
        /// <summary>
        /// Created empty by the constructor, and this class adds no entries, though callers get
        /// this same live dictionary through AnalysisServices.
        /// </summary>
        private readonly Dictionary<string, IAnalysisService> m_analysisServices;
        /// <summary>
        /// Holds the one MultipleInputsRequiredSpecification added by the constructor;
        /// Specifications returns this list itself, not a copy.
        /// </summary>
        private readonly IList<IAnalysisSpecification> m_specs;
        /// <summary>
        /// Set once in the constructor to a fixed GUID, so every instance reports the same Id.
        /// </summary>
        private Guid m_id;
        private IUnityContainer m_container;
        private IRegionManager m_regionManager;
        private IRegion m_mainRegion;

        /// <summary>
        /// Non-null only between an Analyse call and the next Unload, which detaches the module's
        /// handlers from it and disposes it.
        /// </summary>
        private DiagonalTypeSelectionViewModel  _mDiagonalTypeSelectionViewModel;
        /// <summary>
        /// The selection view resolved by the last Analyse call, added to MainRegion under the name
        /// that the exit-view handler later removes.
        /// </summary>
        private IView m_plotView;


        /// <summary>
        /// Gets the diagonal type selection view model
        /// </summary>
        public DiagonalTypeSelectionViewModel DiagonalTypeSelectionViewModel
        {
            get { return _mDiagonalTypeSelectionViewModel; }
        }

        public Guid Id
        {
            get { return m_id; }
        }

        public string Name
        {
            get { return "ISO 230-6"; }
        }

        public string ShortName
        {
            // Joins Name and Year with a space, giving "ISO 230-6 2002"; Analyse hands this to the
            // selection view model as AnalysisName.
            get { return Name + " " + Year; }
        }

        public string Year
        {
            get { return "2002"; }
        }

        public string Description
        {
            // Built from the executing assembly's information, so it describes the assembly that
            // contains this module.
            get { return AssemblyInformationProvider.GetShortInformation(Assembly.GetExecutingAssembly()); }
        }

        public string IconPath
        {
            get { return "../Images/Raw.png"; }
        }

        public IDictionary<string, IAnalysisService> AnalysisServices
        {
            get { return m_analysisServices; }
        }

        public IList<IAnalysisSpecification> Specifications
        {
            get { return m_specs; }
        }
        private IRegion MainRegion
        {
            get
            {
                // Looked up from the region manager on first use and cached; later calls return
                // that same region object.
                if (m_mainRegion == null)
                {
                    m_mainRegion = m_regionManager.Regions["MainRegion"];
                }
                return m_mainRegion;
            }
        }



        /// <summary>Initialises this module.</summary>
        public void Initialise()
        {
        }

        /// <summary>Analyses the specified analysis test.</summary>
        /// <param name="test">The analysis test.</param>
        /// <param name="machine">The machine.</param>
        /// <param name="channelName">Name of the channel.</param>
        /// <param name="unitChangeService">The unit change service.</param>
        /// <param name="analysisKey">Key to be used for persisting.</param>
        public void Analyse(
            AnalysisTestDocument test,
            IMachineInfo machine,
            string channelName,
            IUnitChangeService unitChangeService,
            string analysisKey)
        {
            // Wraps the test document and channel name in a one-item input list and forwards them
            // with the same key; machine and unitChangeService are not passed on.
            Analyse(new List<AnalysisInput> { new AnalysisInput(test.TestDoc, channelName) }, analysisKey);
        }

        /// <summary>Unloads this instance.</summary>
        public void Unload()
        {
            
            // Unload analysis view model.   
            if (_mDiagonalTypeSelectionViewModel != null)
            {
                // Detaching the three handlers before disposing stops the view model from calling
                // back into the module, and clearing the field afterwards makes a second Unload do
                // nothing.
                _mDiagonalTypeSelectionViewModel.ExitViewRequest -= MDiagonalTypeSelectionViewModelExitViewRequest;
                _mDiagonalTypeSelectionViewModel.ExitBodyAnalysis -= MDiagonalTypeSelectionViewModelExitBodyAnalysis;
                _mDiagonalTypeSelectionViewModel.ExitFaceAnalysis -= MDiagonalTypeSelectionViewModelExitFaceAnalysis;
                _mDiagonalTypeSelectionViewModel.Dispose();
                _mDiagonalTypeSelectionViewModel = null;
            }
        }

        public void Analyse(
            IList<AnalysisInput> inputs,
           string analysisKey)
        {
            // Resolves the view by its registered name; each call gets a view from the container
            // and a new view model, replacing what the fields held.
            m_plotView = m_container.Resolve<IView>("ISO230_6_DiagonalTypeSelectionView");

            _mDiagonalTypeSelectionViewModel = new DiagonalTypeSelectionViewModel(m_container);
            // Must be set before the body or face command runs, because the selection view model
            // copies AnalysisName into each child view model at that moment.
            _mDiagonalTypeSelectionViewModel.AnalysisName = ShortName;
            _mDiagonalTypeSelectionViewModel.ExitViewRequest += MDiagonalTypeSelectionViewModelExitViewRequest;
            _mDiagonalTypeSelectionViewModel.ExitBodyAnalysis += MDiagonalTypeSelectionViewModelExitBodyAnalysis;;
            _mDiagonalTypeSelectionViewModel.ExitFaceAnalysis += MDiagonalTypeSelectionViewModelExitFaceAnalysis;
            m_plotView.DataContext = _mDiagonalTypeSelectionViewModel;

            // RemoveRegion is later called with this same name by the exit-view handler; both
            // strings must stay identical, spelling included.
            MainRegion.Add(m_plotView, "DiagonalTypeSelectionVIew");
            MainRegion.Activate(m_plotView);
        }

        public void Initialize()
        {
        }

        /// <summary>Initializes a new instance of the <see cref="AnalysisModule"/> class.</summary>
        /// <param name="container">An unity container.</param>
        public AnalysisModule(IUnityContainer container)
        {
            // A null container throws ArgumentNullException here, before any field is set.
            Guard.ArgumentNotNull(container, "container");

            m_container = container;

            m_id = new Guid("{5DE349E6-75E1-43ED-996A-E49C6D2D866A}");

            // Initialise the analysis services.
            m_analysisServices = new Dictionary<string, IAnalysisService>();
          
            // Initialise the analysis specifications.
            m_specs = new List<IAnalysisSpecification>();
            m_specs.Add(new MultipleInputsRequiredSpecification());

            // Get access to services.
            container.Resolve<IEventAggregator>();
            // Only the region manager is stored. The resolves around it keep no result, but any of
            // them failing still makes construction throw.
            m_regionManager = container.Resolve<IRegionManager>();
            container.Resolve<IOpenFileDialogService>();
            container.ResolveAll<ITestRepository>();
            container.Resolve<IUnitService>();
            container.Resolve<IModalDialogService>();


        }

        private void MDiagonalTypeSelectionViewModelExitBodyAnalysis(object sender, EventArgs e)
        {
            // DiagonalTypeSelectionViewModel adds the body view under this name. Unlike the
            // exit-view path, this handler leaves the selection view model loaded, so the user can
            // make another choice.
            RemoveRegion("BodyDiagonalaAnalysis");
            var initialView = MainRegion.Views.First();
            if (initialView != null)
            {
                MainRegion.Activate(initialView);
            }
        }

        private void MDiagonalTypeSelectionViewModelExitFaceAnalysis(object sender, EventArgs e)
        {
            // Same steps as the body handler, using the name that the face view is added under.
            RemoveRegion("FaceDiagonalaAnalysis");
            var initialView = MainRegion.Views.First();
            if (initialView != null)
            {
                MainRegion.Activate(initialView);
            }
        }

        private void MDiagonalTypeSelectionViewModelExitViewRequest(object sender, EventArgs e)
        {
            // Removes the selection view itself; Unload then disposes its view model, which in
            // turn disposes any body or face view model it created.
            RemoveRegion("DiagonalTypeSelectionVIew");
            var initialView = MainRegion.Views.First();
            if (initialView != null)
            {
                MainRegion.Activate(initialView);
            }
            Unload();

        }
        private void RemoveRegion(string viewName)
        {
            if (MainRegion == null)
            {
                return;
            }
            // Looks the view up by the name given to Add; a name with no view leaves the region
            // unchanged.
            var v = MainRegion.GetView(viewName);
            if (v != null)
            {
                MainRegion.Remove(v);
            }
        }

        #region IDisposable Members

        /// <summary>Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.</summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>Releases unmanaged and - optionally - managed resources.</summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Managed cleanup is Unload alone; when disposing is false, nothing is released.
                Unload();
            }
        }
        #endregion
    }
}
