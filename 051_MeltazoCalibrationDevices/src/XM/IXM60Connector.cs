/*
 * Opens an IXM60Proxy asynchronously; the second overload takes a token to cancel the attempt.
 */
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Devices.XM
{
    public interface IXM60Connector
    {
        Task<IXM60Proxy> ConnectAsync();
        Task<IXM60Proxy> ConnectAsync(CancellationToken token);
    }
}
