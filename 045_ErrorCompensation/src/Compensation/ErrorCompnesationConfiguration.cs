/*
 * Holds error compensation settings that are saved as XML. The resolution unit is not stored as an
 * object; it is rebuilt from its stored name and dimension through a unit service that is also
 * kept out of the XML.
 */
using System;
using System.Xml.Serialization;
using ErrorCompensation.ViewModels;
using Meltazo.Calibration.UnitService.Interface;

namespace ErrorCompensation.Compensation
{
  [Serializable]
  public class ErrorCompnesationConfiguration
  {
    public ErrorCompnesationConfiguration()
    {
    }

    public CompensationType CalculationType { get; set; }
    public string CompensationResolution { get; set; }
    public bool CompensationType { get; set; }
    public string ExportFormatType { get; set; }

    [XmlIgnore]
    public IUnit ResolutionUnit
    {
      // Looked up again on every read. UnitService is skipped by the XML serializer, so it is null
      // after deserialization until the caller assigns it, and reading this property before then
      // throws.
      get { return UnitService.FindUnit(ResolutionUnitName, ResolutionUnitDimension); }
    }

    public string ResolutionUnitDimension { get; set; }
    public string ResolutionUnitName { get; set; }
    public bool SignConvention { get; set; }

    [XmlIgnore]
    public IUnitService UnitService { get; set; }
  }
}
