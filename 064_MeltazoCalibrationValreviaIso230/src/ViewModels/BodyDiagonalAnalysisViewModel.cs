/*
 * View model for a body diagonal analysis, which takes exactly four diagonal tests, D1 to D4. Each
 * of the four commands calls the base LoadDiagonal with its fixed id. It stores the result in the
 * matching DiagonalTestInfo property, whose setter raises the change notification the view binds
 * to. The diagonal label and the load prompt are read from the string service once, at
 * construction.
 */
namespace Meltazo.Calibration.Valrevia.Iso230.Part6.ViewModels
{
    using System.Windows.Input;
    using Infrastructure.DataAccess;
    using Infrastructure.Library.Entities;
    using Infrastructure.Library.Services;
    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Microsoft.Practices.Unity.Utility;
    using Infrastructure.Services;
    using UnitService.Interface;

    public class BodyDiagonalAnalysisViewModel : AnalysisViewModel
    {
        #region Fields

        /// <summary>
        /// One slot per diagonal, D1 to D4; each stays null until its command gets a non-null
        /// result from LoadDiagonal.
        /// </summary>
        private  DiagonalTestInfo  m_diagonalTestInfo1;
        private  DiagonalTestInfo m_diagonalTestInfo2;
        private DiagonalTestInfo m_diagonalTestInfo3;
        private DiagonalTestInfo m_diagonalTestInfo4;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// The base class takes the same services in a different order: repository, unit service,
        /// event aggregator, file dialog service, string service.
        /// </summary>
        public BodyDiagonalAnalysisViewModel(IEventAggregator eventAggregator, IUnitService unitService, ITestRepository testRepo, IOpenFileDialogService fileOpenDialogService, IStringService  stringService)
            : base(testRepo, unitService, eventAggregator, fileOpenDialogService, stringService)
        {
            // A null string service throws ArgumentNullException here, before the diagonal limits,
            // commands and labels are set.
            Guard.ArgumentNotNull(stringService, "stringService");
            // Equal minimum and maximum fix the diagonal count for this analysis at four.
            MaxDiagonals = 4;
            MinDiagonals = 4;
            LoadDiagonalD1 = new DelegateCommand(LoadDiagonalTestD1);
            LoadDiagonalD2 = new DelegateCommand(LoadDiagonalTestD2);
            LoadDiagonalD3 = new DelegateCommand(LoadDiagonalTestD3);
            LoadDiagonalD4 = new DelegateCommand(LoadDiagonalTestD4);     
            LabelDiagonalsType = stringService.GetSettingsCultureString ("BodyDiagonal"); 
            LoadTestsMessage = stringService.GetString("BodyDiagonalAnalysis");
              
        }
       

        #endregion Constructors

        #region Properties

        public  ICommand  LoadDiagonalD1 { get; private set; }
        public  ICommand  LoadDiagonalD2 { get; private set; }
        public ICommand LoadDiagonalD3 { get; private set; }
        public ICommand LoadDiagonalD4 { get; private set; }

        public DiagonalTestInfo  DiagonalTestInfo1
        {
            get { return m_diagonalTestInfo1; }
            set
            {
                // A null result leaves the earlier test in place and raises no notification, so a
                // load that yields nothing cannot clear an already loaded diagonal.
                if (value != null)
                {
                    m_diagonalTestInfo1 = value;
                    OnPropertyChanged(() => DiagonalTestInfo1);
                }
            }
        }

        public DiagonalTestInfo  DiagonalTestInfo2
        {
            get { return m_diagonalTestInfo2; }
            set
            {
                if (value != null)
                {
                    m_diagonalTestInfo2 = value;
                    OnPropertyChanged(() => DiagonalTestInfo2);
                }
            }
        }

        public DiagonalTestInfo DiagonalTestInfo3
        {
            get { return m_diagonalTestInfo3; }
            set
            {
                if (value != null)
                {
                    m_diagonalTestInfo3 = value;
                    OnPropertyChanged(() => DiagonalTestInfo3);
                }
            }
        }

        public DiagonalTestInfo DiagonalTestInfo4
        {
            get { return m_diagonalTestInfo4; }
            set
            {
                if (value != null)
                {
                    m_diagonalTestInfo4 = value;
                    OnPropertyChanged(() => DiagonalTestInfo4);
                }
            }
        }

        #endregion Properties

        /// <summary>
        /// Command for loading the diagonal D1 given the diagonal D1 ID
        /// </summary>
        private void LoadDiagonalTestD1()
        {
            // Each command passes its own fixed id: D1 here, and D2, D3 and D4 in the three
            // methods below.
            DiagonalTestInfo1  = LoadDiagonal("D1");
        }
        /// <summary>
        /// Command for loading the diagonal D2 given the diagonal D2 ID
        /// </summary>
        private void LoadDiagonalTestD2()
        {
            DiagonalTestInfo2 = LoadDiagonal("D2");
        }
        /// <summary>
        /// Command for loading the diagonal D3 given the diagonal D3 ID
        /// </summary>
        private void LoadDiagonalTestD3()
        {
            DiagonalTestInfo3 = LoadDiagonal("D3");
        }
        /// <summary>
        /// Command for loading the diagonal D4 given the diagonal D4 ID
        /// </summary>
        private void LoadDiagonalTestD4()
        {
            DiagonalTestInfo4 = LoadDiagonal("D4");
        }
    }
}
