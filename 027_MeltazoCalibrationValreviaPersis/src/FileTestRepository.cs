/*
 * Reads and writes calibration test files kept as plain files under the configured data root.
 * OpenTest picks a parser by file extension, wraps the resulting CalibrationTestDocument in a new
 * AnalysisTestDocument held in the Test property, and records the file as the last used location.
 * Listing, search, lookup by id and export all rescan the root recursively for the supported
 * extensions and identify each file by a Guid hashed from its lower-cased full path, so an id
 * changes when a file is moved or renamed. Update writes a document back to its Uri, and a private
 * conversion turns an angular test into a straightness test.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.MachineData;
using Meltazo.Calibration.Valrevia.Model.Machine;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.Persistence.Parsers;
using Meltazo.Calibration.Valrevia.Persistence.Writers;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Persistence
{
    public class FileTestRepository : ITestRepository
    {
        private string m_dbgFilePath;
        private string m_defaultPath;
        private IUnitService m_unitService;
        private IStringService m_stringService;

        /// <summary>
        /// Replaced on every OpenTest call, including calls that GetTestAsync makes on a pool
        /// thread; the angular conversion also writes its notes through it.
        /// </summary>
        public AnalysisTestDocument Test { get; set; }

        public FileTestRepository(IUnitService unitService, IStringService stringService)
        {
            m_unitService = unitService;
            m_stringService = stringService;

            m_defaultPath = PersistenceModuleSettings.Instance.Settings.RootFolderPath;
            m_dbgFilePath = m_defaultPath + @"\Machines\ed75d8e9-6889-4210-9446-25c394b48ab6";
        }

        #region ITestRepository interface

        public static Encoding ResolveEncoding()
        {
            // Lookup the entity strings for current Settings because it might have 
            // changed with respect to the currently loaded file
            return SettingsModel.FindEncoding(SettingsManager.Instance.FileEncodingDisplayName);
        }

        public Task<IEnumerable<string>> GetAllTagsAsync()
        {
            var result = new Task<IEnumerable<string>>(() => null);
            result.Start();
            return result;
        }

        public ICollection<ITest> GetTestsForAxis(MachineInfo machine, MachineAxis axis, Guid? sessionId)
        {
            ICollection<ITest> result = null;

            return result;
        }

        /// <summary>
        /// Throws ArgumentException when the file does not exist. The extension, compared
        /// case-insensitively, picks the parser, and any extension other than RTX, RTD, RTN, RTA or
        /// RTL, unknown ones included, goes to the STA formatter. Only the stream-based formats get
        /// missing-data post-processing and the results-precision parameter.
        /// </summary>
        public ITest OpenTest(string filePath, IMachineRepository macRepo)
        {
            XLDocumentFormatterBase formatter = null;
            FileInfo fileInfo = new FileInfo(filePath);
            ITestDocument testDoc = null;

            Test = new AnalysisTestDocument();

            if (!fileInfo.Exists)
            {
                throw new ArgumentException("File not found...");
            }

            if (fileInfo.Extension.Equals(".RTX", StringComparison.OrdinalIgnoreCase))
            {
                // If this is a RTX file use a separate method
                var rtxParser = new RtxTestDocumentFormatter(m_unitService);
                testDoc = rtxParser.Deserialise(filePath);
                testDoc.UpdateDerivedInfo();

                Test.TestDoc = testDoc as CalibrationTestDocument;
            }
            else if (fileInfo.Extension.Equals(".RTD", StringComparison.OrdinalIgnoreCase))
            {
                // If this is a RTD file use a separate method
                var rtdParser = new RtdTestDocumentFormatter(m_unitService);
                testDoc = rtdParser.Deserialise(filePath);
                testDoc.UpdateDerivedInfo();

                Test.TestDoc = testDoc as CalibrationTestDocument;
            }
            else if (fileInfo.Extension.Equals(".RTN", StringComparison.OrdinalIgnoreCase))
            {
                // If this is a Flatness
                var rtnParser = new RtnFlatnessParser(m_unitService);
                testDoc = rtnParser.Deserialise(filePath);
                testDoc.UpdateDerivedInfo();

                Test.TestDoc = testDoc as CalibrationTestDocument;
            }
            else
            {
                // Else ATA or ARA or RTL or STA format

                if (fileInfo.Extension.Equals(".RTA", StringComparison.OrdinalIgnoreCase))
                {                    
                    formatter = new RtaTestDocumentFormatter(m_unitService);
                }
                else if (fileInfo.Extension.Equals(".RTL", StringComparison.OrdinalIgnoreCase))
                {
                    formatter = new RtlTestDocumentFormatter(m_unitService);
                }
                else
                {
                    formatter = new StaTestDocumentFormatter(m_unitService);
                }

                // FileShare.ReadWrite lets the file be read while another process holds it open
                // for writing.
                Stream readFileStream = new FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
               
                // The encoding is looked up from the current settings on every open, and only the
                // file name, not its path, is passed.
                testDoc = formatter.Deserialize(readFileStream, ResolveEncoding(), fileInfo.Name);

                readFileStream.Dispose();

                Test.TestDoc = testDoc as CalibrationTestDocument;

                //Perform postprocessing of data
                Test.TestDoc.PostProcessMissingData();
                AddMissingTestParameters(Test.TestDoc);
            }
            
            
            // Update writes to this Uri, so a document must come through OpenTest, or have its Uri
            // set, before it can be saved.
            Test.TestDoc.Uri = new Uri(filePath);
            SettingsManager.UpdateLastUsedFileLocation(filePath);
            return Test;
        }

        /// <summary>
        /// The target file is entityValue.TestDoc.Uri, and the result is true whenever Write
        /// returns without throwing.
        /// </summary>
        public bool Update(object uniqueId, ITest entityValue)
        {   
            IFileWriter atrDocWriter = new XL80Writer(m_unitService);
            atrDocWriter.Write(entityValue.TestDoc.Uri, entityValue.TestDoc, "");
            return true;
        }

        /// <summary>
        /// Copies the files of the given tests into the folder.
        /// </summary>
        public void Export(IDictionary<Guid, string> tests, string folderPath)
        {
            // Each key is resolved by a full rescan, and an unknown id throws ArgumentException
            // after the earlier files have already been copied. Copies overwrite same-named files,
            // so two tests named run1.rta in different folders leave only the later one.
            foreach (var test in tests)
            {
                string file = FindTestFile(test.Key);
                File.Copy(file, Path.Combine(folderPath, Path.GetFileName(file)), true);
            }
        }

        /// <summary>
        /// Lists the test files of the supported formats under the data root folder.
        /// </summary>
        public Task<IEnumerable<TestHeader>> GetAllHeadersAsync()
        {
            // ToList runs inside the task, so the directory scan and the hashing of every path
            // happen on a pool thread, not on the caller's.
            return Task.Run(() => (IEnumerable<TestHeader>)TestFiles().Select(CreateHeader).ToList());
        }

        public Task<ITest> GetTestAsync(Guid testId)
        {
            return Task.Run(() => OpenTest(FindTestFile(testId), null));
        }

        /// <summary>
        /// Finds the test files whose name holds the query's title.
        /// </summary>
        public Task<IEnumerable<TestHeader>> SearchAsync(SearchQuery query)
        {
            return QuickSearch(query.Title);
        }

        public Task<IEnumerable<TestHeader>> QuickSearch(string searchString)
        {
            // A null or empty string matches every file; otherwise the match is a case-insensitive
            // substring test on the name without its extension, so "lin" finds Linear01.rtl but
            // ".rtl" finds nothing.
            return Task.Run(() => (IEnumerable<TestHeader>)TestFiles().Select(CreateHeader)
                .Where(h => string.IsNullOrEmpty(searchString) || h.Name.IndexOf(searchString, StringComparison.OrdinalIgnoreCase) >= 0).ToList());
        }

        #endregion

        /// <summary>The file extensions of the test formats that OpenTest reads.</summary>
        private static readonly string[] TestFileExtensions = { ".rtx", ".rtd", ".rtn", ".rta", ".rtl", ".sta" };

        private IEnumerable<string> TestFiles()
        {
            // A missing root gives an empty sequence instead of an exception from EnumerateFiles.
            if (!Directory.Exists(m_defaultPath))
            {
                return Enumerable.Empty<string>();
            }

            // All files are listed and then filtered by lower-cased extension, so RUN.RTA and
            // run.rta both count; the sequence is lazy, and an unreadable subfolder makes the
            // enumeration throw UnauthorizedAccessException.
            return Directory.EnumerateFiles(m_defaultPath, "*", SearchOption.AllDirectories)
                .Where(f => TestFileExtensions.Contains(Path.GetExtension(f).ToLowerInvariant()));
        }

        /// <summary>A file's test id is made from its full path.</summary>
        private static Guid FileId(string file)
        {
            // MD5 produces exactly the 16 bytes a Guid needs. Lower-casing gives C:\Data\A.RTA and
            // c:\data\a.rta the same id, and GetFullPath resolves a relative root against the
            // process current directory, so the id depends on that directory too.
            using (var md5 = System.Security.Cryptography.MD5.Create())
            {
                return new Guid(md5.ComputeHash(Encoding.UTF8.GetBytes(Path.GetFullPath(file).ToLowerInvariant())));
            }
        }

        private static TestHeader CreateHeader(string file)
        {
            return new TestHeader { Id = FileId(file), Name = Path.GetFileNameWithoutExtension(file), Date = File.GetLastWriteTime(file) };
        }

        private string FindTestFile(Guid testId)
        {
            // Hashes every candidate path on each lookup and takes the first whose hash equals
            // testId.
            string file = TestFiles().FirstOrDefault(f => FileId(f) == testId);
            if (file == null)
            {
                throw new ArgumentException("Test not found: " + testId);
            }

            return file;
        }


        /// <summary>
        /// Method will add any missing fields that are specific to particular test types so that other code can rely upon their existence.
        /// (by adding fields that are being processed but aren't part of the file format (like LblResultsPrecision, which is parsed from the 
        /// current channel being tested).
        /// </summary>
        /// <param name="test"></param>
        private void AddMissingTestParameters(CalibrationTestDocument test)
        {
            // The precision stays ZERO_PLACES and no parameter is written when none of the four
            // channel kinds is present.
            int resPrecision = (int)MeasurementUnitConverter.ZERO_PLACES;
            ChannelInfo ch = null;

            // Later matches overwrite earlier ones, so the order ATA, ARA, ATB, ATC sets the
            // priority: a document with both ATA and ATC takes its precision from ATC.
            if (test.Channels.ContainsKey("ATA"))
                ch = test.Channels["ATA"];

            if (test.Channels.ContainsKey("ARA"))
                ch = test.Channels["ARA"];

            if (test.Channels.ContainsKey("ATB"))
                ch = test.Channels["ATB"];

            if (test.Channels.ContainsKey("ATC"))
                ch = test.Channels["ATC"];

            if (ch != null)
            {
                SettingsManager.Instance.GetMeasurementUnit(ch, out resPrecision);
                if (test.Result.TestParameters.ContainsKey(CommonPointToPointResult.tpLblResultsPrecision))
                {
                    test.Result.TestParameters[CommonPointToPointResult.tpLblResultsPrecision] = resPrecision;
                }
                else
                {
                    test.Result.TestParameters.Add(CommonPointToPointResult.tpLblResultsPrecision, resPrecision);
                }
            }
        }

        // Converts an angular test into a straightness test
        private CalibrationTestDocument UpdateAngularToStraightness(CalibrationTestDocument doc)
        {
            var retDoc = doc;

            // check to make sure the targets are linear
            try
            {
                // Any exception here, including a null reference along the chain, becomes the
                // localised file-type error; the targets must be lengths because the angles are
                // integrated over distance.
                if (doc.Method.TargetInfo.TargetUnit.ParentDimension.Name != "UT_LENGTH")
                    throw new Exception();
            }
            catch (Exception)
            {
                throw new Exception(m_stringService.GetString("AngstFileTypeIncorrectError"));
            }

            if (doc.Channels.ContainsKey("Angular"))
            {
                var retChannel = doc.Channels["Angular"];
                retChannel.Kind = "ATB";
                retChannel.DisplayName = "Straightness B";
                retChannel.Kind = "Straightness";
                retChannel.VolumetricName = "xTB";
                retChannel.Name = "ATB";
                retChannel.Unit = m_unitService.FindUnit("micrometres", "UT_LENGTH");
                doc.Channels.Clear();
                doc.Channels.Add("ATB", retChannel);
                // The run readings are converted after the channel is renamed, while the runs
                // still hold the Angular readings that the conversion needs.
                GetTestDocumentMeasurementDetails(doc, retChannel);
            }

            // The notes are written to the document held in Test, so a test must have been opened
            // first.
            if (Test.TestDoc.Comments.ContainsKey("TestNotes"))
            {
                string comment = Test.TestDoc.Comments["TestNotes"];
                // The marker is appended only once, after a " ; " separator, so converting again
                // does not repeat it; "Run A" becomes "Run A ; " followed by the marker.
                if (!Test.TestDoc.Comments["TestNotes"].Contains(m_stringService.GetString("LblAngstCommentValue")))
                    comment += " ; " + m_stringService.GetString("LblAngstCommentValue");
                Test.TestDoc.Comments["TestNotes"] = comment;
            }
            else
            {
                Test.TestDoc.Comments.Add("TestNotes", m_stringService.GetString("LblAngstCommentValue"));
            }

            return retDoc;
        }

        private void GetTestDocumentMeasurementDetails(CalibrationTestDocument doc, ChannelInfo ch)
        {
            //for now, enable parsing file to check if it is equally spaced assuming it is unidirectional
            IUnit mmUnit = m_unitService.FindUnit("millimetres", "UT_LENGTH");
            IUnit multUnit = m_unitService.FindUnit("milliradians", "UT_ANGLE");
            int nTargets = doc.Method.TargetInfo.NumberOfTargets;
            int nRuns = doc.Result.Runs.Count;
            double deltaX = 0.0;
            // deltaX is the spacing in millimetres between the first two actual targets of run 0,
            // so that run needs at least two targets, and every run is integrated with this single
            // spacing.
            deltaX = doc.Result.Runs[0].ActualTargets[1].ToUnit(mmUnit).Quantity - doc.Result.Runs[0].ActualTargets[0].ToUnit(mmUnit).Quantity;
            for (int k = 1; k < doc.Result.Runs[0].ActualTargets.Count; k++)
            {
                try
                {
                    // With deltaX = 10 mm, a step of 10.00002 mm exceeds the 0.00001 mm tolerance
                    // and raises the parsing error; an index or conversion exception inside the
                    // try raises the same message.
                    if ((doc.Result.Runs[0].ActualTargets[k].ToUnit(mmUnit).Quantity - doc.Result.Runs[0].ActualTargets[k - 1].ToUnit(mmUnit).Quantity - deltaX) > 0.00001 )
                        throw new Exception();
                }
                catch (Exception)
                {
                    throw new Exception(m_stringService.GetString("AngstFileParsingError"));
                }
            }
            
            //iterate through the runs
            for (int i = 0; i < nRuns; i++)
            {
                double sum = 0.0;
                var rdgs = new List<ChannelReading>();

                // put a place holder for the straightness channel
                doc.Result.Runs[i].ChannelMeasurements.Add("ATB", rdgs);

                // nTargets comes from the method, so each run must hold at least that many Angular
                // readings.
                for (int j = 0; j < nTargets; j++)
                {
                    double temp = sum;
                    double angleVal = doc.Result.Runs[i].ChannelMeasurements["Angular"][j].Value.ValueOf.ToUnit(multUnit).Quantity;
                    // Milliradians times millimetres gives micrometres, the channel unit set by
                    // the conversion: angles of 0.5 and 1.0 mrad with deltaX = 10 mm give 5 and
                    // then 15 µm.
                    sum = temp + angleVal * deltaX;
                    // The reading's flag is false when sum is NaN, and a NaN sum stays NaN, so
                    // every later reading of that run is flagged false as well.
                    doc.Result.Runs[i].ChannelMeasurements["ATB"].Add(
                        new ChannelReading
                        {
                            TimeStamp = doc.Result.Runs[i].ChannelMeasurements["Angular"][j].TimeStamp,
                            Value = new Reading<Measurement>(new Measurement(sum, ch.Unit), !double.IsNaN(sum))
                        });
                }

                // clear the read ins
                doc.Result.Runs[i].ChannelMeasurements["Angular"].Clear();
                doc.Result.Runs[i].ChannelMeasurements.Remove("Angular");
            }
        }
    }
}
