/*
 * Rewrites an existing exported file in place, replacing the values of its user-text fields with
 * details taken from a test document. Write first copies the test details into fields, then
 * ParseFile streams the file line by line into a memory buffer, using the encoding returned by
 * FileTestRepository.ResolveEncoding. Lines before the user-text header are copied as they are.
 * Inside that section, key:value lines are rewritten by their position. The section ends at a
 * deviations, environmental log, runs or RUN-COUNT= line, where test notes are inserted if not yet
 * written. Parsing stops at the first line naming Run, Target and Data, everything after it is
 * copied as is, and the buffer then overwrites the file.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Meltazo.Calibration.Valrevia.Persistence;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Persistence.Parsers;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Valrevia.Persistence.Properties;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;

namespace Meltazo.Calibration.Valrevia.Persistence.Writers
{
    public class XL80Writer : IFileWriter
    {

        private string m_name;
        private ParserStates m_parserState;
        /// <summary>
        /// Position of the current key:value line within the user-text section; it selects which
        /// test detail replaces that line's value.
        /// </summary>
        private int m_userTextIndex;
        private string m_machineName;
        private string m_machineSerialNo;
        private string m_author;
        private string m_machineAxis;
        private string m_location;
        private string m_testTitle;
        private IDictionary<string, string> m_notes;
        private DateTime m_testDate;
        /// <summary>
        /// Stays true until the notes list has been written in place of a field line. Together with
        /// m_userSectionPassed it decides whether notes are appended when the section ends.
        /// </summary>
        private bool m_missedToAddUserNotes; 
        private bool m_userSectionPassed;
        /// <summary>
        /// Encoding used both to decode the input and, through Write, to encode every output line.
        /// </summary>
        private Encoding m_detected;
        private string m_filePath;
        private IUnitService m_unitService;
        private int m_numberOfTargets;
        private bool m_isBidir;
        private bool m_containsEnvData;
        /// <summary>
        /// Rewrites the user text of an exported file with the details of a test.
        /// </summary>
        /// <param name="unitService">It is to request unit their relation, conversions and so on...</param>
        public XL80Writer(IUnitService unitService)
        {
            m_unitService = unitService;
        }

        #region IFileWriter Members

        /// <summary>
        /// The fields must be filled before parsing, because ParseFile reads them while rewriting.
        /// channelName is not used here.
        /// </summary>
        public void Write(Uri path, ITestDocument test, string channelName)
        {
            SetTestNotesDetails(test);
            ParseFile(path);
        }

        private void SetTestNotesDetails(ITestDocument test)
        {
            // Resetting per-call state keeps values from an earlier Write on the same instance
            // from carrying over into this file.
            this.m_missedToAddUserNotes = true;
            this.m_userSectionPassed = false;
            this.m_userTextIndex = 0;
            this.m_containsEnvData = false;
            this.m_numberOfTargets = test.Method.TargetInfo.NumberOfTargets;
            this.m_isBidir = test.Method.TargetInfo.IsBidirectional;
            this.m_location = test.AxesUnderTest.Machine.Location;
            this.m_author = test.Result.Operator;
            // With no axes the axis field is written empty.
            this.m_machineAxis = null;
            if (test.AxesUnderTest.Axes.Count > 0)
            {
                this.m_machineAxis = test.AxesUnderTest.Axes.First().Name;
            }
            // One environmental channel is enough, so the loop stops at the first one.
            foreach(var channel in test.Channels)
            {
                if (ChannelLibrary.IsEnvironmentalChannel(channel.Value))
                {
                    this.m_containsEnvData = true;
                    break;
                }
            }
            this.m_machineName = test.AxesUnderTest.Machine.Name;
            this.m_testTitle = test.Method.Title;
            this.m_notes = new Dictionary<string, string>();
            this.m_machineSerialNo = test.AxesUnderTest.Machine.SerialNumber;
            this.m_testDate = test.Date;
            foreach (var note in test.Comments)
            {
                // Add throws ArgumentException if a comment key repeats.
                this.m_notes.Add(note.Key, note.Value);
            }
        }

        private void ParseFile(Uri fileUri)
        {
            this.m_filePath = fileUri.LocalPath;
            var fileEx = new FileInfo(this.m_filePath);
            // A missing file is left alone: nothing is created and no error is raised.
            if (!fileEx.Exists)
            {
                return;
            }

            this.m_name = fileEx.Name;
            this.m_parserState = ParserStates.Header;
            var tempData = new MemoryStream();
            var temp = new BinaryWriter(tempData, Encoding.ASCII);

            //Determine input encoding 
            m_detected = Encoding.ASCII;
         
            // The input is read fully into tempData before the file is reopened for writing, since
            // the same path is both source and target.
            var inStr = new FileStream(m_filePath, FileMode.Open, FileAccess.Read, FileShare.Read);
            try
            {
                m_detected = FileTestRepository.ResolveEncoding();

                inStr.Position = 0;
                temp = new BinaryWriter(tempData, m_detected);
                var binReader = new BinaryReader(inStr, m_detected);
                // Header and user-text lines are handled up to and including the measurement-data
                // line. The loop below continues from where this reader stopped.
                WriteOnCurrentLine(temp, binReader);
                string line = string.Empty;
                // Lines after the measurement-data line (the readings up to the end marker) are
                // copied unchanged.
                while (binReader.PeekChar() != -1)
                {
                    char data = binReader.ReadChar();
                    line += data.ToString();
                    // Only complete lines are written, so characters after the last newline are
                    // not copied to the output.
                    if (data.Equals('\n'))
                    {
                        Write(line, temp);
                        line = string.Empty;
                    }

                }
            }
            catch (EndOfStreamException)
            {
            }
            finally
            {
                // Reaching the end of the stream mid-read ends the copy, and the lines already
                // buffered are still written back.
                inStr.Close();
                temp.Flush();
            }
            tempData.Position = 0;
            // FileMode.Create truncates the original file before the buffered content is copied
            // into it.
            using (var outStr = new FileStream(m_filePath, FileMode.Create))
            {
                var bw = new BinaryWriter(outStr, m_detected);
                var binReader = new BinaryReader(tempData, m_detected);
                CopyStreams(binReader, bw);
            }
            this.m_filePath = "";
            tempData.Close();
        }

        /// <summary>
        /// Reads one line at a time, including its newline, and passes each to ParseTokens until
        /// the measurement-data line, which is written unchanged and ends this pass. If no such
        /// line exists, the whole file goes through ParseTokens and a final line without a newline
        /// is dropped.
        /// </summary>
        private void WriteOnCurrentLine(BinaryWriter binaryWriterw, BinaryReader binReader)
        {
            string line = "";
            while (binReader.PeekChar() != -1)
            { 
                char ch = binReader.ReadChar();
                if (ch.Equals('\n'))
                {
                    line += (ch.ToString());
                    if (IsMeasurementDataTokenFound(line))
                    {
                        Write(line, binaryWriterw);
                        return;
                    }
                    ParseTokens(line, binaryWriterw);
                    line = "";
                }
                else
                {
                    line += (ch.ToString());

                }
            }
        }

        private bool CompareEncoding(byte[] a, byte[] b)
        {
            // Compares the first three bytes of the two arrays; each must hold at least three
            // bytes.
            return (a[0] == b[0] && a[1] == b[1] && a[2] == b[2]);
        }

        private void WriteUserComments(BinaryWriter bw)
        {
            string newData = "";
            // Only the TestNotes entry is written here: a note TestNotes with value "cold start"
            // gives the line "TestNotes:cold start".
            if (m_notes.ContainsKey("TestNotes"))
            {
                newData = "TestNotes:" + m_notes["TestNotes"];
                Write(newData + "\n", bw);
            }
        }

        private void WriteAngstFlagValues(BinaryWriter bw)
        {
            // Builds four space-separated flags. The second is 0 for bidirectional tests and 1
            // otherwise; the fourth is 1 when environmental data is present. Example: a
            // unidirectional test with environmental data gives "Flags: 0 1 0 1 " followed by two
            // newlines, one from the string and one added on write.
            string newFlagValues = "Flags:";
            newFlagValues += " 0";
            if (m_isBidir)
            {
                newFlagValues += " 0";
            }
            else
            {
                newFlagValues += " 1";
            }
            newFlagValues += " 0";
            if (m_containsEnvData)
            {
                newFlagValues += " 1";
            }
            else
            {
                newFlagValues += " 0";
            }
            newFlagValues += " \n";
            Write(newFlagValues + "\n", bw);
        }

        private bool MissedToAddUserComments()
        {
            return m_userSectionPassed && m_missedToAddUserNotes;
        }

        private void CopyStreams(BinaryReader binReader, BinaryWriter bw)
        {
            try
            {
                // Copies raw bytes, so the buffer already encoded by Write goes back unchanged.
                // Closing the reader also closes tempData.
                while (binReader.PeekChar() != -1)
                {
                    byte b = binReader.ReadByte();
                    bw.Write(b);
                }
            }
            catch (EndOfStreamException)
            {
            }
            bw.Close();
            binReader.Close();
        }

        private void ParseTokens(string line, BinaryWriter bw)
        {
            // The user-text header is checked before the state, so it switches to UserInfo from
            // any state; the header line itself is copied unchanged.
            if (line.StartsWith(Resources.SectionHeader_UserText))
            {
                Write(line, bw);
                m_parserState = ParserStates.UserInfo;
                return;
            }
            switch (this.m_parserState)
            {
                case ParserStates.UserInfo:
                    ParseUserInfo(line, bw);
                    break;
                // Outside the user-text section, lines pass through unchanged.
                default:
                    Write(line, bw);
                    break;
            }
        }

        private void Write(string line, BinaryWriter bw)
        { 
            // Bytes are encoded here with m_detected and written raw, so the BinaryWriter's own
            // encoding does not affect them.
            bw.Write(m_detected.GetBytes(line));
        }
        
        private void ParseUserInfo(string line, BinaryWriter bw)
        {
            // Each of the four section-ending lines marks the user section as passed and emits
            // pending notes before the ending line itself, so the notes stay inside the user
            // section. The environmental log moves to Environment and the others to Deviations;
            // after that every line is copied unchanged.
            if (line.StartsWith(Resources.SectionHeader_Deviations))
            {
                m_parserState = ParserStates.Deviations;
                m_userSectionPassed = true;
                WriteMissingUserData(bw);
                Write(line, bw);
                return;
            }

            if (line.StartsWith(Resources.SectionHeader_EnvironmentalLog))
            {
                m_userSectionPassed = true;
                WriteMissingUserData(bw);
                m_parserState = ParserStates.Environment;
                Write(line, bw);
                return;
            }

            if (line.StartsWith("RUN-COUNT="))
            {
                m_userSectionPassed = true;
                WriteMissingUserData(bw);
                m_parserState = ParserStates.Deviations;
                Write(line, bw);
                return;
            }
            
            if (line.StartsWith(Resources.SectionHeader_Runs))
            {
                m_userSectionPassed = true;
                WriteMissingUserData(bw);
                m_parserState = ParserStates.Deviations;
                Write(line, bw);
                return;
            }

            // Splits at the first colon only, so "Note: 12:30\n" gives "Note" and " 12:30\n". A
            // line starting with a colon loses its empty key, yields one part, and is copied
            // unchanged.
            string[] parseData = line.Split(new char[] { ':' }, 2, StringSplitOptions.RemoveEmptyEntries);
            if (parseData.Length == 2)
            {
                string textValue = "";
                if (parseData.Length > 1)
                {
                    textValue = parseData[1];
                }
                ParseUserInfoField(parseData[0].Trim(), textValue.Trim(), bw);
                // The index advances for every field line, including Misc and empty-key lines, so
                // replacement follows line order rather than key names.
                this.m_userTextIndex++;
                return;
            }

            Write(line, bw);
        }

        private void WriteMissingUserData(BinaryWriter bw)
        {
            if (MissedToAddUserComments())
            {
                WriteUserComments(bw);
            }
        }

        private void ParseUserInfoField(string key, string textValue, BinaryWriter bw)
        {
            // A key that trims to empty writes nothing, so that line is removed from the output.
            if (string.IsNullOrEmpty(key))
            {
                return;
            }
            string newData = key + ":";
            // Misc keeps its original value. Every other field's value is discarded and replaced
            // by the test detail for its position: 0 is the machine name, 1 the serial number.
            if (key == "Misc")
            {
                newData += textValue;
            }
            else if (m_userTextIndex == 0)
            {
                newData += m_machineName;
            }
            else if (m_userTextIndex == 1)
            {
                newData += m_machineSerialNo;
            }
            else
            {
                newData = SetDataForOtherFields(newData);
            }
            Write(newData + "\n", bw);
        }

        private string SetDataForOtherFields(string newData)
        {
            // Positions 2 to 6 take the date (formatted yyyy-MM-dd HH:mm), author, axis, location
            // and title.
            if (m_userTextIndex == 2)
            {
                newData += m_testDate.ToString("yyyy-MM-dd HH:mm");
            }
            else if (m_userTextIndex == 3)
            {
                newData += this.m_author;
            }
            else if (m_userTextIndex == 4)
            {
                newData += m_machineAxis;
            }
            else if (m_userTextIndex == 5)
            {
                newData += m_location;
            }
            else if (m_userTextIndex == 6)
            {
                newData += m_testTitle;
            }
            else
            {
                // From position 7 on, each field line is replaced by all notes, one key:value line
                // per note, and the caller appends one more newline; with no notes only an empty
                // line is written. Clearing m_missedToAddUserNotes stops the notes from being
                // added again at the end of the section.
                newData = "";
                m_missedToAddUserNotes = false;
                foreach (var note in m_notes)
                {
                    newData += note.Key + ":" + note.Value + "\n";
                }
            }
            return newData;
        }

        private bool IsMeasurementDataTokenFound(string curLine)
        {
            // The match is case-sensitive, and the three words may appear anywhere in the line and
            // in any order, so "Run Target Data\n" matches.
            return (!string.IsNullOrEmpty(curLine) && curLine.Contains("Run") && curLine.Contains("Target") && curLine.Contains("Data"));
        }
        #endregion
    }
}
