// Stand-in for Enterprise Library 6 exception handling (Microsoft.Practices.EnterpriseLibrary.ExceptionHandling):
// named policies whose entries run handlers on exceptions of their type, and the logging handler.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using Microsoft.Practices.EnterpriseLibrary.Logging;

namespace Microsoft.Practices.EnterpriseLibrary.ExceptionHandling
{
    public enum PostHandlingAction
    {
        None,
        NotifyRethrow,
        ThrowNewException
    }

    public interface IExceptionHandler
    {
        Exception HandleException(Exception exception, Guid handlingInstanceId);
    }

    public class ExceptionPolicyEntry
    {
        private readonly IExceptionHandler[] m_handlers;

        public ExceptionPolicyEntry(Type exceptionType, PostHandlingAction postHandlingAction, IEnumerable<IExceptionHandler> handlers)
        {
            if (exceptionType == null)
                throw new ArgumentNullException("exceptionType");
            if (handlers == null)
                throw new ArgumentNullException("handlers");
            ExceptionType = exceptionType;
            PostHandlingAction = postHandlingAction;
            m_handlers = handlers.ToArray();
        }

        internal Type ExceptionType { get; private set; }
        internal PostHandlingAction PostHandlingAction { get; private set; }

        /// <summary>Runs the handlers in turn; true when the caller should rethrow.</summary>
        internal bool Handle(Exception exception)
        {
            Guid id = Guid.NewGuid();
            Exception current = exception;
            // A handler that throws lets its exception escape unchanged in this stub, whereas
            // Enterprise Library catches a failing handler and throws an
            // ExceptionHandlingException in its place.
            foreach (var handler in m_handlers)
                current = handler.HandleException(current, id);
            switch (PostHandlingAction)
            {
                case PostHandlingAction.NotifyRethrow:
                    return true;
                case PostHandlingAction.ThrowNewException:
                    throw current;
                default:
                    return false;
            }
        }
    }

    public class ExceptionPolicyDefinition
    {
        private readonly List<ExceptionPolicyEntry> m_entries;

        public ExceptionPolicyDefinition(string policyName, IEnumerable<ExceptionPolicyEntry> entries)
        {
            PolicyName = policyName;
            m_entries = entries.ToList();
        }

        public string PolicyName { get; private set; }

        /// <summary>The entry for the nearest base type of the exception's type, if any.</summary>
        internal ExceptionPolicyEntry EntryFor(Type exceptionType)
        {
            for (var type = exceptionType; type != null; type = type.BaseType)
            {
                var entry = m_entries.FirstOrDefault(e => e.ExceptionType == type);
                if (entry != null)
                    return entry;
            }
            return null;
        }
    }

    public class ExceptionManager
    {
        private readonly List<ExceptionPolicyDefinition> m_policies;

        public ExceptionManager(IEnumerable<ExceptionPolicyDefinition> policies)
        {
            m_policies = policies.ToList();
        }

        public IEnumerable<ExceptionPolicyDefinition> Policies { get { return m_policies; } }

        /// <summary>Handles the exception by the named policy; true when the caller should rethrow.</summary>
        public bool HandleException(Exception exceptionToHandle, string policyName)
        {
            if (exceptionToHandle == null)
                throw new ArgumentNullException("exceptionToHandle");
            var policy = m_policies.FirstOrDefault(p => p.PolicyName == policyName);
            if (policy == null)
                throw new ArgumentException("The policy with name '" + policyName + "' cannot be found.", "policyName");
            var entry = policy.EntryFor(exceptionToHandle.GetType());
            return entry == null || entry.Handle(exceptionToHandle);
        }
    }

    public static class ExceptionPolicy
    {
        private static ExceptionManager s_manager;

        public static void SetExceptionManager(ExceptionManager exceptionManager, bool throwIfSet = true)
        {
            if (exceptionManager == null)
                throw new ArgumentNullException("exceptionManager");
            if (throwIfSet && s_manager != null)
                throw new InvalidOperationException("The exception manager is already set.");
            s_manager = exceptionManager;
        }

        public static bool HandleException(Exception exceptionToHandle, string policyName)
        {
            if (s_manager == null)
                throw new InvalidOperationException("The exception manager has not been set. Set it invoking the ExceptionPolicy.SetExceptionManager method.");
            return s_manager.HandleException(exceptionToHandle, policyName);
        }
    }

    /// <summary>Writes an exception's type, message and stack trace, inner exceptions included.</summary>
    public class TextExceptionFormatter
    {
        private readonly TextWriter m_writer;
        private readonly Exception m_exception;
        private readonly Guid m_handlingInstanceId;

        public TextExceptionFormatter(TextWriter writer, Exception exception, Guid handlingInstanceId)
        {
            m_writer = writer;
            m_exception = exception;
            m_handlingInstanceId = handlingInstanceId;
        }

        /// <summary>
        /// Writes only the handling id, a timestamp, and the type, message and stack trace of each
        /// exception in the inner chain; Enterprise Library's formatter also writes additional
        /// machine and process information and each exception's public properties.
        /// </summary>
        public void Format()
        {
            m_writer.WriteLine("HandlingInstanceID: " + m_handlingInstanceId);
            m_writer.WriteLine("An exception of type '" + m_exception.GetType().FullName + "' occurred and was caught.");
            m_writer.WriteLine(DateTime.Now.ToString("G", CultureInfo.CurrentCulture));
            for (var ex = m_exception; ex != null; ex = ex.InnerException)
            {
                m_writer.WriteLine("Type : " + ex.GetType().AssemblyQualifiedName);
                m_writer.WriteLine("Message : " + ex.Message);
                m_writer.WriteLine("Stack Trace : " + ex.StackTrace);
            }
        }
    }
}

namespace Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.Logging
{
    /// <summary>Logs the exception, formatted by the given formatter type, to a log writer; the exception goes on unchanged.</summary>
    public class LoggingExceptionHandler : IExceptionHandler
    {
        private readonly string m_logCategory;
        private readonly int m_eventId;
        private readonly TraceEventType m_severity;
        private readonly string m_title;
        private readonly int m_priority;
        private readonly Type m_formatterType;
        private readonly LogWriter m_logWriter;

        public LoggingExceptionHandler(string logCategory, int eventId, TraceEventType severity, string title, int priority, Type formatterType, LogWriter writer)
        {
            m_logCategory = logCategory;
            m_eventId = eventId;
            m_severity = severity;
            m_title = title;
            m_priority = priority;
            m_formatterType = formatterType;
            m_logWriter = writer;
        }

        public Exception HandleException(Exception exception, Guid handlingInstanceId)
        {
            var text = new StringWriter(CultureInfo.InvariantCulture);
            var formatter = Activator.CreateInstance(m_formatterType, text, exception, handlingInstanceId);
            m_formatterType.GetMethod("Format").Invoke(formatter, null);
            m_logWriter.Write(new LogEntry
            {
                Message = text.ToString(),
                Title = m_title,
                Category = m_logCategory,
                EventId = m_eventId,
                Priority = m_priority,
                Severity = m_severity
            });
            return exception;
        }
    }
}
