namespace Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels
{
    /// <summary>
    /// ViewModel for Feature card
    /// </summary>
    public class FeatureViewModel
    {
        /// <summary>
        /// Gets or sets name of feature
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets forward value of feature
        /// </summary>
        public string ForwardValue { get; set; }

        /// <summary>
        /// Gets or sets reverse value of feature
        /// </summary>
        public string ReverseValue { get; set; }

        /// <summary>
        /// Gets or sets Bidirectional value of feature
        /// </summary>
        public string BidirectionalValue { get; set; }
    }
}
