/*
 * Links one channel to one test document through a pair of Guid keys, so each row of this type
 * stands for one channel used by one document; the two keys together form its composite key.
 */
namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// This is a join table to satisfy the many-to-many relationship between TestDocument and ChannelInformation.
    /// </summary>
    public class ChannelTestDocument
    {
        /// <summary>
        /// Column order 0 makes Channel_Id the first part of the composite key, so one channel and
        /// document pair can appear only once.
        /// </summary>
        [Key]
        [Column(Order = 0)]
        [ForeignKey("Channel")]
        [SuppressMessage("Microsoft.Naming", "CA1707:IdentifiersShouldNotContainUnderscores")]
        public Guid Channel_Id { get; set; }
        public ChannelInformation Channel { get; set; }


        /// <summary>
        /// TestDocument_Id is the second key part and is tied to the TestDocument navigation
        /// property.
        /// </summary>
        [Key]
        [Column(Order = 1)]
        [ForeignKey("TestDocument")]
        [SuppressMessage("Microsoft.Naming", "CA1707:IdentifiersShouldNotContainUnderscores")]
        public Guid TestDocument_Id { get; set; }
        public TestDocument TestDocument { get; set; }
    }
}
