namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    using OxyPlot;
    using OxyPlot.Series;
    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;
    using Meltazo.Calibration.Valrevia.Model.Library;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Windows.Input;

    /// <summary>
    /// Defines the interface to model of an object that provides a semantically
    /// meaningful collection of UI elements that view an analysed segment
    /// of a test.
    /// </summary>
    public interface IAnalysisViewProvider : INotifyPropertyChanged
    {
        /// <summary>
        /// The event thrown when the user requests printing the analysis
        /// </summary>
        event EventHandler PrintEvent;

        /// <summary>
        /// Gets the IAnalysisService that generated this view.
        /// </summary>
        IAnalysisService Analyser { get; }

        /// <summary>
        /// Unit in which the analysis values are displayed.
        /// </summary>
        string AnalysisUnit { get; }

        /// <summary>
        /// Describes the analysed characteristic: its axis, machine, date and equipment.
        /// </summary>
        ICharacteristicDescriptionProvider CharacteristicDescription { get; }

        /// <summary>
        /// Collection view over the analysis features, so the UI can sort or filter them without
        /// changing the source.
        /// </summary>
        ICollectionView AnalysisFeatures { get; }

        /// <summary>
        /// Gets OxyPlot.PlotModel for the analysis
        /// </summary>
        PlotModel GraphModel { get; }

        /// <summary>
        /// Environmental readings taken during the test, shown next to the analysis.
        /// </summary>
        IList<TestEnvironmentDataModel> EnvironmentCondition { get; }

        /// <summary>
        /// Returns an ICommand that is bound to the intent
        /// to print the analysis.
        /// </summary>
        ICommand PrintCommand { get; }
    }
}
