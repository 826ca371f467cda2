/*
 * Gives text-generating templates an output buffer, an indentation stack and culture-aware value
 * formatting. Write and WriteLine append to a StringBuilder that is created on first use. They put
 * the current indent at the start of output and after each line break. A flag carries over between
 * calls, so an indent owed after a trailing newline is written only when more text arrives.
 * PushIndent and PopIndent grow and shrink the indent as a stack of strings. Six empty subclasses
 * in other namespaces derive from it.
 */
namespace CartoModule
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Text;

    /// <summary>
    /// Base of the preprocessed T4 templates: output buffer, indentation, session and culture-aware
    /// value formatting. The *SequenceBase classes below are what each template derives from.
    /// </summary>
    public abstract class TemplateBase
    {
        /// <summary>
        /// Created on first read of GenerationEnvironment; a subclass may put in its own builder
        /// through the setter.
        /// </summary>
        private StringBuilder m_generationEnvironment;
        private CompilerErrorCollection m_errors;
        /// <summary>
        /// Length of each pushed indent in push order, so PopIndent cuts exactly that many
        /// characters off the end of CurrentIndent.
        /// </summary>
        private readonly List<int> m_indentLengths = new List<int>();
        /// <summary>
        /// True when the last text ended in a newline; the next line's indent is then owed and
        /// written by the next Write, so the buffer never ends in a dangling indent.
        /// </summary>
        private bool m_endsWithNewline;
        private readonly ToStringInstanceHelper m_toStringHelper = new ToStringInstanceHelper();

        protected StringBuilder GenerationEnvironment
        {
            get { return m_generationEnvironment ?? (m_generationEnvironment = new StringBuilder()); }
            set { m_generationEnvironment = value; }
        }

        public CompilerErrorCollection Errors
        {
            get { return m_errors ?? (m_errors = new CompilerErrorCollection()); }
        }

        public string CurrentIndent { get; private set; } = string.Empty;

        /// <summary>
        /// Null until assigned.
        /// </summary>
        public virtual IDictionary<string, object> Session { get; set; }

        public ToStringInstanceHelper ToStringHelper
        {
            get { return m_toStringHelper; }
        }

        public void Write(string textToAppend)
        {
            // Null or empty text changes nothing, not even the owed indent.
            if (string.IsNullOrEmpty(textToAppend))
            {
                return;
            }

            // The indent goes in at the start of output and after every line break.
            if (GenerationEnvironment.Length == 0 || m_endsWithNewline)
            {
                GenerationEnvironment.Append(CurrentIndent);
                m_endsWithNewline = false;
            }

            // Only the platform's Environment.NewLine counts, so on Windows text ending in a lone
            // '\n' leaves the flag false.
            if (textToAppend.EndsWith(Environment.NewLine, StringComparison.CurrentCulture))
            {
                m_endsWithNewline = true;
            }

            // With no indent the text goes in verbatim; the flag has already been updated above.
            if (CurrentIndent.Length == 0)
            {
                GenerationEnvironment.Append(textToAppend);
                return;
            }

            // Example with indent "  " on an empty buffer: Write("a\r\nb\r\n") first appends "  ",
            // then the Replace gives "a\r\n  b\r\n  ".
            textToAppend = textToAppend.Replace(Environment.NewLine, Environment.NewLine + CurrentIndent);
            if (m_endsWithNewline)
            {
                // This drops the indent that Replace put after the trailing newline, leaving "
                // a\r\n  b\r\n"; the next Write adds that indent.
                GenerationEnvironment.Append(textToAppend, 0, textToAppend.Length - CurrentIndent.Length);
            }
            else
            {
                GenerationEnvironment.Append(textToAppend);
            }
        }

        public void WriteLine(string textToAppend)
        {
            Write(textToAppend);
            // AppendLine bypasses Write, so the owed-indent flag has to be set by hand.
            GenerationEnvironment.AppendLine();
            m_endsWithNewline = true;
        }

        public void PushIndent(string indent)
        {
            // Null throws before CurrentIndent or the length list change.
            CurrentIndent += indent ?? throw new ArgumentNullException("indent");
            m_indentLengths.Add(indent.Length);
        }

        public string PopIndent()
        {
            // Popping with nothing pushed returns an empty string and does not throw.
            if (m_indentLengths.Count == 0)
            {
                return string.Empty;
            }

            int length = m_indentLengths[m_indentLengths.Count - 1];
            m_indentLengths.RemoveAt(m_indentLengths.Count - 1);
            // Example: after pushing "  " and then "\t", lengths are [2, 1] and this returns "\t",
            // leaving "  ".
            string popped = CurrentIndent.Substring(CurrentIndent.Length - length);
            CurrentIndent = CurrentIndent.Remove(CurrentIndent.Length - length);
            return popped;
        }

        /// <summary>
        /// Formats values with the template's culture (invariant by default), so numbers keep a
        /// '.' decimal separator whatever the machine's culture.
        /// </summary>
        public class ToStringInstanceHelper
        {
            private IFormatProvider m_formatProvider = CultureInfo.InvariantCulture;

            public IFormatProvider FormatProvider
            {
                get { return m_formatProvider; }
                // A null assignment is ignored, and the previous provider stays.
                set { m_formatProvider = value ?? m_formatProvider; }
            }

            public string ToStringWithCulture(object objectToConvert)
            {
                // Null throws rather than yielding an empty string.
                if (objectToConvert == null)
                {
                    throw new ArgumentNullException("objectToConvert");
                }

                IFormattable formattable = objectToConvert as IFormattable;
                // A null format means the general format under the provider; objects that are not
                // IFormattable fall back to plain ToString, where the provider has no effect.
                return formattable != null ? formattable.ToString(null, m_formatProvider) : objectToConvert.ToString();
            }
        }
    }
}

namespace CartoModule.Linear { public class LinearSequenceBase : TemplateBase { } }

namespace CartoModule.Pilgrim { public class PilgrimSequenceBase : TemplateBase { } }

namespace CartoModule.Pendulum { public class PendulumSequenceBase : TemplateBase { } }

namespace CartoModule.Iso10360 { public class Iso10360SequenceBase : TemplateBase { } }

namespace CartoModule.Xm60 { public class AutomaticSignDetectorBase : TemplateBase { } }

namespace CartoModule.WarningText { public class IncludeWarningTextBase : TemplateBase { } }
