namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using Meltazo.Calibration.Jalvifen.Views.Behaviours;

    /// <summary>
    /// The heading interface requirements, to apply behaviour.
    /// </summary>
    /// <seealso cref="System.ComponentModel.INotifyPropertyChanged"/>
    public interface IDataCaptureHeading : INotifyPropertyChanged
    {
        /// <summary>
        /// Gets or sets the type of the header.
        /// </summary>
        /// <value>
        /// The type of the header.
        /// </value>
        [SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "type", Justification = "We are defining the header type.")]
        DataCaptureHeaderType HeaderType { get; set; }
    }
}
