/*
 * Connects asynchronously and returns an IXLProxy for the device.
 */
using System.Threading.Tasks;

namespace Meltazo.Calibration.Devices.XL
{
    public interface IXLConnector
    {
        Task<IXLProxy> ConnectAsync();
    }
}
