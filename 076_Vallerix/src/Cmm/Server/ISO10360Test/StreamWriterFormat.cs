/*
 * Writes text to a file, replacing any existing content. Formatted writes use the provider given
 * at construction instead of the current culture.
 */
using System;
using System.IO;

namespace Vallerix.Cmm.Server.ISO10360Test
{
    public class StreamWriterFormat : StreamWriter
    {
        private readonly IFormatProvider formatProvider;

        public StreamWriterFormat(string path, IFormatProvider formatProvider)
            : base(path, false)
        {
            this.formatProvider = formatProvider;
        }

        /// <summary>
        /// TextWriter's formatted Write overloads read this property, so overriding it changes how
        /// numbers are rendered.
        /// </summary>
        public override IFormatProvider FormatProvider
        {
            get { return formatProvider; }
        }
    }
}
