/*
 * Backs the screen where the user picks between face and body diagonal analysis. The constructor
 * resolves its services from the container once and keeps them, then creates three commands. Two
 * of them each build a child analysis view model and its view, add the view to MainRegion under a
 * fixed name and activate it; the third raises ExitViewRequest. Child close requests are relayed
 * as ExitFaceAnalysis or ExitBodyAnalysis, which the module handles by removing the child view by
 * that same name. Dispose clears the commands and disposes any child view model created so far.
 */
using System.Windows.Input;

namespace Meltazo.Calibration.Valrevia.Iso230.Part6.ViewModels
{
    using System;
    using Infrastructure.DataAccess;
    using Infrastructure.Interfaces;
    using Infrastructure.Services;
    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.Mvvm;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Microsoft.Practices.Prism.Regions;
    using Microsoft.Practices.Unity;
    using Microsoft.Practices.Unity.Utility;
    using UnitService.Interface;

    public class DiagonalTypeSelectionViewModel : BindableBase, IDisposable, IViewModel
    {
        #region Fields

        private readonly IStringService m_stringService;
        private IView m_bodyAnalysisView;
        private BodyDiagonalAnalysisViewModel  m_bodyDiagonalAnalysisViewModel;
        private IUnityContainer m_container;
        private IEventAggregator m_eventAggregator;
        private IView m_faceAnalysisView;
        private FaceDiagonalAnalysisViewModel m_faceDiagonalAnalysisViewModel;
        /// <summary>
        /// Looked up once in the constructor, so the named region must already exist when this view
        /// model is built.
        /// </summary>
        private IRegion m_mainRegion;
        private IOpenFileDialogService m_openFileDlgService;
        private IRegionManager m_regionManager;
        /// <summary>
        /// Taken from the provider's Current at construction; a later change of the current
        /// repository is not seen by this instance or by the children it creates.
        /// </summary>
        private ITestRepository m_testRepo;
        private IUnitService m_unitService;
    
        #endregion Fields

        #region Constructors

        public DiagonalTypeSelectionViewModel(IUnityContainer unityContainer)
        {
            Guard.ArgumentNotNull(unityContainer, "unityContainer");

            m_container = unityContainer;
            m_stringService = unityContainer.Resolve<IStringService>();
            m_eventAggregator = unityContainer.Resolve<IEventAggregator>();
            m_regionManager = unityContainer.Resolve<IRegionManager>();
            m_openFileDlgService = unityContainer.Resolve<IOpenFileDialogService>();
            var testRepoProvider = unityContainer.Resolve<ITestRepositoryProvider>();
            m_testRepo = testRepoProvider.Current;
            m_unitService = unityContainer.Resolve<IUnitService>();
            // Resolved but not stored; a missing registration still makes the constructor throw
            // here.
            unityContainer.Resolve<IModalDialogService>();
            m_mainRegion = m_regionManager.Regions["MainRegion"];

            FaceDiagonalAnalysis = new DelegateCommand(SelectFaceDiagonalAnalysis);

            BodyDiagonalAnalysis = new DelegateCommand(SelectBodyDiagonalAnalysis);
            ExitDiagonalsTypeSelection = new DelegateCommand(ExitDiagonalSelection);

        }

