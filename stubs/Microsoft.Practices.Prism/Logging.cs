// Stand-in for Prism 5's Microsoft.Practices.Prism.Logging: the logger interface and a console logger.
using System;
using System.Globalization;

namespace Microsoft.Practices.Prism.Logging
{
    public enum Category
    {
        Debug,
        Exception,
        Info
    }

    public enum Priority
    {
        None,
        High,
        Low
    }

    public interface ILoggerFacade
    {
        void Log(string message, Category category, Priority priority);
    }

    /// <summary>
    /// This logger is internal and always writes to Console.Out, whereas Prism's TextLogger is
    /// public and takes any TextWriter.
    /// </summary>
    internal class TextLogger : ILoggerFacade
    {
        public void Log(string message, Category category, Priority priority)
        {
            Console.Out.WriteLine(string.Format(CultureInfo.InvariantCulture, "{1}: {2}. Priority: {3}. Timestamp:{0:u}.", DateTime.Now, category.ToString().ToUpperInvariant(), message, priority));
        }
    }
}
