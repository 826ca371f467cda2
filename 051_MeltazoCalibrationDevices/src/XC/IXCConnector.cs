/*
 * Declares an asynchronous connect that hands the caller an IXCProxy.
 */
using Meltazo.Calibration.XC;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Devices.XC
{
    public interface IXCConnector
    {
        Task<IXCProxy> ConnectAsync();
    }
}
