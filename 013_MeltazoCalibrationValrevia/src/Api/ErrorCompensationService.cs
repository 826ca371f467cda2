/*
 * Computes backlash and error compensation tables for one channel of a calibration test. It
 * configures a CompensationCalculator and copies its output into plain result objects. The Guid
 * overloads block on the repository fetch and go through private ITest overloads that unwrap
 * TestDoc. Every path therefore ends in an ITestDocument overload, where a null test throws the
 * localised not-found message. The compensation methods first push the specifications into
 * ErrorCompViewModel, then set calculator options, call GenerateCompensationValues and read
 * Positions and the error arrays. Units are looked up by name in the UT_LENGTH category.
 */
using System;
using System.Collections.Generic;
using ErrorCompensation;
using ErrorCompensation.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Utility;

namespace Meltazo.Calibration.Valrevia.Api
{
    /// <summary>
    /// Service to compute error compensation
    /// </summary>
    public class ErrorCompensationService
    {
        private readonly IStringService m_stringService;

        private readonly IUnityContainer m_container;
        private readonly ITestRepository m_testRepository;
        private readonly IUnitService m_unitService;
    
        #region New unit service

        public ErrorCompensationService(ITestRepository repository, IUnitService unitService, IUnityContainer container)
        {
            m_testRepository = repository;
            m_unitService = unitService;
            m_container = container;
            // The string service is resolved from the container rather than passed in, so
            // IStringService must already be registered in it when this constructor runs.
            m_stringService = container.Resolve<IStringService>();

        }

        #endregion


        /// <summary>
        /// Compute backlashError.
        /// </summary>
        /// <returns>The backlash error</returns>
        public double ComputeBacklash(Guid testId, string channel, double resolution,  string errorUnit)
        {
            // Blocks on the task through Result; a null test continues into the overload below and
            // throws there.
            var test = m_testRepository.GetTestAsync(testId).Result;  
                    
            return ComputeBacklash(channel, resolution, errorUnit, test);
        }

        public double ComputeBacklash(ITestDocument test, string channel, double resolution, string errorUnit)
        {

            if (test == null)
            {
                throw new ArgumentException(m_stringService.GetString(
                  "TestNotFoundException"));
            }

            // The same unit is looked up twice: once to build the calculator and once as the unit
            // the backlash is reported in.
            IUnit calibrationUnit = m_unitService.FindUnit(errorUnit, "UT_LENGTH");            

            CompensationCalculator ec = new CompensationCalculator(test, calibrationUnit);

            // Raw errors are requested at full precision, and the caller's resolution becomes the
            // calculator's compensation resolution.
            ec.ComputeRawErrorsWithFullPrecision = true;
            ec.CompensationResolution = resolution;

            IUnit UnitError = m_unitService.FindUnit(errorUnit, "UT_LENGTH");

            return ec.ComputeBacklashError(channel, UnitError);
        }


