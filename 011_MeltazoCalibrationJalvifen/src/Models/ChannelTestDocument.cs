/*
 * Links a channel to a test document through a composite key made of both foreign keys: Channel_Id
 * is the first key column and TestDocument_Id the second. Each ForeignKey names the navigation
 * property the key loads.
 */
using Meltazo.Calibration.UnitService.Interface;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;






namespace Meltazo.Calibration.Jalvifen.Models
{
    public class ChannelTestDocument
    {
        [System.Diagnostics.CodeAnalysis.SuppressMessage( "Microsoft.Naming", "CA1707:IdentifiersShouldNotContainUnderscores" )]
        [Key]
        [Column( Order = 0 )]
        [ForeignKey( "Channel" )]
        public Guid Channel_Id { get; set; }

        public ChannelInformation Channel { get; set; }
        
        [System.Diagnostics.CodeAnalysis.SuppressMessage( "Microsoft.Naming", "CA1707:IdentifiersShouldNotContainUnderscores" )]
        [Key]
        [Column( Order = 1 )]
        [ForeignKey( "TestDocument" )]
        public Guid TestDocument_Id { get; set; }

        public TestDocument TestDocument {get;set;}    
    }
}
