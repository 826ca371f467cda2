#region

using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Data;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using OxyPlot;
using System.Linq;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;


#endregion


namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels
{
    /// <summary>
    /// ViewModel for the Graph Options.
    /// </summary>
    public class GraphConfigurationViewModel : BindableBase, ICloseableView
    {
        #region Members
        
        private CultureInfo m_curCulture;
        private IDictionary<string, bool> m_validationErrors;
        private IEventAggregator m_eventAggregator;
        private bool m_displayPropValuesChanged;
        private bool m_autoModeSelected;
        private bool m_scaleInputsChanged;
        private bool m_requestViewClose = false;
        private ListCollectionView m_xAxisScaleModes;
        private ListCollectionView m_yAxisScaleModes;
        private MarkerType m_curMarkerStyle;
        private List<IGraphPropertyManipulators> m_graphPropertyManipulators;

        private bool m_reverseMode;
        private int m_lineSize;
        private bool m_showGrid;
        private bool m_showLegend;
        private bool m_showExponentialScale;
        private double m_xBound;
        private double m_yBound;
        private double m_xMin;
        private double m_xMax;
        private double m_yMin;
        private double m_yMax;
        private AxisScaleMode m_xAxisMultiSwitchIndex;
        private AxisScaleMode m_yAxisMultiSwitchIndex;

        private DelegateCommand m_applySettingsCommand;

        /// <summary>
        /// Number of decimal places shown in the axis text boxes; with 6, a bound of 2.5 displays
        /// as "2.500000" in the current culture.
        /// </summary>
        private int m_maxPrecision = 6;
        /// <summary>
        /// Composite format for a pack URI; {0} is replaced by the MarkerType name, e.g. "Circle"
        /// gives ".../MarkerStyles/Circle.png".
        /// </summary>
        private string m_markerStyleImagesPath = @"/Meltazo.Calibration.Valrevia.Presentation.UI;component/Images/MarkerStyles/{0}.png";

        #endregion

        #region Public Methods.

        /// <summary>
        /// Initializes a new instance of the GraphConfigurationViewModel.
        /// </summary>
        public GraphConfigurationViewModel(IEventAggregator ea, object args)
        {
            m_eventAggregator = ea;
            m_displayPropValuesChanged = false;

            RequestViewClose = false;

            // Initialize validation

            m_validationErrors = new DirtyDictionary<string, bool>();

            // The Apply button is enabled only while CanApplySettings returns true, and that is
            // re-queried through RaiseCanExecuteChanged after each edit.
            m_applySettingsCommand = new DelegateCommand(ApplySettings, CanApplySettings);
            // Read before PopulateGraphSettings and before any binding, because all axis text
            // parsing and formatting uses this culture.
            m_curCulture = SettingsManager.Instance.GetCurrentCulture();

            m_xAxisMultiSwitchIndex = AxisScaleMode.Automatic;
            m_yAxisMultiSwitchIndex = AxisScaleMode.Automatic;

            m_graphPropertyManipulators = new List<IGraphPropertyManipulators>();

            // Only a Dictionary of manipulators is accepted; any other argument, or null, leaves
            // the list empty and the marker style options disabled.
            if (args != null)
            {
                if (args is Dictionary<string, IGraphPropertyManipulators>)
                {
                    foreach (var entry in (Dictionary<string, IGraphPropertyManipulators>)args)
                    {
                        m_graphPropertyManipulators.Add(entry.Value);
                    }
                }
            }

            // Loads the stored settings straight into the fields rather than through the setters,
            // so opening the view does not count as a change and Apply stays disabled.
            PopulateGraphSettings();
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Black and white mode property to allow binding.
        /// </summary>
        public bool BwMode
        {
            get
            {
                return m_reverseMode;
            }

            set
            {
                // If value is different, set it
                if (value != m_reverseMode)
                {
                    m_reverseMode = value;

                    DisplayPropertyValueChanged("BwMode");
                }
            }
        }

        /// <summary>
        /// LineSize property to allow binding.
        /// </summary>
        public int LineSize
        {
            get
            {
                return m_lineSize;
            }

            set
            {
                // If value is different, set it
                if (value != m_lineSize)
                {
                    m_lineSize = value;
                    DisplayPropertyValueChanged("LineSize");
                }
            }
        }

        /// <summary>
        /// Boolean binding for the grid checkbox.
        /// </summary>
        public Boolean ShowGrid
        {
            get
            {
                return m_showGrid;
            }

            set
            {
                // If value is different, set it
                if (value != m_showGrid)
                {
                    m_showGrid = value;
                    DisplayPropertyValueChanged("ShowGrid");
                }
            }
        }

        /// <summary>
        /// Boolean binding for the show legend checkbox.
        /// </summary>
        public bool ShowLegend
        {
            get
            {
                return m_showLegend;
            }

            set
            {
                // If value is different, set it
                if (value != m_showLegend)
                {
                    m_showLegend = value;
                    DisplayPropertyValueChanged("ShowLegend");
                }
            }
        }

        /// <summary>
        /// Boolean binding for the show axis values in exponential notation checkbox.
        /// </summary>
        public bool ShowExponentialScale
        {
            get
            {
                return m_showExponentialScale;
            }

            set
            {
                // If value is different, set it
                if (value != m_showExponentialScale)
                {
                    m_showExponentialScale = value;
                    DisplayPropertyValueChanged("ShowExponentialScale");
                }
            }
        }

        /// <summary>
        /// Binding for the X Bound Textbox.
        /// </summary>
        public string XBound
        {
            get
            {
                // The fixed-point format means a value parsed from exponential input such as
                // "1e-8" is shown rounded to 6 decimals, as 0.000000.
                return string.Format(string.Format(m_curCulture, "{0:F" + m_maxPrecision + "}", m_xBound));
            }

            set
            {
                try
                {
                    // Get the absolute of the X Bound String as we only allow these values to be a +ve symmetrical range
                    // New range will be - X Bound -> + X Bound
                    m_xBound = Math.Abs(double.Parse(value, NumberStyles.Float, m_curCulture));
                    ValidateInput("XBound");
                }
                catch (Exception) // Input was invalid
                {
                    AddError("XBound");
                    Validate();
                    // Rethrowing after recording the error lets the WPF binding mark the text box
                    // as invalid, while the entry in the error dictionary keeps Apply disabled.
                    throw;
                }
            }
        }

        /// <summary>
        /// Binding for the Y Bound Textbox.
        /// </summary>
        public string YBound
        {
            get
            {
                return string.Format(string.Format(m_curCulture, "{0:F" + m_maxPrecision + "}", m_yBound));
            }

            set
            {
                try
                {
                    // Get the absolute of the Y Bound String as we only allow these values to be a +ve symmetrical range
                    // New range will be - Y Bound -> + Y Bound
                    m_yBound = Math.Abs(double.Parse(value, NumberStyles.Float, m_curCulture));
                    // ValidateInput runs only after a successful parse, so the old error for this
                    // field is cleared only when the new text is a number.
                    ValidateInput("YBound");
                }
                catch (Exception) // Input was invalid
                {
                    AddError("YBound");
                    Validate();
                    throw;
                }
            }
        }

        /// <summary>
        /// Binding for the min X Textbox.
        /// </summary>
        public string Xmin
        {
            get
            {
                return string.Format(string.Format(m_curCulture, "{0:F" + m_maxPrecision + "}", m_xMin));
            }

            set
            {
                try
                {
                    // Unlike the bounds, min and max keep their sign; their order is checked later
                    // in IsMaxGreaterThanMinValue.
                    m_xMin = double.Parse(value, NumberStyles.Float, m_curCulture);
                    ValidateInput("Xmin");
                }
                catch (Exception) // Input was invalid
                {
                    AddError("Xmin");
                    Validate();
                    throw;
                }
            }
        }

        /// <summary>
        /// Binding for the min Y Textbox.
        /// </summary>
        public string Ymin
        {
            get
            {
                return string.Format(string.Format(m_curCulture, "{0:F" + m_maxPrecision + "}", m_yMin));
            }

            set
            {
                try
                {
                    m_yMin = double.Parse(value, NumberStyles.Float, m_curCulture);
                    ValidateInput("Ymin");
                }
                catch (Exception) // Input was invalid
                {
                    AddError("Ymin");
                    Validate();
                    throw;
                }
            }
        }

        /// <summary>
        /// Binding for the max X Textbox.
        /// </summary>
        public string Xmax
        {
            get
            {
                return string.Format(string.Format(m_curCulture, "{0:F" + m_maxPrecision + "}", m_xMax));
            }

            set
            {
                try
                {
                    m_xMax = double.Parse(value, NumberStyles.Float, m_curCulture);
                    ValidateInput("Xmax");
                }
                catch (Exception) // Input was invalid
                {
                    AddError("Xmax");
                    Validate();
                    throw;
                }
            }
        }

        /// <summary>
        /// Binding for the max Y Textbox.
        /// </summary>
        public string Ymax
        {
            get
            {
                return string.Format(string.Format(m_curCulture, "{0:F" + m_maxPrecision + "}", m_yMax));
            }

            set
            {
                try
                {
                    m_yMax = double.Parse(value, NumberStyles.Float, m_curCulture);
                    ValidateInput("Ymax");
                }
                catch (Exception) // Input was invalid
                {
                    AddError("Ymax");
                    Validate();
                    throw;
                }
            }
        }

        /// <summary>
        /// Binding for the X Center Textblock.
        /// </summary>
        public double XCenter
        {
            get
            {
                // Centered mode always draws about zero, so the centre shown is fixed at 0.
                return 0;
            }
        }

        /// <summary>
        /// Binding for the Y Center Textblock.
        /// </summary>
        public double YCenter
        {
            get
            {
                return 0;
            }
        }

        /// <summary>
        /// Command for options apply button.
        /// </summary>
        public DelegateCommand ApplySettingsCommand
        {
            get
            {
                return m_applySettingsCommand;
            }
        }
        
        /// <summary>
        /// Graph options strings.
        /// </summary>
        public string Title
        {
            get
            {
                return LocalisedResourceService.Instance.GetSettingsCultureString("GraphCustomization");
            }
        }

        /// <summary>
        /// <see cref="ICloseableView"/>
        /// </summary>
        public bool RequestViewClose
        {
            get { return m_requestViewClose; }
            set
            {
                m_requestViewClose = value;
                // Raised on every set, even an unchanged value, so the view sees each close
                // request.
                this.OnPropertyChanged(() => RequestViewClose);
            }
        }

        public ListCollectionView XAxisScaleModes
        {
            get
            {
                return m_xAxisScaleModes;
            }
            set
            {
                m_xAxisScaleModes = value;
                this.OnPropertyChanged(() => XAxisScaleModes);
            }
        }

        public ListCollectionView YAxisScaleModes
        {
            get
            {
                return m_yAxisScaleModes;
            }
            set
            {
                m_yAxisScaleModes = value;
                this.OnPropertyChanged(() => YAxisScaleModes);
            }
        }

        public ListCollectionView AllMarkerTypes { get; set; }

        /// <summary>
        /// Plain auto-property with no change notification; it is set only while the view model is
        /// being built, before the view binds.
        /// </summary>
        public bool MarkerStyleEnabled { get; set; }

        #endregion


        #region Private Methods

        /// <summary>
        /// Populates the localised axis scale mode options for the X and Y axes
        /// and selects the current scale mode of each axis.
        /// </summary>
        private void PopulateScaleModeOptions()
        {
            //List contains the X axis scale mode options
            List<string> AxesScaleMode = new List<string>();

            //List contains the Y axis scale mode options
            List<string> tempScaleMode = new List<string>();

                // The order must match the AxisScaleMode values, because list positions are cast
                // to and from that enum: Automatic, Manual, then Centered.
                AxesScaleMode.Add(LocalisedResourceService.Instance.GetSettingsCultureString("Automatic"));
                AxesScaleMode.Add(LocalisedResourceService.Instance.GetSettingsCultureString("Manual"));
                AxesScaleMode.Add(LocalisedResourceService.Instance.GetSettingsCultureString("Manualcentered"));

                // A separate list for Y, so the two collection views keep their own current item.
                tempScaleMode.Add(LocalisedResourceService.Instance.GetSettingsCultureString("Automatic"));
                tempScaleMode.Add(LocalisedResourceService.Instance.GetSettingsCultureString("Manual"));
                tempScaleMode.Add(LocalisedResourceService.Instance.GetSettingsCultureString("Manualcentered"));

            m_xAxisScaleModes = new ListCollectionView(AxesScaleMode);
            m_yAxisScaleModes = new ListCollectionView(tempScaleMode); 


            // Position the views before attaching the handlers, so the initial selection does not
            // raise a mode change.
            m_xAxisScaleModes.MoveCurrentToPosition((int)m_xAxisMultiSwitchIndex);
            m_yAxisScaleModes.MoveCurrentToPosition((int)m_yAxisMultiSwitchIndex);

            m_xAxisScaleModes.CurrentChanged += XAxisScaleModesCurrentChanged;
            m_yAxisScaleModes.CurrentChanged += YAxisScaleModesCurrentChanged; 
        }



        
        private void PopulateGraphStyleManipulators()
        {
             foreach(IGraphPropertyManipulators graphPropertyManipulator in m_graphPropertyManipulators)
             {
                 // The marker style picker is built only if one of the passed manipulators has the
                 // MarkerStyle key.
                 if(graphPropertyManipulator.StyleKey == GraphViewStyles.MarkerStyle.ToString())
                 {
                     PopulateMarkerStyle();
                     MarkerStyleEnabled = true;
                 }
             }
        }
        
        private void PopulateMarkerStyle()
        {
           List<MarkerImageSource> observableMarkerStyles = new List<MarkerImageSource>();

           MarkerImageSource preSelectedMarkCatType = new MarkerImageSource();
           // If the stored style is not in the list, for example Custom, the selection stays on an
           // item outside the list and no marker is selected.
           foreach (MarkerType style in Enum.GetValues(typeof(MarkerType)))
           {
               // Custom markers have no image, so they are not offered.
               if (style == MarkerType.Custom)
               {
                   continue;
               }
               MarkerImageSource source = new MarkerImageSource();

               source.ImagePath = string.Format(m_markerStyleImagesPath, style.ToString());
               source.SeriesMarkerType = style;

               if (style == m_curMarkerStyle)
               {
                   preSelectedMarkCatType = source;
               }
               observableMarkerStyles.Add(source);
           }

           this.AllMarkerTypes = new ListCollectionView(observableMarkerStyles);
           // Selection is moved before the handler is attached, so showing the stored style does
           // not mark the settings as changed.
           this.AllMarkerTypes.MoveCurrentTo(preSelectedMarkCatType);
           this.AllMarkerTypes.CurrentChanged += this.AllMarkerTypes_CurrentChanged;


        }

        private void AllMarkerTypes_CurrentChanged(object sender, EventArgs e)
        {
            // Guards against re-raising when the current item changes to the same marker type.
            if (((MarkerImageSource)this.AllMarkerTypes.CurrentItem).SeriesMarkerType != m_curMarkerStyle)
            {
                m_curMarkerStyle = ((MarkerImageSource)this.AllMarkerTypes.CurrentItem).SeriesMarkerType;
                this.DisplayPropertyValueChanged("AllMarkerTypes");
            }
        }

  
           
        /// <summary>
        /// Load the Graph options settings
        /// </summary>
        private void PopulateGraphSettings()
        {
            //Update Graph configuration model
            GraphConfigurationModel graphConfigurationModel = GraphConfigurationService.GetInstance();

            m_reverseMode = graphConfigurationModel.BwMode;
            m_lineSize = graphConfigurationModel.LineSize;
            m_showGrid = graphConfigurationModel.ShowGrid;
            m_showLegend = graphConfigurationModel.ShowLegend;
            m_curMarkerStyle = graphConfigurationModel.MarkerStyle;

            m_xAxisMultiSwitchIndex = graphConfigurationModel.XAxisScaleMode;
            m_yAxisMultiSwitchIndex = graphConfigurationModel.YAxisScaleMode;
            m_showExponentialScale = graphConfigurationModel.ShowExponentialScale;

            PopulateScaleModeOptions();
            PopulateGraphStyleManipulators();

            // Min and max are loaded only for Manual mode, and the bound only for Centered mode;
            // fields for the other modes stay at 0.
            if (m_xAxisMultiSwitchIndex == AxisScaleMode.Manual)
            {
                m_xMax = GraphConfigurationService.GetInstance().XAxisScale.MaxValue;
                m_xMin = GraphConfigurationService.GetInstance().XAxisScale.MinValue;
            }

            if (m_yAxisMultiSwitchIndex == AxisScaleMode.Manual)
            {
                m_yMax = GraphConfigurationService.GetInstance().YAxisScale.MaxValue;
                m_yMin = GraphConfigurationService.GetInstance().YAxisScale.MinValue;
            }

            if (m_xAxisMultiSwitchIndex == AxisScaleMode.Centered)
            {
                // A centered scale is stored as its symmetric range, so MaxValue is the positive
                // bound.
                m_xBound = GraphConfigurationService.GetInstance().XAxisScale.MaxValue;
            }

            if (m_yAxisMultiSwitchIndex == AxisScaleMode.Centered)
            {
                m_yBound = GraphConfigurationService.GetInstance().YAxisScale.MaxValue;
            }
        }

        /// <summary>
        /// Event handler on changing Y Axis Mode.
        /// </summary>
        private void YAxisScaleModesCurrentChanged(object sender, System.EventArgs e)
        {
            // Positions are cast to AxisScaleMode, so they rely on the list order built in
            // PopulateScaleModeOptions.
            if ((int)m_yAxisMultiSwitchIndex != m_yAxisScaleModes.CurrentPosition)
            {
                m_yAxisMultiSwitchIndex = (AxisScaleMode)m_yAxisScaleModes.CurrentPosition;

                //update the UI
                AxisModeSelectionChanged("YAxisMultiSwitchIndex", m_yAxisMultiSwitchIndex);
            }
        }

        private void XAxisScaleModesCurrentChanged(object sender, System.EventArgs e)
        {
            if ((int)m_xAxisMultiSwitchIndex != m_xAxisScaleModes.CurrentPosition)
            {
                m_xAxisMultiSwitchIndex = (AxisScaleMode)m_xAxisScaleModes.CurrentPosition;

                //update the UI
                AxisModeSelectionChanged("XAxisMultiSwitchIndex", m_xAxisMultiSwitchIndex);
            }
        }

        /// <summary>
        /// Apply the Graph settings to the graph configuration service.
        /// </summary>
        private void ApplySettings()
        {
            // Update Settings instance to current
            GraphConfigurationModel graphConfigurationModel = new GraphConfigurationModel();
            AxisScale yAxisScale = new AxisScale();
            AxisScale xAxisScale = new AxisScale();


            graphConfigurationModel.BwMode = m_reverseMode;
            graphConfigurationModel.LineSize = m_lineSize;
            graphConfigurationModel.ShowGrid = m_showGrid;
            graphConfigurationModel.ShowLegend = m_showLegend;
            graphConfigurationModel.MarkerStyle = m_curMarkerStyle;
            graphConfigurationModel.ShowExponentialScale = m_showExponentialScale;
            
            // Setting the axes scale mode for X and Y
            graphConfigurationModel.XAxisScaleMode = m_xAxisMultiSwitchIndex;
            graphConfigurationModel.YAxisScaleMode = m_yAxisMultiSwitchIndex;



            // If AxisScaleMode mode is not Auto, then set the Min/Max values on selected choice
            if (graphConfigurationModel.XAxisScaleMode == AxisScaleMode.Manual)
            {
                xAxisScale.MaxValue = m_xMax;
                xAxisScale.MinValue = m_xMin;
                xAxisScale.Key = "X";

                graphConfigurationModel.XAxisScale = xAxisScale;
            }

            if (graphConfigurationModel.YAxisScaleMode == AxisScaleMode.Manual)
            {
                yAxisScale.MaxValue = m_yMax;
                yAxisScale.MinValue = m_yMin;
                yAxisScale.Key = "Y";
            
                graphConfigurationModel.YAxisScale = yAxisScale;
            }

            // The centered range is built from the single bound, e.g. 3 gives a minimum of -3 and
            // a maximum of 3.
            if (graphConfigurationModel.XAxisScaleMode == AxisScaleMode.Centered)
            {
                xAxisScale.MaxValue = m_xBound;
                xAxisScale.MinValue = m_xBound * -1;
                xAxisScale.Key = "X";

                graphConfigurationModel.XAxisScale = xAxisScale;
            }

            if (graphConfigurationModel.YAxisScaleMode == AxisScaleMode.Centered)
            {
                yAxisScale.MaxValue = m_yBound;
                yAxisScale.MinValue = m_yBound * -1;
                yAxisScale.Key = "Y";

                graphConfigurationModel.YAxisScale = yAxisScale;
            }
            // The stored configuration is updated before the event is published, so listeners that
            // read the service get the new values.
            GraphConfigurationService.UpdateGraphConfigurations(graphConfigurationModel);

            // Set request to close.
            this.RequestViewClose = true;

            // Notify the listeners.
            m_eventAggregator.GetEvent<GraphControlOptionsChanged>().Publish(null);
        }

        /// <summary>
        /// Check if the Apply button can be enabled
        /// Enable if there are valid values is the validation errors and any of the values are changed.
        /// </summary>
        private bool CanApplySettings()
        {
            //check if error exists already
            if (m_displayPropValuesChanged || m_autoModeSelected)
            {
                if (m_validationErrors.Count == 0)
                {
                    return CheckIfMaxMinareEqual();
                }
                else
                {
                    return false;
                }
            }

            // Scale edits alone enable Apply under the same conditions.
            if (m_validationErrors.Count == 0 && m_scaleInputsChanged)
            {
                return CheckIfMaxMinareEqual();
            }

            return false;
        }

        private void DisplayPropertyValueChanged(string propertyName)
        {
            OnPropertyChanged(propertyName);
            // Set after notification; the flag is never reset, so once a display option changes,
            // Apply depends only on validation.
            m_displayPropValuesChanged = true;
            ApplySettingsCommand.RaiseCanExecuteChanged();
        }

        #endregion

        #region ValidationMethods

        private void RemoveValidationErrors(string validationErrorKey)
        {
            if (m_validationErrors.ContainsKey(validationErrorKey))
            {
                m_validationErrors.Remove(validationErrorKey);
            }
        }

        private void AxisModeSelectionChanged(string propertyName, AxisScaleMode scaleMode)
        {
            OnPropertyChanged(propertyName);

            // Reset on every mode change, so only the most recent selection being Automatic counts
            // as a change.
            m_autoModeSelected = false;

            if (scaleMode == AxisScaleMode.Automatic)
            {
                m_autoModeSelected = true;
                switch (propertyName)
                {
                    case "XAxisMultiSwitchIndex":
                        // Automatic ignores the text boxes, so their stale parse errors are
                        // dropped to stop them blocking Apply.
                        RemoveValidationErrors("Xmin");
                        RemoveValidationErrors("Xmax");
                        RemoveValidationErrors("XBound");
                        break;
                    case "YAxisMultiSwitchIndex":
                        RemoveValidationErrors("Ymin");
                        RemoveValidationErrors("Ymax");
                        RemoveValidationErrors("YBound");
                        break;
                    default:
                        break;
                }
            }

            ApplySettingsCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Validate the input for the various values;
        /// </summary>
        /// <param name="propertyName">Name of property changed</param>
        private void ValidateInput(string propertyName)
        {
            // Any successfully parsed entry counts as a change, even if it holds the same value as
            // before.
            m_scaleInputsChanged = true;
            OnPropertyChanged(propertyName);
            RemoveError(propertyName);
            Validate();
        }

        /// <summary>
        /// Adds error to dictionary
        /// </summary>
        /// <param name="key">Bounds Key</param>
        private void AddError(string key)
        {
            if (!m_validationErrors.ContainsKey(key))
            {
                m_validationErrors.Add(key, true);
            }
        }

        /// <summary>
        /// Removes an error from the dictionary
        /// </summary>
        /// <param name="key">Bounds Key</param>
        private void RemoveError(string key)
        {
            if (m_validationErrors.ContainsKey(key))
            {
                m_validationErrors.Remove(key);
            }
        }

        /// <summary>
        /// Instructs the view to update the visual cue
        /// </summary>
        private void Validate()
        {
            // Will be null if this is triggered by the VM constructor.
            if (m_applySettingsCommand != null)
            {
                ApplySettingsCommand.RaiseCanExecuteChanged();
            }
        }

        /// <summary>
        /// Enables/Disables the apply button for user inputs
        /// Checks if the MinValue and MaxValue are not equal or bounds values are zero, If equal then disable the apply button
        /// otherwise enable it.
        /// </summary>
        private bool CheckIfMaxMinareEqual()
        {
            bool validXInputs = false;
            bool validYInputs = false;
            //When the mode is set to automatic the input values are not validated and should have a valid value
            if (m_xAxisMultiSwitchIndex == AxisScaleMode.Automatic)
            {
                validXInputs = true;
            }

            if (m_yAxisMultiSwitchIndex == AxisScaleMode.Automatic)
            {
                validYInputs = true;
            }

            IsMaxGreaterThanMinValue(ref validXInputs, ref validYInputs);
            AreMaxMinBoundsZero(ref validXInputs, ref validYInputs);
            // Check that the Boundary values are not zero else validation fails..
            return (validXInputs && validYInputs);
        }

        private void AreMaxMinBoundsZero(ref bool validXInputs, ref bool validYInputs)
        {
            if (m_xAxisMultiSwitchIndex == AxisScaleMode.Centered)
            {
                // Centered mode is valid by default unless selected bound is zero
                validXInputs = true;
                // A zero bound would give an empty range from 0 to 0.
                if (m_xBound == 0)
                {
                    validXInputs = false;
                }
            }

            if (m_yAxisMultiSwitchIndex == AxisScaleMode.Centered)
            {
                // Centered mode is valid by default unless selected bound is zero
                validYInputs = true;
                if (m_yBound == 0)
                {
                    validYInputs = false;
                }                
            }
        }


        /// <summary>
        /// Checks if the values entered in the graph values are valid. disables the apply button if min is
        /// greater than max.
        /// </summary>
        /// <param name="validXInputs">contains the previos value either valid or not</param>
        /// <param name="validYInputs">contains the previos value either valid or not</param>
        private void IsMaxGreaterThanMinValue(ref bool validXInputs, ref bool validYInputs)
        {
            if (m_xAxisMultiSwitchIndex == AxisScaleMode.Manual)
            {
                validXInputs = true;
                // Equal min and max pass this check; only min greater than max fails, despite the
                // method name.
                if (m_xMin > m_xMax)
                {
                    validXInputs = false;
                }
            }

            if (m_yAxisMultiSwitchIndex == AxisScaleMode.Manual)
            {
                validYInputs = true;
                if (m_yMin > m_yMax)
                {
                    validYInputs = false;                    
                }
            }
        }
        #endregion
    }
}