        /// <summary>
        /// Compute Combined error compensation.
        /// </summary>
        /// <returns>List<CombinedErrorCompensationResult> the computed combined compensations</returns>
        public IList<CombinedErrorCompensationResult> ComputeCombinedErrorCompensation(ITestDocument test, string channel,
            CompensationSpecifications specifications, bool signConventionIsError, bool containsAbsError)
        {
            if (test == null)
            {
                throw new ArgumentException(m_stringService.GetString(
                  "TestNotFoundException"));
            }

            // Positions are expressed in TargetUnit and raw errors are read in ErrorUnit. Both
            // names are looked up in the UT_LENGTH category.
            IUnit positionCompensationUnit = m_unitService.FindUnit(specifications.TargetUnit, "UT_LENGTH");
            IUnit errorUnit = m_unitService.FindUnit(specifications.ErrorUnit, "UT_LENGTH");


            // This need to be fully refactored such that the real calculations and the test function
            // below use the same services and their underlying data

            // First, create an AnalysisTestDocument to validate the data

            AnalysisTestDocument analysisTestDoc = new AnalysisTestDocument()
            {
                Id = Guid.Empty,
                TestDoc = test as CalibrationTestDocument,
            };
            // Only pushes the parameters into a view model and reads nothing back; the calculator
            // below takes its values straight from specifications.
            ValidateParameters(analysisTestDoc, channel, specifications, m_container);

            CompensationCalculator ec = new CompensationCalculator(test, positionCompensationUnit);

            ec.ComputeRawErrorsWithFullPrecision = true;
            // CombinedTable true gives one error column per position, read below from AbsError1 or
            // IncrError1.
            ec.CombinedTable = true;
            ec.CompensationResolution = specifications.ErrorResolution;
            ec.CompensationInterval = specifications.Interval;
            ec.ReferencePosition = specifications.ReferencePosition;
            ec.StartPosition = specifications.StartPosition;
            ec.EndPosition = specifications.EndPosition;
            ec.SignConventionError = signConventionIsError;
            // Runs after every option above has been set; the loop then reads its Positions and
            // error arrays.
            ec.GenerateCompensationValues(channel, errorUnit, positionCompensationUnit);

            var combinedErrorCompensations = new List<CombinedErrorCompensationResult>();
            // The row count follows Positions, and each error array is indexed with the same i.
            for (int i = 0; i < ec.Positions.Count; i++)
            {
                CombinedErrorCompensationResult compensation = new CombinedErrorCompensationResult();
                // Index is one-based: the first position, i = 0, gets Index 1.
                compensation.Index = i + 1;
                compensation.Position = ec.Positions[i].ToUnit(positionCompensationUnit).Quantity;
                         
                // containsAbsError selects the absolute errors over the incremental ones; the
                // other array is not read.
                if (containsAbsError)
                {
                    compensation.Combined = ec.AbsError1[i];
                }
                else
                {
                    compensation.Combined = ec.IncrError1[i];
                }

                combinedErrorCompensations.Add(compensation);
            }
            return combinedErrorCompensations;
        }


        /// <summary>
        /// Compute combined error compensation.
        /// </summary>
        /// <returns>List<CombinedErrorCompensationResult> the computed combined compensations</returns>
        public IList<CombinedErrorCompensationResult> ComputeCombinedErrorCompensation(Guid testId, string channel,
            CompensationSpecifications specifications, bool signConventionIsError, bool containsAbsError)
        {
            // specifications is checked before the repository is queried, so a null fails without
            // fetching the test.
            Guard.ArgumentNotNull(specifications, "specifications");

            var test = m_testRepository.GetTestAsync(testId).Result;

            return ComputeCombinedErrorCompensation(channel, specifications, signConventionIsError,
                containsAbsError, test);
        }

        /// <summary>
        /// Compute separate error compensation.
        /// </summary>
        /// <returns>List<SeparateErrorCompensationResult> the computed separate compensations</returns>
        public IList<SeparateErrorCompensationResult> ComputeSeparateErrorCompensation(ITestDocument test, string channel,
            CompensationSpecifications specifications, bool signConventionIsError, bool containsAbsError)
        {
            // specifications is checked before the test, so a null specifications fails even when
            // the test is also null.
            Guard.ArgumentNotNull(specifications, "specifications");

            if (test == null)
            {
                throw new ArgumentException(m_stringService.GetString(
                  "TestNotFoundException"));
            }

            IUnit positionCompensationUnit = m_unitService.FindUnit(specifications.TargetUnit, "UT_LENGTH");
            IUnit errorUnit = m_unitService.FindUnit(specifications.ErrorUnit, "UT_LENGTH");

            // This need to be fully refactored such that the real calculations and the test function
            // below use the same services and their underlying data

            // First, create an AnalysisTestDocument to validate the data

            AnalysisTestDocument analysisTestDoc = new AnalysisTestDocument()
            {
                Id = Guid.Empty,
                TestDoc = test as CalibrationTestDocument,
            };
            ValidateParameters(analysisTestDoc, channel, specifications, m_container);

            CompensationCalculator ec = new CompensationCalculator(test, positionCompensationUnit);

            ec.ComputeRawErrorsWithFullPrecision = true;
            // CombinedTable false gives separate forward and reverse columns, taken from arrays 1
            // and 2.
            ec.CombinedTable = false;
            ec.CompensationResolution = specifications.ErrorResolution;
            ec.CompensationInterval = specifications.Interval;
            ec.ReferencePosition = specifications.ReferencePosition;
            ec.StartPosition = specifications.StartPosition;
            ec.EndPosition = specifications.EndPosition;
            ec.SignConventionError = signConventionIsError;
            ec.GenerateCompensationValues(channel, errorUnit, positionCompensationUnit);

            var separateErrorCompensations = new List<SeparateErrorCompensationResult>();
            for (int i = 0; i < ec.Positions.Count; i++)
            {
                SeparateErrorCompensationResult compensation = new SeparateErrorCompensationResult();
                compensation.Index = i + 1;
                compensation.Position = ec.Positions[i].ToUnit(positionCompensationUnit).Quantity;

                // For example, with containsAbsError the row for i = 2 gets Index 3, Forward =
                // AbsError1[2] and Reverse = AbsError2[2]; otherwise the IncrError arrays supply
                // the same slots.
                if (containsAbsError)
                {
                    compensation.Forward = ec.AbsError1[i];
                    compensation.Reverse = ec.AbsError2[i];
                }
                else
                {
                    compensation.Forward = ec.IncrError1[i];
                    compensation.Reverse = ec.IncrError2[i];
                }

                separateErrorCompensations.Add(compensation);
            }

            return separateErrorCompensations;
        }

