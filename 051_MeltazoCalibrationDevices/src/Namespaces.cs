// Namespaces that files here import and that hold no type of this assembly.
namespace Meltazo.Calibration.XC { }
namespace Meltazo.Calibration.Devices.Serialization { }
namespace Meltazo.Calibration.Devices.XL.Serialization { }
