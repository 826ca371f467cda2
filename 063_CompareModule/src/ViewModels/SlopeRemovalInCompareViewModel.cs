/*
 * Backs the slope-removal dialog. It exposes detrend methods and averaging types as localized
 * lists, holds the current item of each as an enum value, and tracks whether slope removal is
 * enabled. Each list is built from the enum names, so an item's position is mapped back to an enum
 * member by index. Any real change to a selection, and any change to the enabled flag, marks the
 * model dirty, which is the only condition for Apply to run. Apply and Cancel both set
 * RequestViewClose and record in IsAppliedSlopeRemoval which of the two was chosen.
 */
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Mvvm;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Constants;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Data;
using System.Windows.Input;

namespace CompareModule.ViewModels
{
    public class SlopeRemovalInCompareViewModel : BindableBase, ICloseableView
    {
        #region Constructor

        public SlopeRemovalInCompareViewModel(bool isDetrended, DetrendMethod detrendMethod,
            TrendAvgCalcType trendAvgCalcType, IStringService stringService)
        {
            m_isDirty = false;
            m_stringService = stringService;
            // The enabled flag starts equal to the channel's detrended state.
            m_slopeRemovalEnabled = isDetrended;

            // Prior selections are kept only for a detrended channel; otherwise both fields keep
            // the enum default, the member with value 0.
            if (isDetrended)
            {
                m_detrendMethod = detrendMethod;
                m_averagingType = trendAvgCalcType;
            }

            m_applyCommand = new DelegateCommand(HandleApplyCommand, CanApplySettings);
            m_cancelCommand = new DelegateCommand(HandleCancelCommand);

            m_trendMethodTypes = PopulateTrendingTypesList();
            // The handler is attached before the move, so a move fires it; it assigns the same
            // member back, and the setter's equality check leaves the model clean.
            m_trendMethodTypes.CurrentChanged += TrendMethodTypes_CurrentChanged;
            // The enum's numeric value is used as a list position, which lines up only when the
            // values run consecutively from zero; for example, value 2 selects list item 2, whose
            // handler maps back to the member with value 2.
            m_trendMethodTypes.MoveCurrentToPosition((int)DetrendMethod);

            m_trendAveragingTypes = PopulateAveragingTypes();
            m_trendAveragingTypes.CurrentChanged += TrendAveragingType_CurrentChanged;
            m_trendAveragingTypes.MoveCurrentToPosition((int)AveragingType);
        }

        #endregion Constructor

        #region Commands

        public ICommand ApplySlopeRemovalCommand { get { return m_applyCommand; } }

        public ICommand CloseSlopeRemovalCommand { get { return m_cancelCommand; } }

        #endregion Commands

        #region Properties

        public TrendAvgCalcType AveragingType
        {
            get { return m_averagingType; }
            private set
            {
                // Only a real change marks the model dirty and re-evaluates Apply.
                if (value != m_averagingType)
                {
                    m_averagingType = value;
                    m_isDirty = true;
                    OnPropertyChanged(() => AveragingType);
                    m_applyCommand.RaiseCanExecuteChanged();
                }
            }
        }

        public DetrendMethod DetrendMethod
        {
            get { return m_detrendMethod; }
            private set
            {
                if (value != m_detrendMethod)
                {
                    m_detrendMethod = value;
                    m_isDirty = true;
                    OnPropertyChanged(() => DetrendMethod);
                    m_applyCommand.RaiseCanExecuteChanged();
                }
            }
        }

        /// <summary>
        /// Set true by Apply and false by Cancel; it stays false if the dialog closes without
        /// either command.
        /// </summary>
        public bool IsAppliedSlopeRemoval { get; set; }

        public bool IsTestDetrended
        {
            // Exposes the enabled flag as it stands when the dialog closes, which
            // SlopeRemovalService copies out.
            get { return SlopeRemovalEnabled; }
        }

        public bool RequestViewClose
        {
            get { return m_requestViewClose; }
            // The change notification is raised even when the value is unchanged.
            set { m_requestViewClose = value; OnPropertyChanged(() => RequestViewClose); }
        }

