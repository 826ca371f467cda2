namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    /// <summary>An entity kept in order.</summary>
    public abstract class Orderable : Identifiable
    {
        public int Order { get; set; }
    }
}
