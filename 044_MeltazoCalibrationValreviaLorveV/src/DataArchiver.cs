namespace Meltazo.Calibration.Valrevia.LorveVik
{
    using System.Collections.Generic;
    using System.IO;
    using System.IO.Compression;

    /// <summary>
    /// Unpacks exported test archives (.carto zip files holding one file per test).
    /// </summary>
    public static class DataArchiver
    {
        /// <summary>
        /// Extracts the files of each archive into its own sub folder of the given folder; a file
        /// that is not an archive (a single exported test) is copied as it is.
        /// </summary>
        /// <param name="zipFilePaths">The archives.</param>
        /// <param name="folder">The folder to extract to.</param>
        /// <returns>The paths of the extracted files.</returns>
        public static IList<string> UnzipAndExtractTests(string[] zipFilePaths, string folder)
        {
            var files = new List<string>();
            for (int i = 0; i < zipFilePaths.Length; i++)
            {
                string target = Path.Combine(folder, i.ToString());
                Directory.CreateDirectory(target);
                try
                {
                    ZipFile.ExtractToDirectory(zipFilePaths[i], target);
                }
                catch (InvalidDataException)
                {
                    File.Copy(zipFilePaths[i], Path.Combine(target, Path.GetFileName(zipFilePaths[i])));
                }

                files.AddRange(Directory.GetFiles(target, "*", SearchOption.AllDirectories));
            }

            return files;
        }
    }
}