        public bool SlopeRemovalEnabled
        {
            get { return m_slopeRemovalEnabled; }
            set
            {
                if (value != m_slopeRemovalEnabled)
                {
                    m_isDirty = true;
                    m_slopeRemovalEnabled = value;
                }

                // Unlike the two selection setters, notification and the CanExecute refresh happen
                // even when the value is unchanged.
                OnPropertyChanged(() => SlopeRemovalEnabled);
                m_applyCommand.RaiseCanExecuteChanged();
            }
        }

        public string Title
        {
            get { return "Apply slope removal"; }
        }

        public ICollectionView TrendAveragingTypes
        {
            get { return m_trendAveragingTypes; }
        }

        public ICollectionView TrendMethodTypes
        {
            get { return m_trendMethodTypes; }
        }

        #endregion Properties

        #region Private Methods

        private bool CanApplySettings()
        {
            // Apply stays enabled once any setting has changed since construction; changing a
            // setting back to its original value does not disable it, since nothing clears the
            // flag.
            return m_isDirty;
        }

        /// <summary>
        /// This method turns the TrendAvgCalcType enum into a list, and formats the list items's names
        /// </summary>
        /// <returns>A list containing the method-averaging types</returns>
        private ListCollectionView PopulateAveragingTypes()
        {
            var _averageTypes = new List<string>();
            foreach (var _type in Enum.GetNames(typeof(TrendAvgCalcType)))
                _averageTypes.Add(m_stringService.GetString("_" + _type));
            return new ListCollectionView(_averageTypes);
        }

        /// <summary>
        /// This method turns the DetrendMethod enum into a list, and formats the list items's names
        /// </summary>
        /// <returns>A list containing the detrending types</returns>
        private ListCollectionView PopulateTrendingTypesList()
        {
            var _detrendTypes = new List<string>();
            foreach (var _type in Enum.GetNames(typeof(DetrendMethod)))
                _detrendTypes.Add(m_stringService.GetString("_" + _type));
            return new ListCollectionView(_detrendTypes);
        }

        private void HandleApplyCommand()
        {
            IsAppliedSlopeRemoval = true;
            RequestViewClose = true;
        }

        private void HandleCancelCommand()
        {
            RequestViewClose = true;
            IsAppliedSlopeRemoval = false;
        }

        private void TrendAveragingType_CurrentChanged(object sender, EventArgs e)
        {
            // CurrentPosition is -1 when no item is current, and in that case the selection is
            // left as it was.
            var _itemIndex = m_trendAveragingTypes.CurrentPosition;
            if (_itemIndex > -1)
            {
                // Enum.GetValues returns members in the same order that GetNames gave the list
                // items, so index 1 maps to the member whose name produced item 1.
                var _selectedType = (TrendAvgCalcType)Enum.GetValues(typeof(TrendAvgCalcType)).GetValue(_itemIndex);
                AveragingType = _selectedType;
            }
        }

        private void TrendMethodTypes_CurrentChanged(object sender, EventArgs e)
        {
            var _itemIndex = m_trendMethodTypes.CurrentPosition;
            if (_itemIndex > -1)
            {
                var _selectedType = (DetrendMethod)Enum.GetValues(typeof(DetrendMethod)).GetValue(_itemIndex);
                DetrendMethod = _selectedType;
            }
        }

        #endregion Private Methods

        #region Fields

        private readonly DelegateCommand m_applyCommand;
        private readonly DelegateCommand m_cancelCommand;
        private readonly IStringService m_stringService;
        private readonly ListCollectionView m_trendAveragingTypes;
        private readonly ICollectionView m_trendMethodTypes;
        /// <summary>
        /// Set by any change to a selection or to the enabled state and never cleared; it alone
        /// gates the Apply command.
        /// </summary>
        private bool m_isDirty;
        private bool m_requestViewClose;
        private bool m_slopeRemovalEnabled;
        private DetrendMethod m_detrendMethod;
        private TrendAvgCalcType m_averagingType;

        #endregion Fields
    }
}
