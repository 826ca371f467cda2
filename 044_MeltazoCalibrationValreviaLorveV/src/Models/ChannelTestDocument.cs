/*
 * Join entity between a channel and a test document. Its composite key is the pair of Guid foreign
 * keys, Channel_Id first and TestDocument_Id second, as the Column Order values set.
 */
namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>Joins a channel to a test document.</summary>
    public class ChannelTestDocument
    {
        [SuppressMessage("Microsoft.Naming", "CA1707:IdentifiersShouldNotContainUnderscores")]
        [Key]
        [Column(Order = 0)]
        [ForeignKey("Channel")]
        public Guid Channel_Id { get; set; }

        /// <summary>
        /// This is the navigation property named by Channel_Id's ForeignKey attribute.
        /// </summary>
        public ChannelInformation Channel { get; set; }

        [SuppressMessage("Microsoft.Naming", "CA1707:IdentifiersShouldNotContainUnderscores")]
        [Key]
        [Column(Order = 1)]
        [ForeignKey("TestDocument")]
        public Guid TestDocument_Id { get; set; }

        public TestDocument TestDocument { get; set; }
    }
}
