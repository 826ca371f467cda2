using System;
using System.Diagnostics;
using System.Reflection;
using System.Collections.Generic;

namespace Vallerix.Diagnostics
{
  /// <summary>
  /// Provides methods for instrument a build.
  /// </summary>
  public sealed class Trace
  {
    #region Constants
    /// <summary>
    /// Default Source
    /// </summary>
    /// <remarks>
    /// Sources with Level = 0 use the Level of the Default Source.
    /// </remarks>
    const string SOURCES_DEFAULT = "Sources_Default_Level";

    /// <summary>
    /// Filter Source
    /// </summary>
    /// <remarks>
    /// Sources Level Set to the Level of the parent. Except for Default and Filter Sources.
    /// </remarks>
    const string SOURCES_FILTER = "Sources_Filter_Level";

    /// <summary>
    /// Unknown Source
    /// </summary>
    const string SOURCES_UNKNOWN = "Unknown";

    #endregion

    #region Static Properties

    /// <summary>
    /// Application name.
    /// </summary>
    /// <remarks>Typically the name of the currently running application.</remarks>
    public static string source = Assembly.GetExecutingAssembly().GetName().FullName;

    /// <summary>
    /// Application version.
    /// </summary>
    public static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();

    /// <summary>
    /// Application/process/thread id base value for trace.
    /// </summary>
    public static int baseId = 0;

    #endregion

    #region Private members

    /// <summary>
    /// Holds every source created so far, keyed by the requested name or by a parent name reached
    /// while walking up. Entries are only ever added. The TraceData, TraceEvent and TraceTransfer
    /// methods use it only under olock.
    /// </summary>
    private static Dictionary<string, TraceSource> traceSources = new Dictionary<string, TraceSource>();
    private static bool initDone;
    private static object olock = new object();

    #endregion

    #region Public Methods

    /// <summary>
    /// Writes an event to the each TraceListener in the dafault sources TraceListeners collection using the specified event type identifier.
    /// </summary>
    /// <param name="source">Source to be traced</param>
    /// <param name="version">Source version</param>
    /// <param name="eventType">One of the TraceEventType values.</param>
    /// <param name="id">A numeric event identifier.</param>
    /// <param name="data">The trace data to emit.</param>
    public static void TraceData(string source, string version, TraceEventType eventType, int id, object data)
    {
      // Passing Guid.Empty means the event is written with ActivityId cleared, not with the
      // caller's current activity id.
      TraceData(source, version, eventType, id, Guid.Empty, data);
    }

    /// <summary>
    /// Writes an event to the each TraceListener in the dafault sources TraceListeners collection using the specified event type identifier, event identifier, trace data and activity correlation identifier.
    /// </summary>
    /// <param name="source">Source to be traced</param>
    /// <param name="version">Source version</param>
    /// <param name="eventType">One of the TraceEventType values.</param>
    /// <param name="id">A numeric event identifier.</param>
    /// <param name="uid">Activity correlation unique identifier</param>
    /// <param name="data">The trace data to emit.</param>
    public static void TraceData(string source, string version, TraceEventType eventType, int id, Guid uid, object data)
    {
      // Guards lookup and creation of sources. Listeners run while the lock is held, so every
      // event sent through this class, network sends included, is written one at a time.
      lock (olock)
      {
        TraceSource ts = null;

        //read trace attributes
        if (ShouldTrace(eventType, ref source, version, ref ts))
        {
          //is uid is set then it is stored in CorrelationManager
          Guid uid_old = ResolveActivityCorrelationStart(uid);

          ts.TraceData(eventType, id, data);

          //restore uid if it is the case
          ResolveActivityCorrelationStop(uid_old);
        }
      }
    }

    /// <summary>
    /// Writes an event to the each TraceListener in the dafault sources TraceListeners collection using the specified event type identifier and event identifier.
    /// </summary>
    /// <param name="source">Source to be traced</param>
    /// <param name="version">Source version</param>
    /// <param name="eventType">One of the TraceEventType values.</param>
    /// <param name="id">A numeric event identifier.</param>
    /// <param name="data">An array containing the trace data to emit.</param>
    public static void TraceData(string source, string version, TraceEventType eventType, int id, params object[] data)
    {
      TraceData(source, version, eventType, id, Guid.Empty, data);
    }

