using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;

namespace Meltazo.Calibration.Jalvifen.Services
{
    /// <summary>
    /// Implementation of <see cref="ILocalizedResourceService"/>
    /// </summary>
    public class LocalizedResourceService : ILocalizedResourceService
    {
        /// <summary>
        /// Attempts to match a localized file using the resources of the current UI culture.  If not found then
        /// it will try the main language only, for example if the current resource is EN-GB but an
        /// image file is only provided as EN-US then it will use that.  Finally, if it still fails to find anything
        /// it will use the default image.
        /// </summary>
        /// <param name="baseFileName">Base file name to start from, it gets appended with a - then the culture info e.g. myfile-EN-GB.jpg.
        /// </param>
        /// <param name="extension">File extension i.e. should start with .</param>
        /// <returns>A relative path to the localized media file</returns>
        public string GetEmbeddedResourcePath(string baseFileName, string extension)
        {
            // Only resources whose names end with the requested extension are candidates, and the
            // comparison is ordinal and case-sensitive.
            var resources = Assembly.GetExecutingAssembly().GetManifestResourceNames().ToList();

            resources.RemoveAll(x => !x.EndsWith(extension, StringComparison.Ordinal));

            var locale = CultureInfo.CurrentUICulture.Name.ToString();

            string resource = null;

            // Try the full localization path RESOURCE-EN-GB.jpg
            resource = resources.Where(x => x.EndsWith(baseFileName + "-" + locale + extension, StringComparison.Ordinal)).FirstOrDefault();

            if (resource == null)
            {
                // Try the main language only e.g. RESOURCE-EN
                var locales = locale.Split('-');

                // Split always returns at least one element, so locales[0] is the language part,
                // for example "en" from "en-GB". For the invariant culture, whose name is empty,
                // it is the empty string.
                if (locales.Length > 0)
                {
                    var fallBackResource = baseFileName + "-" + locales[0];
                    // The match uses Contains, not EndsWith, so "file-en" also matches
                    // "file-en-US.png". If several match, the first in manifest order wins.
                    resource = resources.Where(x => x.Contains(fallBackResource)).FirstOrDefault();
                }
            }

            if (resource == null)
            {
                // This is the final fallback, the unlocalized name. If it is also missing, the
                // method returns null.
                resource = resources.Where(x => x.EndsWith(baseFileName + extension, StringComparison.Ordinal)).FirstOrDefault();
            }

            return resource;
        }

        /// <summary>
        /// Gets the resource path. Checks for Culture names matching current culture and if that fails 
        /// language only in current culture. Finally returns default image.
        /// </summary>
        /// <param name="baseFileName">Base file name to start from, it gets appended with a - then the culture info e.g. multiply-en-GB.png.</param>
        /// <param name="extension">File extension i.e. should start with .</param>
        /// <returns>Relative path to the image file</returns>
        public string GetResourcePath(string baseFileName, string extension)
        {
            // Paths are built relative to the current working directory, so the results depend on
            // where the process was started.
            var localized = String.Empty;
            var folderPath = @"Resources\";
            var locale = CultureInfo.CurrentUICulture.Name.ToString();
            localized = folderPath + baseFileName + "-" + locale + extension;

            // Checks for the full culture file first, for example Resources\multiply-en-GB.png.
            if (!new FileInfo(localized).Exists)
            {
                //Try the main language only e.g. RESOURCE-EN
                var locales = locale.Split('-');

                if (locales.Length > 0)
                {
                    var fallBackResource = baseFileName + "-" + locales[0];
                    var fallBackFile = String.Empty;

                    var directoryInfo = new DirectoryInfo(folderPath);

                    if (directoryInfo.Exists)
                    {
                        var files = directoryInfo.GetFiles("*" + extension);
                        foreach (var file in files)
                        {
                            // The first file in directory order whose name contains, for example,
                            // "multiply-en" is used.
                            if (file.Name.Contains(fallBackResource))
                            {
                                fallBackFile = file.Name;
                                break;
                            }
                        }
                    }

                    //If we've patterned matched the start fallback filename extract file name from file
                    //and attempt to append to path.
                    if (!String.IsNullOrEmpty(fallBackFile))
                    {
                        localized = folderPath + fallBackFile;
                    }
                    else
                    {
                        //Final fall back case.
                        var fallBackImageFile = baseFileName + extension;

                        // localized still holds the full-culture path, which is already known to
                        // be missing, so this test always passes and the default name is used.
                        if (!new FileInfo(localized).Exists)
                        {
                            localized = folderPath + fallBackImageFile;
                        }
                    }
                }
            }

            return localized;
        }

        /// <summary>
        /// Gets the help manual path.
        /// </summary>
        /// <returns>Relative path to the help manual file</returns>
        public string ResolveHelpManualPath()
        {
            // Relative path
            var folderPath = "..\\Help\\Calibration user guide hub.pdf";

            return folderPath;
        }
    }
}
