namespace Meltazo.Calibration.Jalvifen.Services
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using Meltazo.Calibration.Jalvifen.Models;

    /// <summary>
    /// Represents the service that is responsible for the current test document and thereafter stages of the workflow.
    /// </summary>
    public interface ITestDocumentService
    {
        /// <summary>
        /// Initializes a new test document
        /// </summary>
        void CreateTestDocument();

        /// <summary>
        /// Gets the test info
        /// </summary>
        TestInfo TestInfo { get; }

        /// <summary>
        /// Gets the current test document.
        /// </summary>
        TestDocument Current { get; }

        /// <summary>
        /// Gets or sets the test method.
        /// </summary>
        TestMethod TestMethod { get; set; }

        /// <summary>
        /// Gets a value indicating whether the test method is completed and valid.
        /// </summary>
        bool TestMethodIsValid { get; }

        /// <summary>
        /// Validates a property specifically or the entire model.
        /// </summary>
        /// <param name="propertyValue">The property value.</param>
        /// <param name="propertyName">Name of the property.</param>
        /// <returns>True if valid, otherwise false</returns>
        [SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")]
        bool Validate(object propertyValue, [CallerMemberName]string propertyName = "");

        /// <summary>
        /// Gets a list of validation errors
        /// </summary>
        IReadOnlyList<string> ValidationErrors { get; }

        /// <summary>
        /// Gets the machine definition.
        /// </summary>
        MachineDefinition Machine { get; }

        /// <summary>
        /// Gets the axis definition for the axis under test.
        /// </summary>
        AxisDefinition Axis { get; }

        /// <summary>
        /// Gets or sets the material expansion coefficient.
        /// </summary>
        double MaterialExpansionCoefficient { get; set; }

        /// <summary>
        /// Gets or sets the target resolution.
        /// </summary>
        double TargetResolution { get; set; }

        /// <summary>
        /// Gets or sets the name of the nominated primary channel
        /// </summary>
        string PrimaryChannelName { get; set; }

        /// <summary>
        /// Create a set of targets that start at the first target value and finish at the last target value in increments of the specified interval.
        /// </summary>
        /// <param name="firstTarget">The first target value.</param>
        /// <param name="lastTarget">The last target value.</param>
        /// <param name="targetInterval">The target interval.</param>
        /// <param name="numberOfTargetsPerRun">The number of targets per run.</param>
        /// <exception cref="System.ArgumentOutOfRangeException">
        /// <item><paramref name="firstTarget"/> equals <paramref name="lastTarget"/></item>
        /// <item><paramref name="targetInterval"/> is greater than or equal to 1/4 the distance from <paramref name="firstTarget"/> to <paramref name="lastTarget"/> and is not equal to zero</item>
        /// </exception>
        void ModifyTargets(double firstTarget, double lastTarget, double targetInterval, int numberOfTargetsPerRun);

        /// <summary>
        /// Determines is the total number of targets is valid, otherwise displays a warning
        /// </summary>
        /// <param name="numberOfTargetsPerRun">The number of targets per run.</param>
        /// <param name="isBidirectional">Indicates if the run is in bidirectional mode, otherwise uniDirectional</param>
        /// <param name="numberOfRuns">The number of runs.</param>
        bool ValidateTotalTargets(int numberOfTargetsPerRun, bool isBidirectional, int numberOfRuns);
    }
}
