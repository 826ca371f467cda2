namespace Meltazo.Calibration.Valrevia.Persistence.Parsers
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Text;
    using System.Xml.Linq;

    /// <summary>
    /// A parser of RTA files.
    /// </summary>
    public class RTFileParser
    {
        /// <summary> A faulty deviation value number.</summary>
        private static string m_faultyDeviationValue = "-100000000000000000000.000";
        
        private XElement m_root;
        private XElement m_section;
        private XElement m_field;
        /// <summary>
        /// This flag is static, so all parser instances and threads share it. Parse resets it, so
        /// it reflects only the most recent parse.
        /// </summary>
        private static bool m_isContainInvalidData = false;

        /// <summary>
        /// Gets or sets a value indicating whether containing invalid data.
        /// </summary>
        /// <value>
        /// <c>true</c> if containing invalid data; otherwise, <c>false</c>.
        /// </value>
        public static bool IsContainingInvalidData
        {
            get { return m_isContainInvalidData; }
            set { m_isContainInvalidData = value;  }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RTFileParser"/> class.
        /// </summary>
        /// <param name="root">The root.</param>
        private RTFileParser(XElement root)
        {
            this.m_root = root;
        }

        /// <summary>
        /// Determines whether [is current section equal] [the specified section name].
        /// </summary>
        /// <param name="sectionName">Name of the section.</param>
        /// <returns>
        /// 	<c>true</c> if [is current section equal] [the specified section name]; otherwise, <c>false</c>.
        /// </returns>
        private bool IsCurrentSectionEqual(string sectionName)
        {
            // m_section caches the last successful section lookup, so repeated queries skip the
            // search.
            if (this.m_section == null)
            {
                return false;
            }

            if (ElementName(this.m_section) != sectionName.Trim())
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Determines whether [is current field equal] [the specified section name].
        /// </summary>
        /// <param name="sectionName">Name of the section.</param>
        /// <param name="fieldName">Name of the field.</param>
        /// <returns>
        /// 	<c>true</c> if [is current field equal] [the specified section name]; otherwise, <c>false</c>.
        /// </returns>
        private bool IsCurrentFieldEqual(string sectionName, string fieldName)
        {
            // The cached field counts only while it belongs to the cached section and both names
            // match.
            if (this.m_section == null || this.m_field == null)
            {
                return false;
            }

            var section = this.m_field.Parent;
            if (section != this.m_section)
            {
                return false;
            }

            if (ElementName(section) != sectionName.Trim())
            {
                return false;
            }

            if (ElementName(this.m_field) != fieldName.Trim())
            {
                return false;
            }

            return true;
        }
        
        /// <summary>
        /// Parses the comment.
        /// </summary>
        /// <param name="line">the line.</param>
        /// <param name="parent">The parent.</param>
        /// <returns> </returns>
        private static XElement ParseComment(string line, XElement parent)
        {
            // Comment lines start with '#' and always go under the root, whatever section is
            // current.
            if (!line.StartsWith("#"))
            {
                return null;
            }

            line = line.Substring(1, line.Length - 1).TrimStart();
            var element = new XElement("comment", line);
            parent.Add(element);
            return element;
        }

        /// <summary>
        /// Parses the start of section.
        /// </summary>
        /// <param name="line">the section.</param>
        /// <param name="parent">The parent.</param>
        /// <returns> </returns>
        private static XElement ParseStartOfSection(string line, XElement parent)
        {
            // "::" ends a section name. A line starting with "::" gives idx 0 and is not a
            // section. Example: "DEVIATIONS::" becomes section DEVIATIONS.
            int idx = line.IndexOf("::");
            if (idx <= 0)
            {
                return null;
            }

            line = line.Substring(0, idx).TrimEnd();
            var element = new XElement("section", new XAttribute("name", line));
            parent.Add(element);
            return element;
        }

        /// <summary>
        /// Parses the field.
        /// </summary>
        /// <param name="line">the field.</param>
        /// <param name="parent">The parent.</param>
        /// <returns> </returns>
        private static XElement ParseField(string line, XElement parent)
        {
            // Section lines are tested before this, so only single-colon lines reach here. The
            // first colon splits name from value: "Owner: Angle" gives field Owner with value
            // Angle. An empty value yields a field with no value element.
            int idx = line.IndexOf(":");
            if (idx <= 0)
            {
                return null;
            }

            string name = line.Substring(0, idx).Trim();
            string value = line.Substring(idx + 1).Trim();

            var element = new XElement("field", new XAttribute("name", name));
            if (!string.IsNullOrEmpty(value))
            {
                element.Add(new XElement("value", value));
            }

            parent.Add(element);
            return element;
        }

        /// <summary>
        /// Parses the values.
        /// </summary>
        /// <param name="line">the line.</param>
        /// <param name="parent">The parent.</param>
        /// <returns> </returns>
        private static XElement ParseValues(string line, XElement parent)
        {
            if (string.IsNullOrEmpty(line))
            {
                return null;
            }

            // Only lines of the "Run Target Data" field are checked for the faulty deviation
            // sentinel. Any match sets the static flag, and the line is still stored.
            if (parent.FirstAttribute.Value.Equals("Run Target Data") && line.Contains(m_faultyDeviationValue))
            {
                IsContainingInvalidData = true;
            }
            
            var element = new XElement("value", line);
            parent.Add(element);
            return element;
        }

        /// <summary>
        /// Reads the line.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <returns>A line.</returns>
        private static string ReadLine(TextReader reader)
        {
            // Blank lines are skipped and the returned line is trimmed. Null means the end of the
            // stream.
            string line = reader.ReadLine();
            while (line != null)
            {
                line = line.Trim();
                if (line.Length != 0)
                {
                    break;
                }

                line = reader.ReadLine();
            }

            return line;
        }

        /// <summary>
        /// Parses the specified stream.
        /// </summary>
        /// <param name="stream">The stream.</param>
        /// <param name="en">The encoding.</param>
        /// <returns>Parser.</returns>
        public static RTFileParser Parse(Stream stream, Encoding en)
        {
            IsContainingInvalidData = false;
            // The reader is disposed when parsing ends, which also disposes the stream passed in.
            using (var reader = new StreamReader(stream, en))
            {
                XElement root = new XElement("test");
                XElement section = null;
                XElement field = null;
                string line = ReadLine(reader);
                while (line != null)
                {
                    line = line.Trim();
                
                    if (null == ParseComment(line, root))
                    {
                        var temp = ParseStartOfSection(line, root);
                        if (temp != null)
                        {
                            section = temp;
                        }
                        else
                        {
                            // A field attaches to the most recent section line.
                            temp = ParseField(line, section);
                            if (temp != null)
                            {
                                field = temp;
                            }
                            else
                            {
                                // Any other non-empty line is a value of the most recent field.
                                ParseValues(line, field);
                            }
                        }
                    }

                    line = ReadLine(reader);

                    // "EOF::" ends parsing before it would be read as a section, so anything after
                    // it is ignored.
                    if (line != null && line.Equals("EOF::"))
                    {
                        break;
                    }

                }
                return new RTFileParser(root);
            }
        }

        /// <summary>
        /// Gets the name of the <see cref="XElement"/> using the 'name' attribute.
        /// </summary>
        /// <param name="element">The element.</param>
        /// <returns>Element's name.</returns>
        public static string ElementName(XElement element)
        {
            // Returns null when the element has no name attribute.
            return (string)element.Attribute("name");
        }

        /// <summary>
        /// Contains the specified field.
        /// </summary>
        /// <param name="section">The section.</param>
        /// <param name="fieldName">Name of the field.</param>
        /// <returns>True if present.</returns>
        public static bool ContainsField(XElement section, string fieldName)
        {
            return FindField(section, fieldName.Trim()) != null;
        }

        /// <summary>
        /// Finds the field.
        /// </summary>
        /// <param name="section">The section.</param>
        /// <param name="fieldName">Name of the field.</param>
        /// <returns>A field element.</returns>
        public static XElement FindField(XElement section, string fieldName)
        {
            if (section == null)
            {
                return null;
            }

            // With duplicate field names, the first one in the file is used.
            var fields = from x in section.Elements("field") where ElementName(x) == fieldName.Trim() select x;
            return fields.Count() == 0 ? null : fields.First();
        }

        /// <summary>
        /// Finds the values.
        /// </summary>
        /// <param name="field">The field.</param>
        /// <returns>A list of values.</returns>
        public static IEnumerable<string> FindValues(XElement field)
        {
            if (field == null)
            {
                return new List<string>();
            }

            return from x in field.Elements("value") select x.Value;
        }

        /// <summary>
        /// Finds the values.
        /// </summary>
        /// <param name="section">The section.</param>
        /// <param name="fieldName">Name of the _field.</param>
        /// <returns>A list of values.</returns>
        public static IEnumerable<string> FindValues(XElement section, string fieldName)
        {
            var field = FindField(section, fieldName);
            return field == null ? new List<string>() : from x in field.Elements("value") select x.Value;
        }

        /// <summary>
        /// Finds the value.
        /// </summary>
        /// <param name="field">The field.</param>
        /// <returns>A string value.</returns>
        public static string FindValue(XElement field)
        {
            if (field == null)
            {
                return null;
            }

            var values = from x in field.Elements("value") select x.Value;
            return values.Count() == 0 ? null : values.First();
        }

        /// <summary>
        /// Determines whether [contains section] [the specified section name].
        /// </summary>
        /// <param name="sectionName">Name of the section.</param>
        /// <returns>
        /// 	<c>true</c> if [contains section] [the specified section name]; otherwise, <c>false</c>.
        /// </returns>
        public bool ContainsSection(string sectionName)
        {
            return this.FindSection(sectionName) != null;
        }

        /// <summary>
        /// Determines whether [contains field] [the specified section name].
        /// </summary>
        /// <param name="sectionName">Name of the section.</param>
        /// <param name="fieldName">Name of the field.</param>
        /// <returns>
        /// 	<c>true</c> if [contains field] [the specified section name]; otherwise, <c>false</c>.
        /// </returns>
        public bool ContainsField(string sectionName, string fieldName)
        {
            return this.FindField(sectionName, fieldName) != null;
        }

        /// <summary>
        /// Finds the section.
        /// </summary>
        /// <param name="sectionName">Name of the section.</param>
        /// <returns>Section element.</returns>
        public XElement FindSection(string sectionName)
        {
            // Returns the cached section when the name matches. Otherwise the root is searched.
            if (this.IsCurrentSectionEqual(sectionName))
            {
                return this.m_section;
            }

            var sections = from x in m_root.Elements("section") where ElementName(x) == sectionName.Trim() select x;

            // Don't change the previous _section on failure
            var result = sections.Count() == 0 ? null : sections.First();
            this.m_section = result ?? this.m_section;
            return result;
        }

        /// <summary>
        /// Finds the field.
        /// </summary>
        /// <param name="sectionName">Name of the section.</param>
        /// <param name="fieldName">Name of the field.</param>
        /// <returns>A field element.</returns>
        public XElement FindField(string sectionName, string fieldName)
        {
            if (this.IsCurrentFieldEqual(sectionName, fieldName))
            {
                return this.m_field;
            }

            return FindField(this.FindSection(sectionName), fieldName);
        }

        /// <summary>
        /// Finds the fields.
        /// </summary>
        /// <param name="sectionName">Name of the section.</param>
        /// <returns>A list of fields.</returns>
        public IEnumerable<XElement> FindFields(string sectionName)
        {
            var section = this.FindSection(sectionName.Trim());
            // A missing section gives an empty list rather than null.
            return section == null ? new List<XElement>() : from x in section.Elements("field") select x;
        }

        /// <summary>
        /// Finds the values.
        /// </summary>
        /// <param name="sectionName">Name of the section.</param>
        /// <param name="fieldName">Name of the _field.</param>
        /// <returns>A list of values.</returns>
        public IEnumerable<string> FindValues(string sectionName, string fieldName)
        {
            var field = this.FindField(sectionName, fieldName);
            return field == null ? new List<string>() : from x in field.Elements("value") select x.Value;
        }

        /// <summary>
        /// Finds the value.
        /// </summary>
        /// <param name="sectionName">Name of the section.</param>
        /// <param name="fieldName">Name of the _field.</param>
        /// <returns>A value.</returns>
        public string FindValue(string sectionName, string fieldName)
        {
            var field = this.FindField(sectionName, fieldName);
            if (field == null)
            {
                return null;
            }

            var values = from x in field.Elements("value") select x.Value;
            return values.Count() == 0 ? null : values.First();
        }

        /// <summary>
        /// Finds the value.
        /// </summary>
        /// <typeparam name="T">The type.</typeparam>
        /// <param name="sectionName">Name of the section.</param>
        /// <param name="fieldName">Name of the _field.</param>
        /// <returns>A raw value.</returns>
        /// <exception cref="InvalidDataException">No value was found.</exception>
        public T FindValue<T>(string sectionName, string fieldName)
        {
            // A missing field or a field without a value throws InvalidDataException. An empty
            // string is never stored as a value.
            string value = this.FindValue(sectionName, fieldName);
            if (value == null)
            {
                throw new InvalidDataException();
            }

            // Conversion uses the invariant culture, so numbers need '.' as the decimal mark.
            return (T)TypeDescriptor.GetConverter(typeof(T)).ConvertFrom(null, CultureInfo.InvariantCulture, value);            
        }
    }
}
