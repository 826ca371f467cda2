/*
 * Uncertainty note and event id shared by the plot and statistics view models.
 */
namespace Meltazo.Calibration.Valrevia.Iso230.Part2.V2006.ViewModels
{
    public interface ISupportUncertainty
    {
        string UncertaintyComment { get; set; }

        string Id { get; }
    }
}