    /// <summary>
    /// Writes an event to the each TraceListener in the dafault sources TraceListeners collection using the specified event type identifier, event identifier, array containing the trace data to emit and activity correlation identifier
    /// </summary>
    /// <param name="source">Source to be traced</param>
    /// <param name="version">Source version</param>
    /// <param name="eventType">One of the TraceEventType values.</param>
    /// <param name="id">A numeric event identifier.</param>
    /// <param name="uid">Activity correlation unique identifier</param>
    /// <param name="data">An array containing the trace data to emit.</param>
    public static void TraceData(string source, string version, TraceEventType eventType, int id, Guid uid, params object[] data)
    {
      lock (olock)
      {
        TraceSource ts = null;

        //read trace attributes
        if (ShouldTrace(eventType, ref source, version, ref ts))
        {
          //is uid is set then it is stored in CorrelationManager
          Guid uid_old = ResolveActivityCorrelationStart(uid);

          ts.TraceData(eventType, id, data);

          //restore uid if it is the case
          ResolveActivityCorrelationStop(uid_old);
        }
      }
    }

    /// <summary>
    /// Writes an event to the each TraceListener in the dafault sources TraceListeners collection using the specified event type identifier, event identifier.
    /// </summary>
    /// <param name="source">Source to be traced</param>
    /// <param name="version">Source version</param>
    /// <param name="eventType">One of the TraceEventType values.</param>
    /// <param name="id">A numeric event identifier.</param>
    public static void TraceEvent(string source, string version, TraceEventType eventType, int id)
    {
      TraceEvent(source, version, eventType, id, Guid.Empty);
    }

    /// <summary>
    /// Writes an event to the each TraceListener in the dafault sources TraceListeners collection using the specified event type identifier, event identifier and activity correlation identifier.
    /// </summary>
    /// <param name="source">Source to be traced</param>
    /// <param name="version">Source version</param>
    /// <param name="eventType">One of the TraceEventType values.</param>
    /// <param name="id">A numeric event identifier.</param>
    /// <param name="uid">Activity correlation unique identifier</param>
    public static void TraceEvent(string source, string version, TraceEventType eventType, int id, Guid uid)
    {
      lock (olock)
      {
        TraceSource ts = null;

        //read trace attributes
        if (ShouldTrace(eventType, ref source, version, ref ts))
        {
          //is uid is set then it is stored in CorrelationManager
          Guid uid_old = ResolveActivityCorrelationStart(uid);

          ts.TraceEvent(eventType, id);

          //restore uid if it is the case
          ResolveActivityCorrelationStop(uid_old);
        }
      }
    }

    /// <summary>
    /// Writes an event to the each TraceListener in the dafault sources TraceListeners collection using the specified event type identifier, event identifier and message.
    /// </summary>
    /// <param name="source">Source to be traced</param>
    /// <param name="version">Source version</param>
    /// <param name="eventType">One of the TraceEventType values.</param>
    /// <param name="id">A numeric event identifier.</param>
    /// <param name="message">The message to write.</param>
    public static void TraceEvent(string source, string version, TraceEventType eventType, int id, string message)
    {
      TraceEvent(source, version, eventType, id, Guid.Empty, message);
    }

    /// <summary>
    /// Writes an event to the each TraceListener in the dafault sources TraceListeners collection using the specified event type identifier, event identifier, message and activity correlation identifier.
    /// </summary>
    /// <param name="source">Source to be traced</param>
    /// <param name="version">Source version</param>
    /// <param name="eventType">One of the TraceEventType values.</param>
    /// <param name="id">A numeric event identifier.</param>
    /// <param name="uid">Activity correlation unique identifier</param>
    /// <param name="message">The message to write.</param>
    public static void TraceEvent(string source, string version, TraceEventType eventType, int id, Guid uid, string message)
    {
      lock (olock)
      {
        TraceSource ts = null;

        //read trace attributes
        if (ShouldTrace(eventType, ref source, version, ref ts))
        {
          //is uid is set then it is stored in CorrelationManager
          Guid uid_old = ResolveActivityCorrelationStart(uid);

          ts.TraceEvent(eventType, id, message);

          //restore uid if it is the case
          ResolveActivityCorrelationStop(uid_old);
        }
      }
    }


