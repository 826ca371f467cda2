/*
 * Abstract base that gives derived models a Guid Id, marked for the database to generate as an
 * identity value.
 */
using System;
using System.ComponentModel.DataAnnotations.Schema;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public abstract class Identifiable 
    {
        [DatabaseGenerated(DatabaseGeneratedOption.Identity)]
        public Guid Id { get; set; }
    }
}
