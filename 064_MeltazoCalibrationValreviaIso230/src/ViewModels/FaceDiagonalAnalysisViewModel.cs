/*
 * View model for a face diagonal analysis, which takes exactly two diagonal tests lying in one
 * plane. A ListCollectionView over the planes XY, YZ and XZ drives the choice. Whenever its
 * current item changes, the handler sets PlaneName, the base PlaneFace and the two diagonal ids
 * for that plane. The two load commands read those ids when they run, so the plane current at that
 * moment decides which diagonals LoadDiagonal fetches. The constructor selects XY, so the ids
 * start as F1 and F2.
 */
namespace Meltazo.Calibration.Valrevia.Iso230.Part6.ViewModels
{
    using System.Collections.Generic;
    using System.Windows.Data;
    using System.Windows.Input;
    using Infrastructure.DataAccess;
    using Infrastructure.Library.Entities;
    using Infrastructure.Library.Services;
    using Microsoft.Practices.Prism.Commands;
    using Infrastructure.Services;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Microsoft.Practices.Unity.Utility;
    using UnitService.Interface;

    public class FaceDiagonalAnalysisViewModel : AnalysisViewModel
    {
        #region Fields
        private string m_planeName;
        /// <summary>
        /// Built once by PopulateAnalysisFaces over three plane names; its current item decides the
        /// plane and the diagonal ids.
        /// </summary>
        private ListCollectionView m_analysisFaceList;
        /// <summary>
        /// Ids for the current plane's two diagonals, set only by the current-item handler: F1 and
        /// F2 for XY, F3 and F4 for YZ, F5 and F6 for XZ.
        /// </summary>
        private string m_faceDiagonalName1;
        private string m_faceDiagonalName2;
        private DiagonalTestInfo m_diagonalTestInfo1;
        private DiagonalTestInfo m_diagonalTestInfo2;
        private readonly  IStringService m_stringService;
    
        #endregion Fields

        #region Constructors

        public FaceDiagonalAnalysisViewModel(IEventAggregator eventAggregator, IUnitService  unitService, ITestRepository testRepo, IOpenFileDialogService fileOpenDialogService, IStringService stringService)
            : base(testRepo, unitService, eventAggregator, fileOpenDialogService, stringService)
        {
            Guard.ArgumentNotNull(stringService, "stringService");
            // Equal limits fix the count at two diagonals.
            MaxDiagonals = 2;
            MinDiagonals = 2;
            m_stringService = stringService;
            LabelDiagonalsType = m_stringService.GetSettingsCultureString("FaceDiagonal");   
            LoadTestsMessage = m_stringService.GetString("FaceDiagonalAnlysis");
            LoadFirstDiagonal = new DelegateCommand(LoadFirstDiagonalTest);
            LoadSecondDiagonal = new DelegateCommand(LoadSecondDiagonalTest);
            // Runs last, after the commands exist, and leaves the plane set to XY with ids F1 and
            // F2.
            PopulateAnalysisFaces();            
        }


        #endregion Constructors

        #region Properties

        public ICommand LoadFirstDiagonal { get; private set; }
        public ICommand LoadSecondDiagonal { get; private set; }

        public string  PlaneName
        {
            get { return m_planeName; }
            private set
            {
                m_planeName = value;
                OnPropertyChanged(() => PlaneName);
            }
        }

       
        public string  FaceDiagonalName1
        {
            get { return m_faceDiagonalName1; }
            private set
            {
                m_faceDiagonalName1 = value;
                OnPropertyChanged(() => FaceDiagonalName1);
            }
        }

        public string  FaceDiagonalName2
        {
            get { return m_faceDiagonalName2; }
            private set
            {
                m_faceDiagonalName2 = value;
                OnPropertyChanged(() => FaceDiagonalName2);
            }
        }

        public DiagonalTestInfo  DiagonalTestInfo1
        {
            get { return m_diagonalTestInfo1; }
            set
            {
                // A null result keeps the previously loaded test and sends no notification.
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

        public ListCollectionView AnalysisFaceList
        {
            get { return m_analysisFaceList; }
            private set
            {
                m_analysisFaceList = value;
                OnPropertyChanged(() => AnalysisFaceList);
            }
        }
        #endregion Properties
        /// <summary>
        /// Command for loading the diagonal F1 given the diagonal F1 ID
        /// </summary>
        private void LoadFirstDiagonalTest()
        {
            // Reads the id at run time; with plane YZ current this loads F3, and with XZ it loads
            // F5.
            DiagonalTestInfo1 = LoadDiagonal(FaceDiagonalName1);
        }
        /// <summary>
        /// Command for loading the diagonal F2 given the diagonal F2 ID
        /// </summary>
        private void LoadSecondDiagonalTest()
        {
            DiagonalTestInfo2 = LoadDiagonal(FaceDiagonalName2);
        }
        private void PopulateAnalysisFaces()
        {
            var planeXY = "XY";
            var planeYZ = "YZ";
            var planeXZ = "XZ";

            // Create the list of planes
            List<string> analysisPlanes = new List<string>();
            analysisPlanes.Add(planeXY);
            analysisPlanes.Add(planeYZ);
            analysisPlanes.Add(planeXZ);
            AnalysisFaceList = new ListCollectionView(analysisPlanes);

            // hook up the ListCollection events
            AnalysisFaceList.CurrentChanged += AnalysisFaceList_CurrentChanged;

            // Default the list box to item 0, this won't fire the CurrentChanged event. 
            AnalysisFaceList.MoveCurrentToFirst();
            // Applies XY directly so that PlaneName, PlaneFace and the ids are set from the start;
            // without this call they would stay null until the user picks a plane.
            AnalysisFaceList_CurrentChanged(AnalysisFaceList, System.EventArgs.Empty);
        }

        void AnalysisFaceList_CurrentChanged(object sender, System.EventArgs e)
        {
            // CurrentItem is null when the view is positioned before the first or after the last
            // item; the current plane and ids are then kept unchanged.
            if (AnalysisFaceList.CurrentItem != null)
            {
                // Make the plane XY, YZ and XZ
                PlaneName = "Plane" + AnalysisFaceList.CurrentItem;
                // PlaneName carries a Plane prefix, so choosing YZ gives PlaneName "PlaneYZ" and
                // PlaneFace "YZ"; the checks below compare against the prefixed form.
                PlaneFace = AnalysisFaceList.CurrentItem as string;
                // Set the diagnonal names in order with the plane.  
                if (PlaneName == "PlaneXY")
                {
                    // Three separate checks, each matching one of the three list items, so exactly
                    // one branch runs for any plane in the list.
                    FaceDiagonalName1 = "F1";
                    FaceDiagonalName2 = "F2";
                }
                if (PlaneName == "PlaneYZ")
                {
                    FaceDiagonalName1 = "F3";
                    FaceDiagonalName2 = "F4";
                }
                if (PlaneName == "PlaneXZ")
                {
                    FaceDiagonalName1 = "F5";
                    FaceDiagonalName2 = "F6";
                }
            }


        }
    }
}