    /// <summary>
    /// Writes an event to the each TraceListener in the dafault sources TraceListeners collection using the specified event type identifier, event identifier and an array of objects to formate.
    /// </summary>
    /// <param name="source">Source to be traced</param>
    /// <param name="version">Source version</param>
    /// <param name="eventType">One of the TraceEventType values.</param>
    /// <param name="id">A numeric event identifier.</param>
    /// <param name="format">A format string that contains zero or more format items, which correspond to objects in the args array.</param>
    /// <param name="args">An object array containing zero or more objects to format.</param>
    public static void TraceEvent(string source, string version, TraceEventType eventType, int id, string format, params object[] args)
    {
      TraceEvent(source, version, eventType, id, Guid.Empty, format, args);
    }

    /// <summary>
    /// Writes an event to the each TraceListener in the dafault sources TraceListeners collection using the specified event type identifier, event identifier, an array of objects to formate and activity correlation identifier.
    /// </summary>
    /// <param name="source">Source to be traced</param>
    /// <param name="version">Source version</param>
    /// <param name="eventType">One of the TraceEventType values.</param>
    /// <param name="id">A numeric event identifier.</param>
    /// <param name="uid">Activity correlation unique identifier</param>
    /// <param name="format">A format string that contains zero or more format items, which correspond to objects in the args array.</param>
    /// <param name="args">An object array containing zero or more objects to format.</param>
    public static void TraceEvent(string source, string version, TraceEventType eventType, int id, Guid uid, string format, params object[] args)
    {
      lock (olock)
      {
        TraceSource ts = null;

        //read trace attributes
        if (ShouldTrace(eventType, ref source, version, ref ts))
        {
          //is uid is set then it is stored in CorrelationManager
          Guid uid_old = ResolveActivityCorrelationStart(uid);

          ts.TraceEvent(eventType, id, format, args);

          //restore uid if it is the case
          ResolveActivityCorrelationStop(uid_old);
        }
      }
    }

    /// <summary>
    /// Writes a correlation event to the each TraceListener in the dafault sources TraceListeners collection when the file trace is enabled.
    /// </summary>
    /// <param name="source">Source to be traced</param>
    /// <param name="version">Source version</param>
    /// <param name="id">A numeric event identifier.</param>
    /// <param name="message">A message to log.</param>
    /// <param name="relatedActivityId">A System.Guid object identifying a related activity.</param>
    public static void TraceTransfer(string source, string version, int id, string message, Guid relatedActivityId)
    {
      lock (olock)
      {
        TraceSource ts = null;

        //read trace attributes
        if (ShouldTrace(TraceEventType.Transfer, ref source, version, ref ts))
        {
          // There is no ActivityId swap here. The transfer is recorded from whatever activity id
          // the calling thread currently has to relatedActivityId.
          ts.TraceTransfer(id, message, relatedActivityId);
        }
      }
    }

    #endregion

    #region Private methods

    /// <summary>
    /// Creates the Sources_Default_Level source once. The TraceSource constructor reads its level
    /// from application configuration; with no configured level it is Off, and new sources then
    /// keep their own configured level.
    /// </summary>
    static void Init()
    {
      if (!traceSources.ContainsKey(SOURCES_DEFAULT))
      {
        TraceSource glbTS = new TraceSource(SOURCES_DEFAULT);

        traceSources.Add(SOURCES_DEFAULT, glbTS);

        //Mark it since from now on the TraceListeners Collections would be filled
        initDone = true;

        // Only listeners already in Trace.Listeners at this moment are copied. Listeners added
        // later never reach this source.
        foreach (TraceListener listener in System.Diagnostics.Trace.Listeners)
        {
          glbTS.Listeners.Add(listener);
        }
      }
    }

    /// Update source to the resolved name
    public static bool ShouldTrace(TraceEventType eventType, ref string source, string version, ref TraceSource ts)
    {
      ts = ResolveTraceSource(source, version);

      source = ts.Name;

      return ts.Switch.ShouldTrace(eventType);
    }

