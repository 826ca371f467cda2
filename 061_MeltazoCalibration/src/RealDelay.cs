/*
 * A production IDelay that waits the given number of milliseconds with Task.Delay.
 */
using System.Threading.Tasks;

namespace Meltazo.Calibration
{
    public class RealDelay : IDelay
    {
        public Task Delay(int milliseconds)
        {
            return Task.Delay(milliseconds);
        }
    }
}
