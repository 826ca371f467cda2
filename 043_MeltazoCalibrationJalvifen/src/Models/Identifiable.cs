/*
 * Gives each entity a Guid key whose value the database generates on insert.
 */
using System;
using System.ComponentModel.DataAnnotations.Schema;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public abstract class Identifiable
    {
        [DatabaseGenerated( DatabaseGeneratedOption.Identity )]
        public Guid Id { get; set; }
    }
}
