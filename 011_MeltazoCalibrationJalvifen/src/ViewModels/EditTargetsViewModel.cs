/*
 * Lets the user edit, randomize, confirm or cancel the test's target positions. Targets from the
 * test method are converted to the locale length unit, at a resolution derived from
 * TargetResolution, and shown in DisplayTargets. Two lists indexed like DisplayTargets hold each
 * target's base value and the value last written. This lets randomizing perturb around user edits
 * rather than around earlier random values. Confirm converts the displayed values back to metres
 * and writes them, with the randomized flag, to the test method. Cancel or a
 * TargetSequenceGeneratedEvent rebuilds everything from the test method.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Services;
using Meltazo.Calibration.UnitService.Interface;
using System.Windows.Input;
using Meltazo.Calibration.Jalvifen.Properties;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    public class EditTargetsViewModel :ViewModelBase
    {
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "2")]
        public EditTargetsViewModel(IUnitService unitService, ITestDocumentService testDocumentService, IEventAggregator eventAggregator)
        {
            Guard.ArgumentNotNull(unitService);
            Guard.ArgumentNotNull(testDocumentService);
            Guard.ArgumentNotNull(eventAggregator);

            m_unitService = unitService;
            m_testDocumentService = testDocumentService;

            m_randomizeTargets = new StrongRefDelegateCommand(HandleRandomizeTargets, CanRandomizeTargets);
            m_confirmTargets = new StrongRefDelegateCommand(HandleConfirmTargets, CanConfirmTargets);
            m_cancelTargets = new StrongRefDelegateCommand(HandleCancelTargets, CanCancelTargets);
            // Settings hold a percentage. For example, 10 becomes 0.1, so each randomized target
            // moves at most a tenth of the target interval either way.
            m_randomizationRange = (double)Settings.Default.TargetRandomizerPercentage / 100.0;

            eventAggregator.GetEvent<TargetSequenceGeneratedEvent>().Subscribe(InitializeTargets);

            InitializeTargetsInternal();
            // The flag starts from the test method, so a method that already has random targets
            // opens as randomized.
            m_targetsRandomized = m_testDocumentService.TestMethod.RandomTargets;
        }

        [SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
        public SmartCollection<DisplayableTarget> DisplayTargets
        {
            get { return m_displayTargets; }
            set { m_displayTargets = value; }
        }

        public string TargetUnit
        {
            get { return m_unitService.FindLocaleUnit("UT_LENGTH", "Target").Symbol; }
        }

        public ICommand RandomizeTargets
        {
            get { return m_randomizeTargets; }
        }

        public ICommand ConfirmTargets
        {
            get { return m_confirmTargets; }
        }
        
        public ICommand CancelTargets
        {
            get { return m_cancelTargets; }
        }

        void InitializeTargets(EventArgs e)
        {
            InitializeTargetsInternal();
        }

        /// <summary>
        /// Replaces all three collections rather than clearing them, then raises DisplayTargets so
        /// the view rebinds to the new collection. Both lists start equal to the displayed values.
        /// </summary>
        void InitializeTargetsInternal()
        {
            IUnit unit = m_unitService.FindUnit("metres", "UT_LENGTH", "Target");
            int resolution =  CalculateTargetResolutionInDecimalPlaces(m_testDocumentService.TestMethod.TargetTemplate.TargetResolution);
            
            m_displayTargets = new SmartCollection<DisplayableTarget>();
            m_backingStore = new List<double>();
            m_baseValues = new List<double>();
            foreach (NominalTarget nominalTarget in m_testDocumentService.TestMethod.Targets)
            {
                Measurement currentTarget = new Measurement(nominalTarget.Value, unit, resolution).ToLocale();
                m_displayTargets.Add(new DisplayableTarget(new DisplayableMeasurement(currentTarget), nominalTarget.Order));        
                m_backingStore.Add(currentTarget.Quantity);
                m_baseValues.Add(currentTarget.Quantity);
            }
            RaisePropertyChanged("DisplayTargets");
        }
    
        bool CanConfirmTargets()
        {
            return true;
        }

        bool CanCancelTargets()
        {
            return true;
        }

        /// <summary>
        /// Each displayed target is converted back to metres before ModifyTargets, whatever locale
        /// unit it was shown in.
        /// </summary>
        void HandleConfirmTargets()
        {
            IUnit unit = m_unitService.FindUnit("metres", "UT_LENGTH", "Target");
            List<Double> editedTargets = new List<double>();
            foreach (DisplayableTarget t in m_displayTargets)
            {
                editedTargets.Add(t.Target.Value.ToUnit(unit).Quantity);
            }
            m_testDocumentService.TestMethod.ModifyTargets(editedTargets);
            m_testDocumentService.TestMethod.RandomTargets = m_targetsRandomized;
        }

        /// <summary>
        /// Discards unconfirmed edits and any randomization by reloading from the test method.
        /// </summary>
        void HandleCancelTargets()
        {
            InitializeTargetsInternal();
            m_targetsRandomized = m_testDocumentService.TestMethod.RandomTargets;
        }

        bool CanRandomizeTargets()
        { 
          return true;
        }

        /// <summary>
        /// Only interior targets move, because the loop skips the first and last. With fewer than
        /// three targets nothing changes, yet the randomized flag is still set.
        /// </summary>
        void HandleRandomizeTargets()
        {
            IUnit unit = m_unitService.FindUnit("metres", "UT_LENGTH", "Target");
            Measurement interval = new Measurement(m_testDocumentService.TestMethod.TargetTemplate.TargetInterval, unit);

            for (Int32 i = 1; i < m_displayTargets.Count - 1; i++)
            {
                // A displayed value that differs from the one last written must have been edited
                // by the user, so it becomes the new base to randomize around.
                if (m_backingStore[i] != m_displayTargets[i].Target.Value.Quantity)
                    m_baseValues[i] = m_displayTargets[i].Target.Value.Quantity;

                
                // NextDouble in [0,1) maps to a multiplier in [-range, range). For example, range
                // 0.1 and a draw of 0.75 give 0.05, so a base of 100 with an interval of 10 in the
                // same unit becomes 100.5.
                Double randomMultiplier = (s_random.NextDouble() * 2 - 1) * m_randomizationRange;
                var sample = m_displayTargets[i].Target.Value;
                m_displayTargets[i].Target.Value = new Measurement(m_baseValues[i], sample.Unit) + randomMultiplier * interval;
                // Recorded so the next randomize pass can tell a user edit from this random value.
                m_backingStore[i] = m_displayTargets[i].Target.Value.Quantity;
            }
            m_targetsRandomized = true;
            RaisePropertyChanged("DisplayTargets");
        }

        /// <summary>
        /// Counts the decimal places needed to show the resolution in the locale unit by
        /// multiplying by 10 until the value reaches 1. For example, 0.25 becomes 2.5 after one
        /// step, giving 1 place, and any value of 1 or more gives 0. A zero or negative resolution
        /// would never reach 1, so it is rejected first.
        /// </summary>
        private Int32 CalculateTargetResolutionInDecimalPlaces(Double resolution)
        {
            if (resolution <= 0.0)
                throw new ArgumentOutOfRangeException("resolution");

            IUnit unit = m_unitService.FindUnit("metres", "UT_LENGTH", "Target");
            Measurement targetResolution = new Measurement(resolution, unit);
            Double magnitude = targetResolution.ToLocale().Quantity;
            
            Int32 numberOfDigits = 0;
            while (magnitude < 1)
            {
                magnitude *= 10.0;
                ++numberOfDigits;
            }
            return numberOfDigits;
        }

        IUnitService m_unitService;
        ITestDocumentService m_testDocumentService;
        ICommand m_randomizeTargets;
        StrongRefDelegateCommand m_confirmTargets;
        StrongRefDelegateCommand m_cancelTargets;
        Double m_randomizationRange;
        List<Double> m_baseValues;
        List<Double> m_backingStore;     

        SmartCollection<DisplayableTarget> m_displayTargets;
        bool m_targetsRandomized = false;
        static Random s_random = new Random();   
    }
}
