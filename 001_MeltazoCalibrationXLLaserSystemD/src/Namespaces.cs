// Names that files here import and that hold nothing this assembly uses.
namespace Meltazo.Calibration.XLLaserSystem.Devices { }
namespace Meltazo.Calibration.Exceptions { }
namespace Meltazo.IO.SmartField { }
namespace Meltazo.IO.Serialization { }
namespace Meltazo.Calibration.XCalibration
{
    /// <summary>Named by a using alias in IFace.cs and Connection.cs; no member is read.</summary>
    public enum PropertyId { }
}
