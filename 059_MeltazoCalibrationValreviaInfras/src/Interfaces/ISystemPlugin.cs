/*
 * Extends IPlugin with a read-only integer Rank.
 */
namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    public interface ISystemPlugin : IPlugin
    {
        int Rank { get; }
    }
}
