namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// Represents the abstract class for a navigation state.
    /// </summary>
    public abstract class NavigationState
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="NavigationState"/> class.
        /// </summary>
        protected NavigationState()
        { }

        /// <summary>
        /// Gets the name of the state.
        /// </summary>
        /// <value>
        /// The name of the state.
        /// </value>
        public abstract string StateName
        {
            get;
        }

        /// <summary>
        /// Determines whether [can navigate to alignment view] [the specified helper].
        /// </summary>
        /// <param name="helper">The helper.</param>
        /// <returns></returns>
        internal abstract bool CanNavigateToAlignmentView( BaseNavigationHelper helper );

        /// <summary>
        /// Determines whether [can navigate to data capture view] [the specified helper].
        /// </summary>
        /// <param name="helper">The helper.</param>
        /// <returns></returns>
        internal abstract bool CanNavigateToDataCaptureView( BaseNavigationHelper helper );

        /// <summary>
        /// Determines whether [can navigate to define test] [the specified helper].
        /// </summary>
        /// <param name="helper">The helper.</param>
        /// <returns></returns>
        internal abstract bool CanNavigateToDefineTest( BaseNavigationHelper helper );
    }

}
