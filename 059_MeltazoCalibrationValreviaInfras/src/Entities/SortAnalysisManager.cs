namespace Meltazo.Calibration.Valrevia.Infrastructure.Entities
{
    using System;
    using System.Collections.Generic;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// The manager for the settings model and current user selection.
    /// </summary>
    [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1401:FieldsMustBePrivate", Justification = "Reviewed.")]
    public class SortAnalysisManager
    {
        /// <summary>
        /// An alterable global list path with all known Sortable analysis modules. Used for analysis Group display order and filtering.
        /// </summary>
        public static List<ISortableAnalysisModule> ValidSortableAnalysisModules;

        /// <summary>
        /// An alterable global list path containing all settings.
        /// </summary>
        public static string GlobalSettingsPath = "SortSettings.xml";

        /// <summary>
        /// Flag for Local file host usage.
        /// </summary>
        public static bool IsUsingLocalFile = false;

        /// <summary>
        /// The currently held settings model.
        /// </summary>
        private static SortAnalysisModel m_settings;

        /// <summary>
        /// Serialization service object.
        /// </summary>
        private static IXmlSortAnalysisSerializationService m_serializationService = null;

        /// <summary>
        /// The dictionary of known analysis modules.
        /// </summary>
        private readonly Dictionary<Guid, IAnalysisModule> m_analysisModules;

        /// <summary>
        /// Initializes a new instance of the <see cref="SortAnalysisManager"/> class.
        /// </summary>
        /// <param name="serializationService">The serialization service to use to read/write to the settings file.</param>
        /// <param name="validSortableAnalysisModules">A list of valid analysis module implementations assigned to a group on the Analysis page.</param>
        public SortAnalysisManager(IXmlSortAnalysisSerializationService serializationService, List<ISortableAnalysisModule> validSortableAnalysisModules)
        {
            m_serializationService = serializationService;

            if (validSortableAnalysisModules != null)
            {
                ValidSortableAnalysisModules = validSortableAnalysisModules;

                m_analysisModules = new Dictionary<Guid, IAnalysisModule>();
                foreach (var transform in ValidSortableAnalysisModules)
                {
                    m_analysisModules.Add(transform.Id, transform as IAnalysisModule);
                }

                this.SetAnalysisPositions();
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="SortAnalysisModel"/> instance for the current user session.
        /// </summary>
        public static SortAnalysisModel Instance
        {
            get
            {
                if (m_settings == null)
                {
                    m_settings = new SortAnalysisModel();
                    LoadSettings();
                }

                return m_settings;
            }

            set
            {
                m_settings = value;

                if (m_settings != null)
                {
                    SaveSettings();
                }
            }
        }

        /// <summary>
        /// Deserializes the XML settings file to the settings object.
        /// </summary>
        private static void LoadSettings()
        {
            m_settings = m_serializationService.Load(IsUsingLocalFile);
        }

        /// <summary>
        /// Serializes the settings object to the XML settings file.
        /// </summary>
        private static void SaveSettings()
        {
            m_serializationService.Save(IsUsingLocalFile, m_settings);
        }

        /// <summary>
        /// Apply the positions of the analysis groups to the respected analysis modules. So as to set their rank and visibiliy.
        /// </summary>
        private void SetAnalysisPositions()
        {
            if (Instance.AnalysisGroups != null && Instance.AnalysisGroups.Count > 0)
            {
                foreach (var analysisGroupInfo in Instance.AnalysisGroups)
                {
                    foreach (var analysisPosition in analysisGroupInfo.AnalysisPositions)
                    {
                        if (m_analysisModules.ContainsKey(analysisPosition.AnalysisGuid) && (m_analysisModules[analysisPosition.AnalysisGuid] as ISortableAnalysisModule) != null)
                        {
                            (m_analysisModules[analysisPosition.AnalysisGuid] as ISortableAnalysisModule).PositionRank = analysisPosition.Position;
                            (m_analysisModules[analysisPosition.AnalysisGuid] as ISortableAnalysisModule).IsSelected = analysisPosition.IsVisible;
                        }
                    }
                }
            }
        }
    }
}
