/*
 * Builds one output file path per exported channel under a fixed folder and hands each path to a
 * writer chosen by channel kind. Export takes one of two paths. Documents whose equipment includes
 * an XM60 get six fixed channels written. Other documents are walked channel by channel, with
 * environmental channels skipped. Every file name starts from the document name with invalid
 * file-name characters replaced, then gets the document id appended and may be shortened to keep
 * the combined length near 240 characters. The three writers are created once in the constructor
 * and shared by every export on the instance, all using the same unit service.
 */
using System;
using System.IO;
using System.Linq;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Persistence.Writers;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Persistence.Writers
{
    /// <summary>
    /// XL80 exporter. Exports a test document to XL80-readable files for all recorded channels.
    /// </summary>
    public class XL80Exporter
    {
        private readonly IUnitService m_unitService;
        private AngularWriter m_angularWriter;
        private string m_folderPath;
        private RtlFileWriter m_rtlWriter;
        private StraightnessWriter m_straightnessWriter;

        /// <summary>
        /// Create a new XL80 exporter.
        /// </summary>
        /// <param name="unitService">Units service.</param>
        /// <param name="folderPath">Path to the containing folder for output.</param>
        public XL80Exporter(IUnitService unitService, string folderPath)
        {
            this.m_unitService = unitService;
            this.m_folderPath = folderPath;

            this.m_rtlWriter = new RtlFileWriter(this.m_unitService);
            this.m_angularWriter = new AngularWriter(this.m_unitService);
            this.m_straightnessWriter = new StraightnessWriter(this.m_unitService);
        }

        /// <summary>
        /// Perform the export. Generate one file per channel.
        /// </summary>
        /// <param name="testDocument">The test document to export.</param>
        public void Export(ITestDocument testDocument)
        {
            // A single XM60 entry in the equipment list is enough to switch to the fixed
            // six-channel export, and the channel collection is then not iterated.
            if (testDocument.Result.Equipment.FirstOrDefault(p => p.Kind == "XM60") != null)
            {
                ExportXM60Files(testDocument);
            }
            else
            {
                foreach (var channel in testDocument.Channels)
                {
                    if (ChannelLibrary.IsEnvironmentalChannel(channel.Value))
                    {
                        continue;
                    }

                    // Kinds are tested in the order angular, straightness, linear, so a key
                    // matching more than one goes to the first. Keys matching none, other than the
                    // ISO-10360 key, produce no file.
                    if (ChannelLibrary.IsAngularChannel(channel.Key))
                    {
                        ExportAngularFile(testDocument, channel.Key);
                    }
                    else if (ChannelLibrary.IsStraightnessChannel(channel.Key))
                    {
                        ExportStraightnessFile(testDocument, channel.Key);
                    }
                    else if (ChannelLibrary.IsLinearChannel(channel.Key) || channel.Key.Equals("ISO-10360 data"))
                    {
                        ExportLinearFile(testDocument, channel.Key);
                    }
                }
            }
        }

        private void ExportAngularFile(ITestDocument testDocument, string channelName)
        {
            // The path depends only on the document name and id, not on the channel, so the
            // extension alone separates files of different kinds.
            string localPath = ValidatePathForInvalidChars(testDocument);
            localPath = this.GetvalidTestDocumentName(localPath, testDocument.Id);

            var outputPathFile = new Uri(Path.Combine(m_folderPath, localPath + ".rta"));
            m_angularWriter.Write(outputPathFile, testDocument, channelName);
        }

        private void ExportLinearFile(ITestDocument testDocument, string channelName)
        {
            string localPath = ValidatePathForInvalidChars(testDocument);
            localPath = this.GetvalidTestDocumentName(localPath, testDocument.Id);

            var outputPathFile = new Uri(Path.Combine(m_folderPath, localPath + ".rtl"));
            m_rtlWriter.Write(outputPathFile, testDocument, channelName);
        }

        private void ExportStraightnessFile(ITestDocument testDocument, string channelName)
        {
            string localPath = ValidatePathForInvalidChars(testDocument);
            localPath = this.GetvalidTestDocumentName(localPath, testDocument.Id);

            // The extension is ".st" followed by the first axis name, so axis X gives ".stX".
            // First() throws InvalidOperationException when the document has no axes.
            var outputPathFile = new Uri(Path.Combine(m_folderPath, localPath + ".st" + testDocument.AxesUnderTest.Axes.First().Name));
            m_straightnessWriter.Write(outputPathFile, testDocument, channelName);
        }

        private void ExportXM60Files(ITestDocument testDocument)
        {
            string localPath = ValidatePathForInvalidChars(testDocument);
            localPath = this.GetvalidTestDocumentName(localPath, testDocument.Id);

            // Each file name here inserts the decoded display name of its channel between the
            // document part and the extension. The channel collection must hold all six keys,
            // since each is read by indexer: ATA goes to the linear writer, ATB and ATC to
            // straightness, ARA to ARC to angular.
            Uri outputPathFile = new Uri(Path.Combine(m_folderPath, localPath + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(testDocument.Channels["ATA"].DisplayName) + ".rtl"));
            m_rtlWriter.Write(outputPathFile, testDocument, "ATA");

            outputPathFile = new Uri(Path.Combine(m_folderPath, localPath + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(testDocument.Channels["ATB"].DisplayName) + ".st" + testDocument.AxesUnderTest.Axes.First().Name));
            m_straightnessWriter.Write(outputPathFile, testDocument, "ATB");

            outputPathFile = new Uri(Path.Combine(m_folderPath, localPath + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(testDocument.Channels["ATC"].DisplayName) + ".st" + testDocument.AxesUnderTest.Axes.First().Name));
            m_straightnessWriter.Write(outputPathFile, testDocument, "ATC");

            outputPathFile = new Uri(Path.Combine(m_folderPath, localPath + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(testDocument.Channels["ARA"].DisplayName) + ".rta"));
            m_angularWriter.Write(outputPathFile, testDocument, "ARA");

            outputPathFile = new Uri(Path.Combine(m_folderPath, localPath + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(testDocument.Channels["ARB"].DisplayName) + ".rta"));
            m_angularWriter.Write(outputPathFile, testDocument, "ARB");

            outputPathFile = new Uri(Path.Combine(m_folderPath, localPath + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(testDocument.Channels["ARC"].DisplayName) + ".rta"));
            m_angularWriter.Write(outputPathFile, testDocument, "ARC");
        }

        private string GetvalidTestDocumentName(string testDocName, Guid testId)
        {
            // The limit counts name, folder and id together but not the separators added
            // afterwards. Example: with a 100-character folder and a 36-character id (the default
            // Guid format) and a 150-character name, the total is 286 > 240. The name keeps its
            // first 104 characters and becomes 104 + "..._" + id = 144 characters. Substring needs
            // folder plus id to be at most 240 characters.
            if ((testDocName + m_folderPath + testId.ToString()).Length > 240)
            {
                testDocName = testDocName.Substring(0, 240 - (m_folderPath + testId.ToString()).Length) + "..._" + testId.ToString();
            }
            else
            {
                testDocName = testDocName + "_" + testId.ToString();
            }
            return testDocName;
        }

        private string ValidatePathForInvalidChars(ITestDocument testDocument)
        {
            string localPath = testDocument.Name;
            // Each character that Path rejects in file names is replaced with an underscore, so
            // "Axis/1" becomes "Axis_1".
            foreach (char c in System.IO.Path.GetInvalidFileNameChars())
            {
                localPath = localPath.Replace(c.ToString(), "_");
            }
            return localPath;
        }
    }
}
