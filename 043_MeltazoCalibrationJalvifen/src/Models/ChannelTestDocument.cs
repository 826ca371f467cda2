/*
 * Joins channels to test documents with one row per pair. The two Guid properties form a composite
 * key and also serve as the foreign keys of the Channel and TestDocument navigations, so each pair
 * can be stored only once; the Column orders fix the key order EF needs.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class ChannelTestDocument
    {
        public ChannelTestDocument() { }

        [SuppressMessage( "Microsoft.Naming" , "CA1707:IdentifiersShouldNotContainUnderscores" )]
        [Key]
        [Column( Order = 0 )]
        [ForeignKey( "Channel" )]
        public Guid Channel_Id { get; set; }
        public ChannelInformation Channel { get; set; }

        [SuppressMessage( "Microsoft.Naming" , "CA1707:IdentifiersShouldNotContainUnderscores" )]
        [Key]
        [Column( Order = 1 )]
        [ForeignKey( "TestDocument" )]
        public Guid TestDocument_Id { get; set; }
        public TestDocument TestDocument { get; set; }

    }
}
