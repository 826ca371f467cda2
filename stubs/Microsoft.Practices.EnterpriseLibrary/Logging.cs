// Stand-in for Enterprise Library 6 logging (Microsoft.Practices.EnterpriseLibrary.Logging): log sources by
// category, each writing to its trace listeners, and the event-log trace listener.
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace Microsoft.Practices.EnterpriseLibrary.Logging
{
    public class LogEntry
    {
        public string Message { get; set; }
        public string Title { get; set; }
        /// <summary>
        /// A single category here; Enterprise Library's LogEntry carries a Categories collection,
        /// and the writer sends the entry to the source of each category.
        /// </summary>
        public string Category { get; set; }
        public int EventId { get; set; }
        public int Priority { get; set; }
        public TraceEventType Severity { get; set; }

        /// <summary>
        /// Gives only the title and message; Enterprise Library's LogEntry returns the full output
        /// of its default text formatter.
        /// </summary>
        public override string ToString()
        {
            return Title + ": " + Message;
        }
    }

    public class LogSource
    {
        private readonly List<TraceListener> m_listeners = new List<TraceListener>();

        internal LogSource(string name, SourceLevels level, bool autoFlush)
        {
            Name = name;
            Level = level;
            AutoFlush = autoFlush;
        }

        internal string Name { get; private set; }
        internal SourceLevels Level { get; private set; }
        internal bool AutoFlush { get; private set; }

        public void AddTraceListener(TraceListener traceListener)
        {
            m_listeners.Add(traceListener);
        }

        /// <summary>Writes the entry to every listener when its severity passes the source's level.</summary>
        internal void Write(LogEntry entry)
        {
            if (((int)Level & (int)entry.Severity) == 0)
                return;
            foreach (var listener in m_listeners)
            {
                listener.TraceData(new TraceEventCache(), Name, entry.Severity, entry.EventId, entry);
                if (AutoFlush)
                    listener.Flush();
            }
        }
    }

    /// <summary>
    /// Holds only the errors-and-warnings source; Enterprise Library's configuration also has the
    /// AllEvents and Unprocessed special sources.
    /// </summary>
    public class SpecialSourcesConfiguration
    {
        internal SpecialSourcesConfiguration()
        {
            LoggingErrorsAndWarnings = new LogSource("Logging Errors & Warnings", SourceLevels.All, true);
        }

        public LogSource LoggingErrorsAndWarnings { get; private set; }
    }

    public class LoggingConfiguration
    {
        internal readonly Dictionary<string, LogSource> Sources = new Dictionary<string, LogSource>();

        public LoggingConfiguration()
        {
            SpecialSources = new SpecialSourcesConfiguration();
        }

        public SpecialSourcesConfiguration SpecialSources { get; private set; }

        public LogSource AddLogSource(string name, SourceLevels level, bool autoFlush)
        {
            var source = new LogSource(name, level, autoFlush);
            Sources[name] = source;
            return source;
        }
    }

    public class LogWriter : IDisposable
    {
        private readonly LoggingConfiguration m_configuration;

        public LogWriter(LoggingConfiguration config)
        {
            m_configuration = config;
        }

        /// <summary>Writes to the entry's category source; a failure or an unknown category goes to the errors and warnings source.</summary>
        public void Write(LogEntry entry)
        {
            LogSource source;
            try
            {
                if (entry.Category != null && m_configuration.Sources.TryGetValue(entry.Category, out source))
                {
                    source.Write(entry);
                    return;
                }
            }
            catch (Exception ex)
            {
                entry = new LogEntry { Message = ex.ToString() + Environment.NewLine + entry.Message, Title = entry.Title, Severity = TraceEventType.Error };
            }
            m_configuration.SpecialSources.LoggingErrorsAndWarnings.Write(entry);
        }

        /// <summary>
        /// Empty in this stub; Enterprise Library's LogWriter disposes its trace listeners.
        /// </summary>
        public void Dispose()
        {
        }
    }

    public static class Logger
    {
        private static LogWriter s_writer;

        public static LogWriter Writer
        {
            get
            {
                if (s_writer == null)
                    throw new InvalidOperationException("The LogWriter has not been set for the Logger static class. Set it invoking the Logger.SetLogWriter method.");
                return s_writer;
            }
        }

        public static void SetLogWriter(LogWriter logWriter, bool throwIfSet = true)
        {
            if (logWriter == null)
                throw new ArgumentNullException("logWriter");
            if (throwIfSet && s_writer != null)
                throw new InvalidOperationException("The LogWriter is already set.");
            s_writer = logWriter;
        }
    }
}

namespace Microsoft.Practices.EnterpriseLibrary.Logging.TraceListeners
{
    /// <summary>Writes log entries to a Windows event log.</summary>
    public class FormattedEventLogTraceListener : TraceListener
    {
        private readonly EventLog m_eventLog;

        public FormattedEventLogTraceListener(EventLog eventLog)
        {
            m_eventLog = eventLog;
        }

        /// <summary>
        /// The entry is written as LogEntry.ToString(), which gives only the title and message,
        /// rather than through the text formatter that Enterprise Library's listener uses.
        /// </summary>
        public override void TraceData(TraceEventCache eventCache, string source, TraceEventType eventType, int id, object data)
        {
            var type = eventType <= TraceEventType.Error ? EventLogEntryType.Error
                     : eventType == TraceEventType.Warning ? EventLogEntryType.Warning
                     : EventLogEntryType.Information;
            m_eventLog.WriteEntry(data == null ? string.Empty : data.ToString(), type, id);
        }

        public override void Write(string message)
        {
            m_eventLog.WriteEntry(message);
        }

        public override void WriteLine(string message)
        {
            m_eventLog.WriteEntry(message);
        }
    }
}
