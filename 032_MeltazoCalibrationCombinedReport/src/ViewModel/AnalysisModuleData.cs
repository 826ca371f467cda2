namespace Meltazo.Calibration.CombinedReport.ViewModel
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Windows.Controls;
    using System.Xml.Serialization;
    using Microsoft.Practices.Prism;
    using Microsoft.Practices.Prism.Mvvm;
    using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
    using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;
    using Meltazo.Calibration.Valrevia.Model;
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using Meltazo.Calibration.Valrevia.Model.Test;

    /// <summary>
    /// View Model to Store Analysis Sub Component Dopdown
    /// </summary>
    [Serializable]
    public class AnalysisModuleData : BindableBase
    {
        /// <summary>
        /// Local Storage of Sub Analysis Aspects
        /// </summary>
        private ObservableCollection<ChildrenData> m_children;

        /// <summary>
        /// Local storage for position
        /// </summary>
        private int m_position;

        /// <summary>
        /// Initializes a new instance of the <see cref="AnalysisModuleData"/> class.
        /// </summary>
        /// <param name="printableModule">Printable List of modules to be stored</param>
        /// <param name="name">Name to be stored</param>
        /// <param name="position">Vertical position of the sequence of analysis</param>
        public AnalysisModuleData(List<ChildrenData> printableModule, string name, int position)
        {
            // The list is copied into a new collection; a null list throws here.
            this.Children = new ObservableCollection<ChildrenData>(printableModule);
            this.ModuleName = name;
            this.Position = position;
            // Conformance always starts as not available and is not serialized, so it is never
            // restored from the saved file.
            this.SpecificationConformance = SpecificationConformance.NotApplicable;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AnalysisModuleData"/> class.
        /// </summary>
        public AnalysisModuleData()
        {
        }

        /// <summary>
        /// Gets or sets the Children of a Analysis Module
        /// </summary>
        public ObservableCollection<ChildrenData> Children
        {
            get
            {
                return this.m_children;
            }

            set
            {
                this.m_children = value;
                // Only replacing the whole collection raises this notification; changes inside the
                // collection are reported by the collection itself.
                this.OnPropertyChanged(() => this.Children);
            }
        }

        /// <summary>
        /// Gets or sets the Name of control
        /// </summary>
        public string DragDropContex { get; set; }

        /// <summary>
        /// Gets or sets the Name of Module
        /// </summary>
        public string ModuleName { get; set; }

        /// <summary>
        /// Gets or sets position of the stored module
        /// </summary>
        [XmlElement]
        public int Position
        {
            get
            {
                return this.m_position;
            }

            set
            {
                // Setting the same position again raises no change notification.
                if (this.m_position != value)
                {
                    this.m_position = value;
                    this.OnPropertyChanged(() => this.Position);
                }
            }
        }

        /// <summary>
        /// Gets or sets the specification Conformance of the module
        /// </summary>
        [XmlIgnore]
        public SpecificationConformance SpecificationConformance { get; set; }
    }
}
