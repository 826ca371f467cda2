using System;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using Microsoft.Practices.Prism.Commands;
using Meltazo.Calibration.Valrevia.Infrastructure;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.SettingsModule.ViewModel
{
  /// <summary>
  /// Class for EnvironmentalSettingsVM
  /// </summary>
  public class EnvironmentalSettingsVM : PageValidator
  {
    /// <summary>
    /// _coeffOfExpansionUnits
    /// </summary>
    private ListCollectionView m_coeffOfExpansionUnits;

    /// <summary>
    /// _currentCoeffOfExpansionUnit
    /// </summary>
    private string m_currentCoeffOfExpansionUnit;

    /// <summary>
    /// _currentHumidityUnit
    /// </summary>
    private string m_currentHumidityUnit;

    /// <summary>
    /// _currentPressureUnit
    /// </summary>
    private string m_currentPressureUnit;

    /// <summary>
    /// _currentTemperatureUnit
    /// </summary>
    private string m_currentTemperatureUnit;

    /// <summary>
    /// _humidityUnits
    /// </summary>
    private ListCollectionView m_humidityUnits;

    /// <summary>
    /// SettingsModel
    /// </summary>
    private SettingsModel m_model;

    /// <summary>
    /// _pressureUnits
    /// </summary>
    private ListCollectionView m_pressureUnits;

    /// <summary>
    /// _temperatureUnits
    /// </summary>
    private ListCollectionView m_temperatureUnits;

    /// <summary>
    /// UnitService
    /// </summary>
    private IUnitService m_unitService;

    /// <summary>
    /// Initializes a new instance of the <see cref="EnvironmentalSettingsVM" /> class.
    /// </summary>
    /// <param name="unitService">The unit service.</param>
    /// <param name="model">The model.</param>
    public EnvironmentalSettingsVM(IUnitService unitService, SettingsModel model)
    {
      // The model must already hold unit names that are keys in the unit catalog, or
      // PopulateEnvUnits throws on lookup.
      this.m_unitService = unitService;
      this.m_model = model;
      PopulateEnvUnits();
    }

    /// <summary>
    /// Gets the coefficient of expansion units.
    /// </summary>
    /// <value>The coefficient of expansion units.</value>
    public ICollectionView CoeffOfExpansionUnits
    {
      get { return m_coeffOfExpansionUnits; }
    }

    /// <summary>
    /// Gets or sets the current coefficient of expansion unit.
    /// </summary>
    /// <value>The current coefficient of expansion unit.</value>
    public string CurrentCoeffOfExpansionUnit
    {
      get
      {
        return m_currentCoeffOfExpansionUnit;
      }

      set
      {
        m_currentCoeffOfExpansionUnit = value;
        OnPropertyChanged(() => CurrentCoeffOfExpansionUnit);
      }
    }

    /// <summary>
    /// Gets or sets the current humidity unit.
    /// </summary>
    /// <value>The current humidity unit.</value>
    public string CurrentHumidityUnit
    {
      get
      {
        return m_currentHumidityUnit;
      }

      set
      {
        m_currentHumidityUnit = value;
        OnPropertyChanged(() => CurrentHumidityUnit);
      }
    }

    /// <summary>
    /// Gets or sets the current pressure unit.
    /// </summary>
    /// <value>The current pressure unit.</value>
    public string CurrentPressureUnit
    {
      get
      {
        return m_currentPressureUnit;
      }

      set
      {
        m_currentPressureUnit = value;
        OnPropertyChanged(() => CurrentPressureUnit);
      }
    }

    /// <summary>
    /// Gets or sets the current temperature unit.
    /// </summary>
    /// <value>The current temperature unit.</value>
    public string CurrentTemperatureUnit
    {
      get
      {
        return m_currentTemperatureUnit;
      }

      set
      {
        m_currentTemperatureUnit = value;
        OnPropertyChanged(() => CurrentTemperatureUnit);
      }
    }

    /// <summary>
    /// Gets the humidity units.
    /// </summary>
    /// <value>The humidity units.</value>
    public ICollectionView HumidityUnits
    {
      get { return m_humidityUnits; }
    }

    /// <summary>
    /// Gets the pressure units.
    /// </summary>
    /// <value>The pressure units.</value>
    public ICollectionView PressureUnits
    {
      get { return m_pressureUnits; }
    }

    /// <summary>
    /// Gets the temperature units.
    /// </summary>
    /// <value>The temperature units.</value>
    public ICollectionView TemperatureUnits
    {
      get { return m_temperatureUnits; }
    }

    /// <summary>
    /// Validate this instance.
    /// </summary>
    /// <returns>
    /// True if the errors collection is empty, otherwise false.
    /// </returns>
    public override bool Validate()
    {
      // Valid only when Errors is empty; an empty collection counts as success.
      if (this.Errors.Count == 0)
      {
        return true;
      }
      else
      {
        return false;
      }
    }

    /// <summary>
    /// Populates the env units.
    /// </summary>
    private void PopulateEnvUnits()
    {
      // A missing dimension key or a model unit name not in its container throws
      // KeyNotFoundException.
      var pressureUnitContainer = m_unitService.DimensionCatalog.Dimensions["UT_PRESSURE"].Units;
      m_pressureUnits = new ListCollectionView(pressureUnitContainer.Values.ToList());
      // The initial selection is set before CurrentChanged is hooked, so loading does not raise a
      // change notification.
      m_pressureUnits.MoveCurrentTo(pressureUnitContainer[m_model.PressureUnit]);
      // The stored name is taken from the model, not from the selected unit, so the two match only
      // if the unit's Name equals its catalog key.
      m_currentPressureUnit = m_model.PressureUnit;
      // Each selection change copies the selected unit's Name into the matching Current*Unit
      // property; the same pattern repeats for temperature, expansion coefficient and humidity.
      m_pressureUnits.CurrentChanged += new EventHandler(this.PressureUnits_CurrentChanged);

      var temperatureUnitContainer = m_unitService.DimensionCatalog.Dimensions["UT_TEMPERATURE"].Units;
      m_temperatureUnits = new ListCollectionView(temperatureUnitContainer.Values.ToList());
      m_temperatureUnits.MoveCurrentTo(temperatureUnitContainer[m_model.TemperatureUnit]);
      m_currentTemperatureUnit = m_model.TemperatureUnit;
      m_temperatureUnits.CurrentChanged += new EventHandler(this.TemperatureUnits_CurrentChanged);

      var coeffOfExpUnitContainer = m_unitService.DimensionCatalog.Dimensions["UT_EXPANSION_COEFF"].Units;
      m_coeffOfExpansionUnits = new ListCollectionView(coeffOfExpUnitContainer.Values.ToList());
      m_coeffOfExpansionUnits.MoveCurrentTo(coeffOfExpUnitContainer[m_model.CoefficientOfExpansionUnit]);
      m_currentCoeffOfExpansionUnit = m_model.CoefficientOfExpansionUnit;
      m_coeffOfExpansionUnits.CurrentChanged += new EventHandler(this.CoeffOfExpansionUnits_CurrentChanged);

      var humidityUnitContainer = m_unitService.DimensionCatalog.Dimensions["UT_HUMIDITY"].Units;
      m_humidityUnits = new ListCollectionView(humidityUnitContainer.Values.ToList());
      m_humidityUnits.MoveCurrentTo(humidityUnitContainer[m_model.RelativeHumidityUnit]);
      m_currentHumidityUnit = m_model.RelativeHumidityUnit;
      m_humidityUnits.CurrentChanged += new EventHandler(this.HumidityUnits_CurrentChanged);
    }

    /// <summary>
    /// Coefficients the of expansion units_ current changed.
    /// </summary>
    /// <param name="sender">The sender.</param>
    /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    private void CoeffOfExpansionUnits_CurrentChanged(object sender, EventArgs e)
    {
      IUnit currentSelectedValue = m_coeffOfExpansionUnits.CurrentItem as IUnit;

      // Skips the property set when the name is unchanged or nothing is selected, so no change
      // notification is raised; the other handlers follow the same rule.
      if (currentSelectedValue != null && m_currentCoeffOfExpansionUnit != currentSelectedValue.Name)
      {
        this.CurrentCoeffOfExpansionUnit = currentSelectedValue.Name;
      }
    }

    /// <summary>
    /// Humidities the units_ current changed.
    /// </summary>
    /// <param name="sender">The sender.</param>
    /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    private void HumidityUnits_CurrentChanged(object sender, EventArgs e)
    {
      IUnit currentSelectedValue = m_humidityUnits.CurrentItem as IUnit;

      if (currentSelectedValue != null && m_currentHumidityUnit != currentSelectedValue.Name)
      {
        this.CurrentHumidityUnit = currentSelectedValue.Name;
      }
    }

    /// <summary>
    /// Pressures the units_ current changed.
    /// </summary>
    /// <param name="sender">The sender.</param>
    /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    private void PressureUnits_CurrentChanged(object sender, EventArgs e)
    {
      IUnit currentSelectedValue = m_pressureUnits.CurrentItem as IUnit;

      if (currentSelectedValue != null && m_currentPressureUnit != currentSelectedValue.Name)
      {
        this.CurrentPressureUnit = currentSelectedValue.Name;
      }
    }

    /// <summary>
    /// Temperatures the units_ current changed.
    /// </summary>
    /// <param name="sender">The sender.</param>
    /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    private void TemperatureUnits_CurrentChanged(object sender, EventArgs e)
    {
      IUnit currentSelectedValue = m_temperatureUnits.CurrentItem as IUnit;

      if (currentSelectedValue != null && m_currentTemperatureUnit != currentSelectedValue.Name)
      {
        this.CurrentTemperatureUnit = currentSelectedValue.Name;
      }
    }
  }
}
