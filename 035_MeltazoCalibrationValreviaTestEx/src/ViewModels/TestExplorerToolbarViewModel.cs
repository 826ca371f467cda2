/*
 * Works out when the compare, error compensation and zero-point offset commands are enabled for
 * one analysis test. Duplicate targets are checked once in the constructor. The rest of each
 * can-execute rule reads the test's first channel, its system tags and the two enable flags each
 * time it is queried. Setting CompareEnabled or ZeroPointOffsetEnabled makes the commands
 * re-query. Running a command only raises a PropertyChanged with a given name, which a listener on
 * this object must act on. The first-channel checks need the test to have at least one channel.
 */
namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows.Input;
    using Infrastructure.Entities;
    using Infrastructure.Library.ViewModels;
    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.Mvvm;
    using Model;
    using Model.Interface;
    using Model.Library;
    using Model.Test;

    public class TestExplorerToolbarViewModel : BindableBase
    {
        private DelegateCommand m_compareCommand;
        private bool m_compareEnabled;
        private AnalysisTestDocument m_currentTest;
        private DelegateCommand m_errorCompensationCommand;
        private bool m_hasDuplicateTargets;
        private bool m_isNotLicensed;
        private bool m_zeroPointOffsetEnabled;
        private DelegateCommand m_zeroPointOffsetCommand;

        /// <summary>
        /// Initializes a new instance of the <see cref="TestExplorerToolbarViewModel"/> class. 
        /// </summary>
        /// <param name="test">The analysis test.</param>
        public TestExplorerToolbarViewModel(AnalysisTestDocument test)
        {
            m_currentTest = test;
            // Computed once here; the field is never recomputed, so later changes to the test's
            // targets are not seen.
            m_hasDuplicateTargets = this.CheckDuplicateTargetExistence();
            m_compareCommand = new DelegateCommand(this.CompareHandler, this.IsCompareAllowed);
            m_errorCompensationCommand = new DelegateCommand(this.ErrorCompHandler, this.IsErrorCompensationAllowed);
            m_zeroPointOffsetCommand = new DelegateCommand(this.ZeroPointOffsetHandler, this.IsZeroOffsetAllowed);
        }

        /// <summary>
        /// Gets the CompareCommand.
        /// </summary>
        public ICommand CompareCommand
        {
            get { return m_compareCommand; }
        }

        public bool CompareEnabled
        {
            get { return m_compareEnabled; }

            set
            {
                // Only a real change triggers re-queries. All three commands are notified,
                // although error compensation does not read this flag. No PropertyChanged is
                // raised for CompareEnabled itself.
                if (m_compareEnabled != value)
                {
                    m_compareEnabled = value;
                    this.m_zeroPointOffsetCommand.RaiseCanExecuteChanged();
                    this.m_compareCommand.RaiseCanExecuteChanged();
                    this.m_errorCompensationCommand.RaiseCanExecuteChanged();
                }
            }
        }

        /// <summary>
        /// Gets the ErrorCompensationCommand.
        /// </summary>
        public ICommand ErrorCompensationCommand
        {
            get { return m_errorCompensationCommand; }
        }

        public bool IsNotLicenced
        {
            get
            {
                return m_isNotLicensed;
            }

            set
            {
                m_isNotLicensed = value;
                OnPropertyChanged(() => this.IsNotLicenced);
            }
        }

        /// <summary>
        /// Gets the ZeroPointOffsetCommand.
        /// </summary>
        public ICommand ZeroPointOffsetCommand
        {
            get { return m_zeroPointOffsetCommand; }
        }

        public bool ZeroPointOffsetEnabled
        {
            get
            {
                return m_zeroPointOffsetEnabled;
            }

            set
            {
                // With at least one measurement channel the flag is forced true whatever is
                // assigned; e.g. a test with two non-environmental channels ignores an assignment
                // of false. A test with only environmental channels takes the value as given. The
                // notifications fire even when nothing changed.
                if (this.GetChannelCount(m_currentTest.TestDoc) >= 1)
                {
                    //Check whether we have atleast channels, if so enable command.
                    m_zeroPointOffsetEnabled = true;
                }
                else
                {
                    m_zeroPointOffsetEnabled = value;
                }

                this.m_zeroPointOffsetCommand.RaiseCanExecuteChanged();
                OnPropertyChanged(() => this.ZeroPointOffsetEnabled);
            }
        }

        /// <summary>
        /// Counts only non-environmental channels, e.g. two measurement channels plus one
        /// environmental channel give 2.
        /// </summary>
        public int GetChannelCount(ITestDocument testDoc)
        {
            int cccount = 0;
            foreach (KeyValuePair<string, ChannelInfo> entry in testDoc.Channels)
            {
                if (ChannelLibrary.IsEnvironmentalChannel(entry.Value) == false)
                {
                    cccount++;
                }
            }

            return cccount;
        }

        private bool CheckDuplicateTargetExistence()
        {
            //Some older tests do not have any targets
            bool duplicateTargetExists = false;
            var targetSet = m_currentTest.TestDoc.Method.TargetInfo.Targets;

            // Duplicates are looked for only when there are no pseudo targets; otherwise the
            // result stays false.
            if (m_currentTest.TestDoc.Method.TargetInfo.ContainsPseudoTargets == false)
            {
                List<double> listTargets = new List<double>();
                listTargets = targetSet.Select(M => M.Quantity).ToList();
                // Sorting puts equal quantities next to each other so one pass over neighbours
                // finds them: 5, 1, 5 sorts to 1, 5, 5, and indexes 1 and 2 match. Zero or one
                // target skips the loop and gives false. Quantities are compared with exact double
                // equality.
                listTargets.Sort();

                for (int i = 0; i < listTargets.Count - 1; i++)
                {
                    if (listTargets[i] == listTargets[i + 1])
                    {
                        duplicateTargetExists = true;
                        break;
                    }
                }
            }

            return duplicateTargetExists;
        }

        /// <summary>
        /// Invokes Compare command.
        /// </summary>
        private void CompareHandler()
        {
            // Running the command only raises a PropertyChanged named after it; the actual
            // comparison is up to a listener.
            this.OnPropertyChanged("CompareCommand");
        }
        
        private void ErrorCompHandler()
        {
            this.OnPropertyChanged("ErrorCompensationCommand");
        }
        
        private bool IsCompareAllowed()
        {
            // Compare needs the flag, the licence check and a first channel that is not a flatness
            // channel. It is then refused if a system tag equals "Incomplete" exactly, with case
            // mattering.
            if (CompareEnabled && IsLicenceValid() && IsNotFlatness())
            {
                //If incomplete tag is not there, we can show compare option.
                //else we cannot show the comparison.
                return string.IsNullOrEmpty(m_currentTest.TestDoc.SystemTags.FirstOrDefault(c => c.Equals("Incomplete")));
            }

            return false;
        }

        /// <summary>
        /// Unlike compare, this rule ignores CompareEnabled; it needs no pseudo targets, no
        /// duplicate quantities, a first channel that is neither dynamic nor flatness, and no
        /// "Incomplete" system tag.
        /// </summary>
        private bool IsErrorCompensationAllowed()
        {
            //If incomplete tag is not there, we can show compare option.
            //else we cannot show the comparison.
            if (IsLicenceValid() && !m_currentTest.TestDoc.Method.TargetInfo.ContainsPseudoTargets && !m_hasDuplicateTargets && (this.IsNotDynamic() && this.IsNotFlatness()))
            {
                 return string.IsNullOrEmpty(m_currentTest.TestDoc.SystemTags.FirstOrDefault(c => c.Equals("Incomplete")));
            }

            return false;
        }

        private bool IsLicenceValid()
        {
            return true;//For the time being, lets set the sensor licence to true always.
        }

        private bool IsNotDynamic()
        {
            // First() throws InvalidOperationException when Channels is empty; only the first
            // entry in the dictionary's enumeration order is inspected.
            return !m_currentTest.TestDoc.Channels.First().Value.IsDynamic;
        }

        private bool IsNotFlatness()
        {
            return !ChannelLibrary.IsFlatnessChannel(m_currentTest.TestDoc.Channels.First().Value.Name);
        }

        private bool IsZeroOffsetAllowed()
        {
            // Zero offset builds on the whole compare rule, adds the duplicate, dynamic, flatness
            // and enable-flag checks, and finally excludes a first channel that is a straightness
            // channel.
            if (this.IsCompareAllowed() && !m_hasDuplicateTargets && this.IsNotDynamic() && this.IsNotFlatness() && m_zeroPointOffsetEnabled)
            {
                if (string.IsNullOrEmpty(m_currentTest.TestDoc.SystemTags.FirstOrDefault(c => c.Equals("Incomplete"))))
                {
                    return !ChannelLibrary.IsStraightnessChannel(m_currentTest.TestDoc.Channels.First().Value.Name);
                }
            }

            return false;
        }

        private void ZeroPointOffsetHandler()
        {
            // The name raised is "ZeroPointOffset", not the command property's name, so listeners
            // must match this exact string.
            this.OnPropertyChanged("ZeroPointOffset");
        }
    }
}
