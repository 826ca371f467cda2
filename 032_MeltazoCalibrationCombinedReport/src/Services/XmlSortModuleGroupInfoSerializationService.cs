using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Xml;
using System.Xml.Serialization;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;

namespace Meltazo.Calibration.CombinedReport.Services
{
    /// <summary>
    /// This interface defines a service to serialize sort module groups to either a local 
    /// CombineReportSortSettings.xml file (relative to the current directory) or a global 
    /// CombineReportSortSettings.xml file in "LocalAppData/Explore/CombineReportSortSettings.xml"
    /// </summary>
    public interface IXmlSortModuleGroupInfoSerializationService
    {
        /// <summary>
        /// This function loads the sort group from either a local file as specified in the <paramref name="isUsingLocalFile"/> argument
        /// or a global CombineReportSortSettings.xml file in "LocalAppData/Explore/CombineReportSortSettings.xml"
        /// </summary>
        /// <param name="isUsingLocalFile">If true, a local CombineReportSortSettings.xml file
        /// relative to the current directory will be used. Otherwise,
        /// the CombineReportSortSettings.xml file located in "LocalAppData/Explore/"
        /// will be used </param>
        /// <returns>The sorting group for this plugin</returns>
        List<PrintableModulesGroup> Load(Boolean isUsingLocalFile);
        /// <summary>
        /// Writes the supplied sorting model parameter out to the 
        /// selected CombineReportSortSettings.xml file
        /// </summary>
        /// <param name="isUsingLocalFile">If true, a local CombineReportSortSettings.xml 
        /// file relative to the current directory
        /// will be used. Otherwise, the CombineReportSortSettings.xml file located in 
        /// "LocalAppData/Explore/" will be used </param>
        /// <param name="sortAnalysisModel">The sort grouping model</param>
        void Save(Boolean isUsingLocalFile, List<PrintableModulesGroup> sortAnalysisModel);
    }

    /// <summary>
    /// This class implements the <see cref="IXmlSortModuleGroupInfoSerializationService"/> interface
    /// </summary>
    public class XmlSortModuleGroupInfoSerializationService : IXmlSortModuleGroupInfoSerializationService
    {
        /// <summary>
        /// This is a utility function to get the file path of the CombineReportSortSettings.xml file.
        /// Remember when your database is in Beta mode, the location for your xml file will be in
        /// LocalAppData/Explore (Beta)/CombineReportSortSettings.xml instead of the LocalAppData/Explore folder
        /// </summary>
        /// <param name="isUsingLocalFile">When true, the local CombineReportSortSettings.xml file relative
        /// to the current directory is used. Otherwise, the CombineReportSortSettings.xml located
        /// in LocalAppData/Explore or LocalAppData/Explore (Beta) folder is used</param>
        /// <returns>The file path of the CombineReportSortSettings.xml file</returns>
        public static string GetFilePath(Boolean isUsingLocalFile)
        {
            if (isUsingLocalFile)
            {
                // A bare file name resolves against the process's current directory, so the file
                // found depends on where the application was started.
                return globalSettingsPath;
            }
         
            // Get the current Application Setting Mode and set the folderpath accordingly
            if (SettingsManager.Instance.ApplicationDatabaseMode == "Beta")
            {
                m_folderPath = "Explore (Beta)";
            }

            // Example: in beta mode the path is "<LocalAppData>\Explore
            // (Beta)\CombineReportSortSettings.xml"; otherwise it is
            // "<LocalAppData>\Explore\CombineReportSortSettings.xml".
            return LocalAppDataPath + "\\" + m_folderPath + "\\" + globalSettingsPath;            
        }

