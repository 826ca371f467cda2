using System;
using System.Linq;
using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.BusinessEntities.Adapters
{
   /// <summary>
   /// Maps a chart position (run, target, direction) to a flat index into measurements or targets
   /// stored run by run, each run holding NumberOfTargets entries.
   /// </summary>
   public class LinearAlternateAdapter : IMeasurementAdapter
   {
      /// <summary>
      /// Calculates the index into the Measurement or Target collection based upon the position
      /// on the chart.  
      /// </summary>
      /// <param name="run">
      /// The run index on the chart. Note that for bidirectional tests the run index is not the run shown (which is 0 or 1).  
      /// In most cases you should use the GetIndex(int, int, out <see cref="ApproachDirectionKind"/>, <see cref="TargetInfo"/>) 
      /// method, which sets the direction parameter and can be used in LINQ expressions.
      /// </param>
      /// <param name="target">The target.</param>
      /// <param name="direction"><see cref="ApproachDirectionKind"/>.</param>
      /// <param name="targetInfo"></param>
      /// <returns>
      /// The calculated index.
      /// </returns>
      public int GetIndex(int run, int target, ApproachDirectionKind direction, TargetInfo targetInfo)
      {
         // Stays -1 when targetInfo is null or the run is out of range, so callers must check
         // before indexing.
         int index = -1;

         // The run bound is NumberOfRuns even for bidirectional tests, where the run is doubled
         // afterwards.
         if (targetInfo != null && run < targetInfo.NumberOfRuns && run > -1)
         {
            if (targetInfo.IsBidirectional)
            {
               if (direction == ApproachDirectionKind.Forward)
               {
                  // Forward legs occupy the even stored runs. With 3 targets, run 1 forward starts
                  // at index 2 * 3 = 6.
                  run *= 2;
               }
               else
               {
                  // Reverse legs occupy the odd stored run after their forward leg.
                  run = ((run * 2) + 1);
                  // Reverse legs are stored in reverse target order. With 5 targets, chart target
                  // 1 maps to stored position 3.
                  target = targetInfo.NumberOfTargets - 1 - target;
               }
            }

            // Example: run 2, target 1, 4 targets, not bidirectional, gives 2 * 4 + 1 = 9.
            index = run * targetInfo.NumberOfTargets + target;
         }

         return index;
      }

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
        public int GetIndex(int run, int target, out ApproachDirectionKind direction, TargetInfo targetInfo)
      {
         int index = -1;
         // Direction stays Forward unless a bidirectional odd run sets it to Reverse.
         direction = ApproachDirectionKind.Forward;

         if (targetInfo != null)
         {
            if (!targetInfo.IsBidirectional)
            {
               // The check allows run == NumberOfRuns and run == -1, so the index can fall outside
               // the collection or be negative.
               if (run > targetInfo.NumberOfRuns || run < -1)
               {
                  throw new ArgumentOutOfRangeException("run");
               }
            }

            if (targetInfo.IsBidirectional)
            {
               // Here the run is already the stored bidirectional run, so the bound is twice
               // NumberOfRuns and no doubling follows.
               if (run > targetInfo.NumberOfRuns * 2 || run  < -1)
               {
                  throw new ArgumentOutOfRangeException("run");
               }

               // Sets the direction from the parity of the run and mirrors the target for odd runs
               // before the index is computed.
               SetTargetAndDirectionIfBidirectional(run, ref target, ref direction, targetInfo);
            }

            // Example: bidirectional, 4 targets, run 3, target 0 gives Reverse, target 3, and
            // index 3 * 4 + 3 = 15.
            index = run * targetInfo.NumberOfTargets + target;
         }

         return index;
      }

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
      public Measurement? GetMeasurement(int run, int target, TargetInfo targetInfo, MeasurementCollection measurements, ApproachDirectionKind direction = ApproachDirectionKind.Forward)
      {
         Measurement? measurement = null;

         // Only Linear target sequences with Alternate run sequences are handled. Anything else
         // returns null.
         if (targetInfo != null &&
             targetInfo.TargetSequenceKind == Model.Constants.TargetSequenceKind.Linear &&
             targetInfo.RunSequenceKind == Model.Constants.RunSequenceKind.Alternate)
         {
            int index = GetIndex(run, target, direction, targetInfo);
            // ElementAt throws when GetIndex returns -1 or an index past the end. It does not
            // return null.
            measurement = measurements.ElementAt(index); 
         }

         return measurement;

      }

      /// <summary>
      /// Extracts the <see cref="Measurement"/> based upon the bidirectional run index. 
      /// </summary>
      /// <param name="runIndexBidirectional">
      /// The run index a value between 0 and NumberOfRuns, in a bidirectional test, 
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
      public Measurement? GetMeasurement(int runIndexBidirectional, int target, TargetInfo targetInfo, MeasurementCollection measurements, out ApproachDirectionKind  direction)
      {
         // Set before the sequence check so that callers always get a direction, even when the
         // result is null.
         direction = ApproachDirectionKind.Forward;
         Measurement? measurement = null;

         if (targetInfo != null &&
             targetInfo.TargetSequenceKind == Model.Constants.TargetSequenceKind.Linear &&
             targetInfo.RunSequenceKind == Model.Constants.RunSequenceKind.Alternate)
         {
            // The run is the stored bidirectional run, so the direction comes from its parity.
            int index = GetIndex(runIndexBidirectional, target, out direction, targetInfo);
            measurement = measurements.ElementAt(index);
         }

         return measurement;
      }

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
      public Target? GetTarget(int run, int target, TargetInfo targetInfo, TargetCollection targets, ApproachDirectionKind direction = ApproachDirectionKind.Forward)
      {
         Target? targ = null;

         if (targetInfo != null && targetInfo.TargetSequenceKind == Model.Constants.TargetSequenceKind.Linear && targetInfo.RunSequenceKind == Model.Constants.RunSequenceKind.Alternate)
         {
            int index = GetIndex(run, target, direction, targetInfo);
            // As with measurements, an index of -1 or an index past the end throws here.
            targ = targets.ElementAt(index);
         }

         return targ;
      }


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
      public Target? GetTarget(int runIndexBidirectional, int target, TargetInfo targetInfo, TargetCollection targets, out ApproachDirectionKind direction)
      {
         Target? targ = null;
         // default(ApproachDirectionKind) is the first member, which the measurement overload sets
         // as Forward.
         direction = default(ApproachDirectionKind);

         if (targetInfo != null && targetInfo.TargetSequenceKind == Model.Constants.TargetSequenceKind.Linear && targetInfo.RunSequenceKind == Model.Constants.RunSequenceKind.Alternate)
         {
            int index = GetIndex(runIndexBidirectional, target, out direction, targetInfo);
            targ = targets.ElementAt(index);
         }

         return targ;
      }

        #region helper methods

        /// <summary>
        /// Even runs are Forward. Odd runs are Reverse and have their target mirrored to match the
        /// reversed storage order.
        /// </summary>
        private static void SetTargetAndDirectionIfBidirectional(int run, ref int target, ref ApproachDirectionKind direction, TargetInfo targetInfo)
        {
            if (targetInfo.IsBidirectional)
            {
                if (run % 2 == 0)
                {
                    direction = ApproachDirectionKind.Forward;
                }
                else
                {
                    direction = ApproachDirectionKind.Reverse;
                    target = targetInfo.NumberOfTargets - 1 - target;
                }
            }
        }

        #endregion
    }

}
