/*
 * Contract for a view that prints itself to a given path.
 */
namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    public interface IPrintableView
    {
        void Print(string path);
    }
}
