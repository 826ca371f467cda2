// Namespace that the readings files import; its types (Reading<T>) stand in Meltazo.Calibration.
namespace Meltazo.Calibration.Utility
{
}
