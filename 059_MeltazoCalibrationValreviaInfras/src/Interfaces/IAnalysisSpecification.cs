namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    using System.Collections.Generic;
    using Entities;
    using Constants;

    /// <summary>
    /// Generic view model for analysis specifications. An Analysis specification
    /// is a set of measurement criteria which must be met by a test so that that test
    /// can be considered as a conforming device. For instance, the ISO 230 Part 2 analysis
    /// will result in a list of implementations of <see cref="IAnalysisSpecification"/>, 
    /// one for each level of ISO 10380 conformance.
    /// </summary>
    public interface IAnalysisSpecification
    {
        /// <summary>
        /// Gets the name of the specification.
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Sets the list of analysis inputs that are to be subject to this specification
        /// </summary>
        IList<AnalysisInput> Inputs { set; }

        /// <summary>
        /// Returns whether the assets being subject to this specification
        /// conform to the standard set out by the methodology used to create
        /// the specification
        /// </summary>
        /// <returns>
        /// Whether the tests under consideration meet the criteria set for the
        /// specification subject of this instance.
        /// </returns>
        SpecificationConformance IsStatisfied();
    }
}
