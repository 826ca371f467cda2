/*
 * A cloneable reading of type T with a validity flag; IReading fixes T to double.
 */
namespace Meltazo.Calibration.Valrevia.LorveVik.Interface
{
    public interface IReading : IReading<double>
    {
        new IReading Clone();
    }

    public interface IReading<T>
    {
        T ValueOf { get; }

        bool Valid { get; }

        IReading<T> Clone();
    }
}