        public IList<SeparateErrorCompensationResult> ComputeSeparateErrorCompensation(Guid testId, string channel,
            CompensationSpecifications specifications, bool signConventionIsError, bool containsAbsError)
        {
            // Blocks on the repository fetch; a null result flows on to the not-found exception.
            var test = m_testRepository.GetTestAsync(testId).Result;

            return ComputeSeparateErrorCompensation(channel, specifications, signConventionIsError,
                containsAbsError, test);
        }

        /// <summary>
        /// Unwraps the fetched ITest to its TestDoc. A null test is forwarded as null, and the cast
        /// selects the public overload, which raises the not-found message.
        /// </summary>
        private double ComputeBacklash(string channel, double resolution, string errorUnit, ITest test)
        {

            if (test == null)
            {
                return ComputeBacklash((ITestDocument)null, channel, resolution, errorUnit);
            }
            else
            {
                return ComputeBacklash(test.TestDoc, channel, resolution, errorUnit);
            }
        }

        /// <summary>
        /// Same unwrapping as for backlash, leading to the combined-table overload.
        /// </summary>
        private IList<CombinedErrorCompensationResult> ComputeCombinedErrorCompensation(string channel,
            CompensationSpecifications specifications, bool signConventionIsError, bool containsAbsError, ITest test)
        {

            if (test == null)
            {
                return ComputeCombinedErrorCompensation((ITestDocument)null, channel, specifications,
                    signConventionIsError, containsAbsError);
            }
            else
            {
                return ComputeCombinedErrorCompensation(test.TestDoc, channel, specifications,
                    signConventionIsError, containsAbsError);
            }
        }

        /// <summary>
        /// Same unwrapping as for backlash, leading to the separate-table overload.
        /// </summary>
        private IList<SeparateErrorCompensationResult> ComputeSeparateErrorCompensation(string channel, 
            CompensationSpecifications specifications, bool signConventionIsError, bool containsAbsError, ITest test)
        {

            if (test == null)
            {
                return ComputeSeparateErrorCompensation((ITestDocument)null, channel, specifications, 
                    signConventionIsError, containsAbsError);
            }
            else
            {
                return ComputeSeparateErrorCompensation(test.TestDoc, channel, specifications, 
                    signConventionIsError, containsAbsError);
            }
        }

        /// <summary>
        /// Builds an ErrorCompViewModel for the wrapped test and channel and assigns the start, end
        /// and reference positions, the resolution and the interval. Nothing is returned, so the
        /// caller is affected only by exceptions the view model may throw.
        /// </summary>
        private void ValidateParameters(ITest test, string channel,
            CompensationSpecifications specifications, IUnityContainer unityContainer)
        {
            var vm = new ErrorCompViewModel(test, channel, unityContainer);

            vm.SetParams(specifications.StartPosition, specifications.EndPosition, specifications.ReferencePosition);
            // Resolution and interval are passed as text, formatted by ToString with the current
            // culture.
            vm.CompensationResolution = specifications.ErrorResolution.ToString();
            vm.CompensationInterval = specifications.Interval.ToString();
        }
    }
}
