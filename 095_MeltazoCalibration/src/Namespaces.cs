// A namespace that Instrument.cs imports and that holds no type of this assembly.
namespace Meltazo.Calibration.Data { }
