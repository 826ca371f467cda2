namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;
    using Meltazo.Calibration.Valrevia.Model.Analysis;
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using Meltazo.Calibration.Valrevia.Model.Test;
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Generic property information for all the various analysis modules
    /// </summary>
    public interface IAnalysisModule
    {
        /// <summary>
        /// Identifies the module, and serves as its key in the modules catalogue dictionary.
        /// </summary>
        Guid Id { get; }

        /// <summary>
        /// Gets the name of the analysis module
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Returns the Short name of the analysis
        /// </summary>
        string ShortName { get; }

        /// <summary>
        /// Gets the year(s) that the module is valid for
        /// </summary>
        string Year { get; }

        /// <summary>
        /// Gets a brief description of the module purpose
        /// </summary>
        string Description { get; }

        /// <summary>
        /// Gets the path to the module image
        /// </summary>
        string IconPath { get; }

        /// <summary>
        /// Returns the set of AnalysisServices that comprise this module
        /// </summary>
        IDictionary<string, IAnalysisService> AnalysisServices { get; }

        /// <summary>
        /// Gets a list of specifications
        /// </summary>
        IList<IAnalysisSpecification> Specifications { get; }

        /// <summary>
        /// The module can preform any resource intensive task needed for it to
        /// function here, it could also be used to set constraints if the module
        /// can only use a subset of types.
        /// </summary>
        void Initialise();

        /// <summary>
        /// Performs an analysis of the test
        /// </summary>
        /// <param name="test">The test to be analysed</param>
        /// <param name="machine">Metadata describing the machine under test</param>
        /// <param name="channelName">
        /// The name of the measurement to be analysed
        /// (axis and any other relevant dimensions of measurement)
        /// </param>
        /// <param name="unitChangeService">The unit service in use by the enclosing application</param>
        /// <param name="analysisKey">The key defined within the module specifying the analysis service to use</param>
        void Analyse(AnalysisTestDocument test, IMachineInfo machine, string channelName, IUnitChangeService unitChangeService, string analysisKey);

        /// <summary>
        /// Un-initialises the plugin to free up any resources being used by the module
        /// </summary>
        void Unload();
    }
}
