/*
 * Comparison operators that a QueryParam applies between a named field and a value.
 */
namespace Meltazo.Calibration.Valrevia.Infrastructure.DataAccess
{
    public enum Crieteria
    {
        Equal,
        NotEqual,
        GreaterThan,
        GreaterThanEqual,
        LessThan,
        LessThanEqual
    }
}
