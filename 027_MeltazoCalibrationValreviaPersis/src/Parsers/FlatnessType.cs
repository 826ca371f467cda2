/*
 * Lists two flatness kinds, Grid and Moody, for the persistence parsers.
 */
namespace Meltazo.Calibration.Valrevia.Persistence.Parsers
{
    public enum FlatnessType 
    { 
        Grid,
        Moody
    }
}
