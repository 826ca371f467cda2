/*
 * Provides one shared Logger that stamps each message with the time, sends it to the Vallerix
 * trace at Information level and keeps the last line it wrote.
 */
using System;
using Vallerix.Diagnostics;
using System.Reflection;
using System.Diagnostics;

namespace Vallerix.Cmm.Server
{
/// <summary>
/// Summary description for Logger.
/// </summary>
public class Logger
{
	private string buffer;
	private bool logDetails;
	private string loggedMessage;

    private static string source = Assembly.GetExecutingAssembly().GetName().Name;
    private static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
    private static int baseId = 20000;
    /// <summary>
    /// Created when the type is first used; every caller of serverLog shares this instance.
    /// </summary>
    private static Logger _serverLog = new Logger();

    public static Logger serverLog
    {
        get { return _serverLog; }
    }

	public Logger()
	{

	}

    ~Logger()
    {

    }

    public void writeFile(string msg)
	{
		DateTime t = System.DateTime.Now;
		// The "o" specifier gives the ISO 8601 round-trip form of local time, including the UTC
		// offset.
		buffer = string.Format("{0:o} {1}",t,msg);
        Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Information, baseId, buffer);

        loggedMessage = buffer;
	}

	public void setLogDetails(bool ld)
	{
		logDetails = ld;
	}

	public bool getLogDetails()
	{
		return logDetails;
	}

	public string getLoggedMessage()
	{
		return loggedMessage;
	}

	/// <summary>
	/// Replaces every double quote with '#' in the caller's variable through ref.
	/// </summary>
	public void replaceQuotes(ref string msg)
	{
		msg = msg.Replace('"','#');
	}
}
}