        /// <summary>
        /// Each call builds a new child view model and view and overwrites both fields.
        /// </summary>
        private void SelectBodyDiagonalAnalysis()
        {
            m_bodyDiagonalAnalysisViewModel = new BodyDiagonalAnalysisViewModel(m_eventAggregator,
                                                                                m_unitService,
                                                                                m_testRepo,
                                                                                m_openFileDlgService,
                                                                                m_stringService);
            // Copied now, so AnalysisName must already be set, and later changes to it do not
            // reach this child.
            m_bodyDiagonalAnalysisViewModel.AnalysisName = AnalysisName;

            m_bodyAnalysisView = m_container.Resolve<IView>("ISO230_6_BodyDigonalAnalysis");
            // This subscription is how the child's close request reaches the module, relayed as
            // ExitBodyAnalysis.
            m_bodyDiagonalAnalysisViewModel.CloseViewRequest += BodyDiagonalAnalysisViewModelCloseViewRequest;
            m_bodyAnalysisView.DataContext = m_bodyDiagonalAnalysisViewModel;

            // The module removes this view by the same name when ExitBodyAnalysis fires, so the
            // two strings must match.
            m_mainRegion.Add(m_bodyAnalysisView, "BodyDiagonalaAnalysis");
            m_mainRegion.Activate(m_bodyAnalysisView);
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Each event starts with an empty handler, so raising it with no subscriber does not throw
        /// NullReferenceException.
        /// </summary>
        public event EventHandler ExitBodyAnalysis = (e, i) => { };
        public event EventHandler ExitFaceAnalysis = (e, i) => { };
        public event EventHandler ExitViewRequest = (e, i) => { };

        public String      AnalysisName { get; set; }
        public ICommand  BodyDiagonalAnalysis { get; private set; }

        public BodyDiagonalAnalysisViewModel  BodyDiagonalAnalysisViewModel
        {
            get { return m_bodyDiagonalAnalysisViewModel; }
        }

        public  ICommand  ExitDiagonalsTypeSelection { get; private set; }

        public  ICommand FaceDiagonalAnalysis { get; private set; }

        public FaceDiagonalAnalysisViewModel FaceDiagonalAnalysisViewModel
        {
            get { return m_faceDiagonalAnalysisViewModel; }
        }

        public string ViewName
        {
            // Returns AnalysisName, so it is null until a caller sets that property.
            get { return AnalysisName; }
        }

        public int ViewRank
        {
            get { return 1; }
        }

        #endregion Properties

        #region IDisposable Members

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Transient objects.
                BodyDiagonalAnalysis = null;
                FaceDiagonalAnalysis = null;
                ExitDiagonalsTypeSelection = null; 


                // Dispose of all the child view models.
                if (m_faceDiagonalAnalysisViewModel != null)
                {
                    // Only child view models that were actually created are disposed; a type never
                    // selected stays null and is skipped.
                    m_faceDiagonalAnalysisViewModel.Dispose();
                }
                if (m_bodyDiagonalAnalysisViewModel != null)
                {
                    m_bodyDiagonalAnalysisViewModel.Dispose();
                }
            }
        }

        #endregion IDisposable Members

        private void BodyDiagonalAnalysisViewModelCloseViewRequest(object sender, EventArgs e)
        {
            // Passes this view model, not the child, as sender.
            ExitBodyAnalysis(this, new EventArgs());
        }

        private void ExitDiagonalSelection()
        {
            // Raised by the exit command; the module answers by removing this view and disposing
            // this view model.
            ExitViewRequest(this, new EventArgs());
        }

        private void FaceDiagonalAnalysisViewModelCloseViewRequest(object sender, EventArgs e)
        {
            ExitFaceAnalysis(this, new EventArgs());
        }

        /// <summary>
        /// Mirrors SelectBodyDiagonalAnalysis. It uses the face view model, the face view resolved
        /// by its registered name, and the region name FaceDiagonalaAnalysis, which the module's
        /// face exit handler removes.
        /// </summary>
        private void SelectFaceDiagonalAnalysis()
        {
            m_faceDiagonalAnalysisViewModel = new FaceDiagonalAnalysisViewModel(m_eventAggregator,
                                                                                m_unitService,
                                                                                m_testRepo,
                                                                                m_openFileDlgService,
                                                                                m_stringService);
            m_faceDiagonalAnalysisViewModel.AnalysisName = AnalysisName;

            m_faceAnalysisView = m_container.Resolve<IView>("ISO230_6_FaceDiagonalAnalysis");
            m_faceDiagonalAnalysisViewModel.CloseViewRequest += FaceDiagonalAnalysisViewModelCloseViewRequest;
            m_faceAnalysisView.DataContext = m_faceDiagonalAnalysisViewModel;

            m_mainRegion.Add(m_faceAnalysisView, "FaceDiagonalaAnalysis");
            m_mainRegion.Activate(m_faceAnalysisView);
        }

   
    }
}
