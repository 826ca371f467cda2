/*
 * XmlUnitService is built from CurrentLocaleSettings and the dimension catalog. It creates
 * Measurement values whose conversions, scales, operators, formatting and type converter the tests
 * check, along with saving and reloading unit preferences and the errors for unknown names and bad
 * formats. The constructor sets the working folder before creating the shared m_service.
 * UnitPreferencesAreSavedAndReloaded writes preferences through one service and reads them back
 * with a fresh one. It resets the settings in finally so that millimetres are again the Target
 * length unit for other tests.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using Meltazo.Calibration.UnitService;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.UnitService.UnitService;
using Xunit;

namespace UnitService.Tests
{
  public class XmlUnitServiceTests
  {
    private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    private readonly IUnitService m_service;

    public XmlUnitServiceTests()
    {
      // XmlDimensionCatalog reads DimensionCatalog.xml from the working folder, as the programs do.
      Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory);
      m_service = new XmlUnitService(new CurrentLocaleSettings());
    }

    [Fact]
    public void ConvertsAndFormatsBetweenUnits()
    {
      // 2 inches × 25.4 = 50.8 mm, compared to nine decimal places.
      Measurement inches = m_service.CreateMeasurement(2, "inches", "UT_LENGTH");
      Measurement mm = inches.ToUnit("millimetres");
      Assert.Equal(50.8, mm.Quantity, 9);
      // "SU" writes the sign and three decimals, then the unit name in parentheses after a space.
      Assert.Equal("+50.800 (millimetres)", mm.ToString("SU", Inv));
      // A composite "{0:U}" string is accepted. 50.8 mm is 50800 µm, written with one decimal and
      // the unit symbol with no space.
      Assert.Equal("50800.0µm", mm.ToUnit("micrometres").ToString("{0:U}", Inv));
      // Unary minus keeps the unit, and "S" writes a signed value with four decimals.
      Assert.Equal("-2.0000", (-inches).ToString("S", Inv));

      Measurement f = m_service.CreateMeasurement(212, "Fahrenheit", "UT_TEMPERATURE");
      // (212 − 32) × 5/9 = 100 °C.
      Assert.Equal(100, f.ToUnit(m_service.FindUnit("Celsius", "UT_TEMPERATURE")).Quantity, 9);
      Measurement deg = m_service.CreateMeasurement(90, "degrees", "UT_ANGLE");
      // 90° is π/2 rad, and 90 × 3600 = 324000 arcseconds.
      Assert.Equal(Math.PI / 2, deg.ToUnit("radians").Quantity, 12);
      Assert.Equal(324000, deg.ToUnit("arcseconds").Quantity, 6);

      // A length moved to the target scale and shown in its locale unit (millimetres).
      Measurement target = m_service.CreateMeasurement(1, "metres", "UT_LENGTH").ToScale("Target");
      Assert.Equal("Target", target.Unit.ParentScale.Name);
      // 1 m on the Target scale is shown in that scale's locale unit, millimetres, as 1000.000.
      Assert.Equal("1000.000", target.ToLocale().ToString(Inv));

      // Sums and comparisons hold across units of one dimension.
      Measurement sum = mm + m_service.CreateMeasurement(1, "metres", "UT_LENGTH");
      // The sum is in the left operand's unit: 50.8 mm + 1000 mm = 1050.8.
      Assert.Equal(1050.8, sum.Quantity, 9);
      // Equality and ordering compare across units, so 2 inches equals 50.8 mm.
      Assert.True(inches == mm);
      Assert.True(sum > inches);

      var converter = new MeasurementTypeConverter();
      string text = (string)converter.ConvertTo(null, Inv, mm, typeof(string));
      // The converter writes quantity, unit and dimension separated by commas, and reads the same
      // form back.
      Assert.Equal("50.8,millimetres,UT_LENGTH", text);
      Assert.Equal(50.8, ((Measurement)converter.ConvertFrom(null, Inv, text)).Quantity, 9);
    }

    [Fact]
    public void UnitPreferencesAreSavedAndReloaded()
    {
      var settings = new CurrentLocaleSettings();
      try
      {
        var service = new XmlUnitService(settings);
        bool raised = false;
        service.LocaleUnitChanged += (s, e) => raised = true;
        Assert.Equal("millimetres", service.FindLocaleUnit("UT_LENGTH", "Target").Name);

        IUnit inches = service.FindUnit("inches", "UT_LENGTH", "Target");
        // The precision saved with inches shows on reload as two decimals in "1.50(inches)".
        inches.DefaultPrecision = 2;
        service.SaveUnitPreferences(new[] { inches, service.FindUnit("Fahrenheit", "UT_TEMPERATURE") });
        // Saving raises LocaleUnitChanged.
        Assert.True(raised);

        var reloaded = new XmlUnitService(new CurrentLocaleSettings());
        IUnit unit = reloaded.FindLocaleUnit("UT_LENGTH", "Target");
        Assert.Equal("inches", unit.Name);
        Assert.Equal(2, unit.DefaultPrecision);
        Assert.Equal("Fahrenheit", reloaded.FindLocaleUnit("UT_TEMPERATURE").Name);
        Assert.Equal("1.50(inches)", reloaded.CreateLocaleMeasurement(1.5, "UT_LENGTH", "Target").ToString("U", Inv));
      }
      finally
      {
        settings.Reset();
      }
    }

    [Fact]
    public void UnknownNamesAreRejected()
    {
      Assert.Throws<ArgumentException>(() => m_service.FindUnit("furlongs", "UT_LENGTH"));
      Assert.Throws<ArgumentException>(() => m_service.FindUnit("millimetres", "UT_NOSUCH"));
      Assert.Throws<ArgumentException>(() => m_service.FindUnit("millimetres", "UT_LENGTH", "NoScale"));
      // A unit of the dimension that its scale does not offer.
      Assert.Throws<ArgumentException>(() => m_service.FindUnit("thou", "UT_LENGTH", "Target"));
      Assert.Throws<ArgumentException>(() => m_service.CreateLocaleMeasurement(1, "UT_NOSUCH"));
      // FindLocaleUnit answers null for an unknown dimension, where the other lookups throw.
      Assert.Null(m_service.FindLocaleUnit("UT_NOSUCH"));

      Measurement mm = m_service.CreateMeasurement(1, "millimetres", "UT_LENGTH");
      Assert.Throws<ArgumentException>(() => mm.ToUnit("furlongs"));
      Assert.Throws<ArgumentException>(() => mm.ToScale("NoScale"));
      // A conversion or sum across dimensions throws ArgumentException.
      Assert.Throws<ArgumentException>(() => mm.ToUnit(m_service.FindUnit("degrees", "UT_ANGLE")));
      Assert.Throws<ArgumentException>(() => mm + m_service.CreateMeasurement(1, "degrees", "UT_ANGLE"));
      Assert.Throws<ArgumentException>(() => new MeasurementTypeConverter().ConvertFrom(null, Inv, "1,furlongs,UT_LENGTH"));
    }

    [Fact]
    public void BadFormatStringThrows()
    {
      Measurement mm = m_service.CreateMeasurement(1.5, "millimetres", "UT_LENGTH");
      // Any other format is handed to double.ToString, which rejects an invalid specifier.
      Assert.Throws<FormatException>(() => mm.ToString("X"));
      Assert.Throws<FormatException>(() => mm.ToString("X", Inv));
      // A custom numeric format goes to double.ToString, so 1.5 becomes 1.50.
      Assert.Equal("1.50", mm.ToString("0.00"));
      // The converter wraps the number's FormatException as its inner exception.
      Exception e = Assert.ThrowsAny<Exception>(() => new MeasurementTypeConverter().ConvertFrom(null, Inv, "abc,millimetres,UT_LENGTH"));
      Assert.IsType<FormatException>(e.InnerException);
    }

    [Fact]
    public void NumericFormatUsesTheGivenCulture()
    {
      Measurement mm = m_service.CreateMeasurement(1234.5, "millimetres", "UT_LENGTH");
      var de = new CultureInfo("de-DE");
      Assert.Equal("1.234,50", mm.ToString("N2", de));
      // MeasurementFormatProvider carries the German culture, so composite formatting gives the
      // same result as ToString with that culture.
      Assert.Equal("1.234,50", string.Format(new MeasurementFormatProvider(de), "{0:N2}", mm));
    }
  }
}
