using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.BusinessEntities
{
    /// <summary>
    /// Maps chart positions to flat collection indexes and reads measurements and targets by them.
    /// Implementations define the storage order.
    /// </summary>
    public interface IMeasurementAdapter
    {
        /// <summary>
        /// Calculates the index into measurement collection based upon a chart position
        /// </summary>
        /// <param name="run">
        /// The run index on the chart. Note that for bidirectional tests the run index is not the run performed (which is 0 or 1).  
        /// In most cases you should use the GetIndex(int, int, out <see cref="ApproachDirectionKind"/>, <see cref="TargetInfo"/>) 
        /// method, which sets the direction parameter and can be used in LINQ expressions.
        /// </param>
        /// <param name="target">The target.</param>
        /// <param name="direction"><see cref="ApproachDirectionKind"/>.</param>
        /// <param name="targetInfo"></param>
        /// <returns>The calculated index.</returns>
        int GetIndex(int run, int target, ApproachDirectionKind direction, TargetInfo targetInfo);

        /// <summary>
        /// Gets the index into the measurements collection based upon the bidirectional run index a chart position.
        /// </summary>
        /// <param name="run">
        /// The index of a run shown on a chart. 
        /// </param>
        /// <param name="target">
        /// The target index.
        /// </param>
        /// <param name="direction">
        /// When the method returns, contains the approach direction.
        /// </param>
        /// <param name="targetInfo">
        /// Describes the test.
        /// </param>
        /// <returns>
        /// The index of the measurement.
        /// </returns>
        int GetIndex(int run, int target, out ApproachDirectionKind direction, TargetInfo targetInfo);

        /// <summary>
        /// Extracts the <see cref="Measurement"/> based upon index to the chart for a Linear acceptance test in the Normal sequence form, 
        /// e.g. the measurements are ordered by run, target and readingindex. 
        /// </summary>
        /// <param name="run">
        /// The run index on a chart (a value between 0 and (NumberOfRuns-1), the direction is returned if bidirectional, 
        /// not the bidirectional run.  
        /// </param>
        /// <param name="target">
        /// The target position on a chart. 
        /// </param>
        /// <param name="targetInfo">
        /// Describes the test.  
        /// </param>    
        /// <param name="measurements">
        /// The measurements, run... .      
        /// </param>
        /// <param name="direction">
        /// The approach direction, Forward by default.    
        /// </param>
        /// <returns>
        /// The measurement of null if a measurement could not be extracted. 
        /// </returns>
        Measurement? GetMeasurement(int run, int target, TargetInfo targetInfo, MeasurementCollection measurements, ApproachDirectionKind direction = ApproachDirectionKind.Forward);

        /// <summary>
        /// Extracts the <see cref="Measurement"/> based upon the bidirectional run index. 
        /// </summary>
        /// <param name="runIndexBidirectional">
        /// The run index a value between 0 and NumberOfRuns, in a bi-directional test, 
        /// odd numbers represent the reverse leg of the bidirectional run and 
        /// have a Direction of Reverse. 
        /// </param>
        /// <param name="target">
        /// The target position on a chart. 
        /// </param>
        /// <param name="targetInfo">
        /// Describes the test.  
        /// </param>    
        /// <param name="measurements">
        /// The measurements, run... .      
        /// </param>
        /// <param name="direction">
        /// When the method returns, contains null or the individual run direction.  
        /// </param>
        /// <returns>
        /// The measurement of null if a measurement could not be extracted. 
        /// </returns>
        Measurement? GetMeasurement(int runIndexBidirectional, int target, TargetInfo targetInfo, MeasurementCollection measurements, out ApproachDirectionKind direction);

        /// <summary>
        /// Extracts the <see cref="Target"/> from the collection based an index to the chart for 
        /// a Linear acceptance test in the Normal sequence form, e.g. the targets are ordered by run, target and readingindex. 
        /// </summary>
        /// <param name="run">
        /// The run index on a chart (a value between 0 and (NumberOfRuns-1), the direction is returned if bidirectional, 
        /// not the bidirectional run.  
        /// </param>
        /// <param name="target">
        /// The target position on a chart. 
        /// </param>
        /// <param name="targetInfo">
        /// Describes the test.  
        /// </param>
        /// <param name="targets">
        /// The targets.
        /// </param>   
        /// <param name="direction">
        /// The approach direction, Forward by default.  
        /// </param>
        /// <returns>
        /// The target of null if a target could not be extracted. 
        /// </returns>
        Target? GetTarget(int run, int target, TargetInfo targetInfo, TargetCollection targets, ApproachDirectionKind direction = ApproachDirectionKind.Forward);

        /// <summary>
        /// Extracts the target from the collection based upon the bidirectional run index. 
        /// </summary>
        /// <param name="runIndexBidirectional">
        /// The run index a value between 0 and NumberOfRuns, in a bi-directional test, 
        /// odd numbers represent the reverse leg of the bidirectional run and 
        /// have a Direction of Reverse. 
        /// </param>
        /// <param name="target">
        /// The target position on a chart. 
        /// </param>
        /// <param name="targets">
        /// The targets.
        /// </param>   
        /// <param name="targetInfo">Describes the test.</param>
        /// <param name="direction">
        /// When the method returns, contains null or the individual run direction. 
        /// </param>
        /// <returns>
        /// The target or null if a target could not be extracted. 
        /// </returns>
        Target? GetTarget(int runIndexBidirectional, int target, TargetInfo targetInfo, TargetCollection targets, out ApproachDirectionKind direction);
    }
}