    /// <summary>
    /// Walks up the dotted name until it finds a source whose level is not Off. Example:
    /// "App.Net.Udp" tries "App.Net.Udp", then "App.Net", then "App". Every name tried is created
    /// and registered along the way. If all are Off, the last one ("App") is returned and its
    /// switch rejects the event.
    /// </summary>
    private static TraceSource ResolveTraceSource(string source, string version)
    {
      if (!initDone)
      {
        Init();
      }

      string name = source;

      TraceSource ts;
      do
      {
        ts = GetTraceSourceFromName(name, version);

        // Off doubles as "inherit from parent", so a source configured Off still passes its events
        // up to a parent that is on.
        if (ts.Switch.Level != SourceLevels.Off)
          return ts;
      }
      while (GetHigherLevelName(ref name, "."));

      return ts;
    }

    private static bool GetHigherLevelName(ref string name, string delimiter)
    {
      if (string.IsNullOrEmpty(name))
        return false;

      // Only a delimiter after the first character counts: "A.B" becomes "A", while "A" and ".A"
      // end the walk. A null or empty name is tried once, as "Unknown".
      int low_level_index = name.LastIndexOf(delimiter);

      if (low_level_index > 0)
      {
        name = name.Remove(low_level_index);
        return true;
      }

      return false;
    }

    //source is the name of the component (like <ServerAssembly>) req or opt and version
    private static TraceSource GetTraceSourceFromName(string source, string version)
    {
      // version only appears in the initialization message below.
      if (source == null)
        source = SOURCES_UNKNOWN;

      if (version == null)
        version = SOURCES_UNKNOWN;

      TraceSource tsFound;

      //if source is registered in the collection then returns it
      if (traceSources.ContainsKey(source))
      {
        tsFound = traceSources[source];
      }

      //else it is registered for the first time
      else
      {
        //Create a new trace source based on long name. Name will be changed after with the resolved name
        tsFound = new TraceSource(source);

        //Adding System.Diagnostic.Trace Listeners.
        foreach (TraceListener listener in System.Diagnostics.Trace.Listeners)
        {
          tsFound.Listeners.Add(listener);
        }

        //for a source not found, its initial level is the level of the global source else Unkown source
        if (source != SOURCES_UNKNOWN)
        {
          //update its initial level taking just the default level (not the real one)
          SourceLevels level = traceSources[SOURCES_DEFAULT].Switch.Level;

          if (level != SourceLevels.Off)
            tsFound.Switch.Level = level;
        }

        ////add source to the collection
        traceSources.Add(source, tsFound);

        // informs the new source has been found
        tsFound.TraceEvent(TraceEventType.Verbose, baseId + 1, "Source initialization: " + source + " version: " + version);
      }
      return tsFound;
    }


    /// <summary>
    /// Gets the collection of trace sources (namespaces).
    /// </summary>
    public static Dictionary<string, TraceSource>.ValueCollection Sources
    {
      // This is a live view of the dictionary, not a snapshot. It grows as new names are traced
      // and is read without olock.
      get { return traceSources.Values; }
    }

    /// <summary>
    /// Returns the previous ActivityId for ResolveActivityCorrelationStop. Any differing uid is
    /// applied, Guid.Empty included, so events traced without a uid carry an empty activity id.
    /// </summary>
    private static Guid ResolveActivityCorrelationStart(Guid uid)
    {
      Guid old = System.Diagnostics.Trace.CorrelationManager.ActivityId;
      //in case processId != empty and != from the  actual one):
      if (old != uid)
      {
        //set UID given for component
        System.Diagnostics.Trace.CorrelationManager.ActivityId = uid;
      }
      return old;
    }

    /// <summary>
    /// Puts back the id saved by ResolveActivityCorrelationStart.
    /// </summary>
    private static void ResolveActivityCorrelationStop(Guid uid_old)
    {
      Guid tmp = System.Diagnostics.Trace.CorrelationManager.ActivityId;
      //restore after logging
      if (uid_old != tmp)
      {
        System.Diagnostics.Trace.CorrelationManager.ActivityId = uid_old;
      }
    }

    #endregion
  }
}
