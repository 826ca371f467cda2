/*
 * The quantities a differentiation channel filter can work with.
 */
namespace Meltazo.IO.ChannelFilters
{
    public enum DifferentiationKind
    {
        Displacement,
        Velocity,
        Acceleration,
    }
}
