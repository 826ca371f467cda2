namespace Meltazo.Calibration.Jalvifen.Services
{
    /// <summary>
    /// Locate a localized resource
    /// </summary>
    public interface ILocalizedResourceService 
    {
        /// <summary>
        /// The path to an embedded resource.
        /// </summary>
        /// <param name="baseFileName">The name of the resource from the project folder root.</param>
        /// <param name="extension">The file extension of the resource.</param>
        /// <returns>The relative path to the resource</returns>
        string GetEmbeddedResourcePath(string baseFileName, string extension);
        
        /// <summary>
        /// The path to delivered resource.
        /// </summary>
        /// <param name="baseFileName">The name of the resource.</param>
        /// <param name="extension">The file extension of the resource.</param>
        /// <returns>The relative path to the resource</returns>
        string GetResourcePath(string baseFileName, string extension);

        /// <summary>
        /// Determines the path to the Calibrations User Manual
        /// </summary>
        /// <returns>The file path</returns>
        string ResolveHelpManualPath();
    }
}
