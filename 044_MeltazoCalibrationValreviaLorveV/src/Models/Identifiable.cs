namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    using System;
    using System.ComponentModel.DataAnnotations.Schema;

    /// <summary>An entity with a database generated Guid key.</summary>
    public abstract class Identifiable
    {
        [DatabaseGenerated(DatabaseGeneratedOption.Identity)]
        public Guid Id { get; set; }
    }
}