        /// <summary>
        /// This function loads the sort group from either a local file as specified in the <paramref name="isUsingLocalFile"/> argument
        /// or a global CombineReportSortSettings.xml file in "LocalAppData/Explore/CombineReportSortSettings.xml"
        /// </summary>
        /// <param name="isUsingLocalFile">If true, a local CombineReportSortSettings.xml file
        /// relative to the current directory will be used. Otherwise,
        /// the CombineReportSortSettings.xml file located in "LocalAppData/Explore/"
        /// will be used </param>
        /// <returns>The loaded setting, or null if the file cannot be deserialized. 
        /// If the file does not exist, it is created and an empty list is returned</returns>
        public List<PrintableModulesGroup> Load(Boolean isUsingLocalFile)
        {
            List<PrintableModulesGroup> loadedModuleGroup = null;


            // GetFilePath must run before the folder is built below, because it is what switches
            // m_folderPath to "Explore (Beta)" in beta mode.
            string fileName = GetFilePath(isUsingLocalFile);
            FileInfo info = new FileInfo(fileName);

            string directory = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);

            if (info.Exists)
            {
                // The serializer type must match the one Save uses, or files written by Save will
                // fail the root check above.
                XmlSerializer serializer = new XmlSerializer(typeof(List<PrintableModulesGroup>));
                XmlReader reader = XmlReader.Create(fileName);
                // CanDeserialize only checks that the root element matches
                // List<PrintableModulesGroup>. A file with another root leaves the result null,
                // not empty. Malformed content past the root still makes Deserialize throw
                // InvalidOperationException.
                if (serializer.CanDeserialize(reader))
                {
                    loadedModuleGroup = (List<PrintableModulesGroup>)serializer.Deserialize(reader);     
                }

                // The reader is closed only when no exception is thrown, so a failed Deserialize
                // leaves the file handle open until it is garbage collected.
                reader.Close();
            }
            else
            {
                // if file does not exist create the file
                DirectoryInfo appDataDir = new DirectoryInfo(LocalAppDataPath + "\\" + m_folderPath);
                // This creates the AppData folder even when the local file is selected; in that
                // case the new file itself goes to the current directory.
                if (!appDataDir.Exists)
                {
                    appDataDir.Create();
                }

                // A missing file is treated as "no groups yet". Callers get an empty list here and
                // only get null from the root check above.
                loadedModuleGroup = new List<PrintableModulesGroup>();
                
                XmlSerializer serializer = new XmlSerializer(typeof(List<PrintableModulesGroup>));
                XmlWriter writer = XmlWriter.Create(fileName);
                // Writing the empty list leaves an <ArrayOfPrintableModulesGroup /> root, so the
                // next Load passes CanDeserialize and reads zero groups.
                serializer.Serialize(writer, loadedModuleGroup);
                writer.Close();
            }

            return loadedModuleGroup;
        }

        /// <summary>
        /// Writes the supplied sorting model parameter out to the 
        /// selected CombineReportSortSettings.xml file
        /// </summary>
        /// <param name="isUsingLocalFile">If true, a local CombineReportSortSettings.xml 
        /// file relative to the current directory
        /// will be used. Otherwise, the CombineReportSortSettings.xml file located in 
        /// "LocalAppData/Explore/" will be used </param>
        /// <param name="moduleGroupForAllChannels">The sort grouping model</param>
        public void Save(Boolean isUsingLocalFile, List<PrintableModulesGroup> moduleGroupForAllChannels)
        {
            string fileName = GetFilePath(isUsingLocalFile);

            XmlSerializer serializer = new XmlSerializer(typeof(List<PrintableModulesGroup>));
            // XmlWriter.Create with a path truncates any existing file, so the previous groupings
            // are lost if Serialize throws partway through.
            XmlWriter writer = XmlWriter.Create(fileName);
            serializer.Serialize(writer, moduleGroupForAllChannels);
            // Flush before Close pushes the buffered XML to disk before the handle is released.
            writer.Flush();
            writer.Close();
            Thread.Sleep(50);
        }

        #region implementation
        private static readonly string LocalAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
        private static string globalSettingsPath = "CombineReportSortSettings.xml";
        /// <summary>
        /// This is shared by all instances and calls, and GetFilePath overwrites it in beta mode.
        /// </summary>
        private static string m_folderPath = "Explore";
        #endregion implementation
    }
}
