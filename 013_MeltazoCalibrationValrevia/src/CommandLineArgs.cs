/*
 * Parses the program's argument list once, at construction, into a map from recognised option keys
 * to values. Typed properties then read that map, falling back to an empty string, false or
 * Guid.Empty when an option is absent or its value does not parse. Options take the form "-key
 * value", while -admin is instead checked by its presence in the raw list. The parameterless
 * constructor yields an empty list, so every property returns its default.
 */
using System;
using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia
{
    public class CommandLineArgs
    {
        public const string DatabaseSelection = "Database";
        /// <summary>
        /// Compared against the -mode value after it is trimmed and lower-cased.
        /// </summary>
        public const string HaresnapeKeyword = "haresnape";
        public const string LoggingKeyword = "Log";
        private const string AdminMode = "-admin";
        private const string ChannelNameKey = "-channel";
        private const string DatabaseRepositoryKey = "-database";
        private const string LoggingEnabledKey = "-log";
        private const string ModeKey = "-mode";
        private const string PluginIdKey = "-plugin";
        private const string TestIdKey = "-openfromdb";

        /// <summary>
        /// Keys are stored as the argument text appeared; values are trimmed, and an option given
        /// without a value maps to an empty string.
        /// </summary>
        private readonly Dictionary<string, string> m_argumentValues;

        public CommandLineArgs() :base()
        {
            m_argumentValues = new Dictionary<string, string>();
            Args = new List<string>();
        }

        public CommandLineArgs(IEnumerable<string> args)
        {
            m_argumentValues = new Dictionary<string, string>();
            Args = new List<string>(args);
            ParseArguments();
        }

        public IList<string> Args { get; set; }

        public bool IsLoggingEnabled
        {
            get
            {
                if (m_argumentValues.ContainsKey(LoggingEnabledKey))
                {
                    bool outValue;
                    // bool.TryParse accepts only true or false, in any case; for example, "-log 1"
                    // or a bare "-log" gives false.
                    if (bool.TryParse(m_argumentValues[LoggingEnabledKey], out outValue))
                    {
                        return outValue;
                    }
                }

                return false;
            }
        }

        public bool IsModeHaresnape
        {
            // Example: "-mode HareSnape " matches after trimming and lower-casing.
            get { return m_argumentValues.ContainsKey(ModeKey) && m_argumentValues[ModeKey].Trim().ToLower().Equals(HaresnapeKeyword); }
        }

        public bool IsAdminMode
        {
            // An exact, case-sensitive match on the raw list, so "-Admin" does not count.
            get { return Args.Contains(AdminMode); }
        }

        public string SelectedChannelName
        {
            get
            {
                if (m_argumentValues.ContainsKey(ChannelNameKey))
                {
                    return m_argumentValues[ChannelNameKey];
                }

                return string.Empty;
            }
        }

        public string SelectedDatabaseRepository
        {
            get
            {
                if (m_argumentValues.ContainsKey(DatabaseRepositoryKey))
                {
                    return m_argumentValues[DatabaseRepositoryKey];
                }

                return string.Empty;
            }
        }

        public Guid SelectedPluginGuid
        {
            get
            {
                Guid outValue;
                // Guid.Empty stands for an option that is absent or whose value is not a valid
                // Guid.
                if (m_argumentValues.ContainsKey(PluginIdKey) && Guid.TryParse(m_argumentValues[PluginIdKey], out outValue))
                {
                    return outValue;
                }

                return Guid.Empty;
            }
        }

        public Guid SelectedTestGuid
        {
            get
            {
                Guid outValue;
                if (m_argumentValues.ContainsKey(TestIdKey) && Guid.TryParse(m_argumentValues[TestIdKey], out outValue))
                {
                    return outValue;
                }

                return Guid.Empty;
            }
        }

        private string GetNextArg(int index)
        {
            // Returns null when index is the last position, so a trailing option gets no value.
            if (index < Args.Count - 1)
            {
                return Args[index + 1];
            }

            return null;
        }

        private bool IsToken(string arg)
        {
            // Only -log, -mode, -plugin, -database and -openfromdb count as options here, and the
            // argument is trimmed and lower-cased before the test.
            string sWorkVar = arg.Trim().ToLower();
            if (sWorkVar.Equals(LoggingEnabledKey) || sWorkVar.Equals(ModeKey) || sWorkVar.Equals(PluginIdKey) || sWorkVar.Equals(DatabaseRepositoryKey) || sWorkVar.Equals(TestIdKey))
            {
                return true;
            }
            
            return false;
        }

        private void ParseArguments()
        {
            for (int i = 0; i < Args.Count; i++)
            {
                string arg = Args[i];
                if (IsToken(arg))
                {
                    // A repeated option keeps a single entry, and a later value overwrites an
                    // earlier one.
                    if (!m_argumentValues.ContainsKey(arg))
                    {
                        m_argumentValues.Add(arg, "");
                    }

                    string nextArg = GetNextArg(i);
                    // Example: ["-log", "-mode", "haresnape"] gives -log mapped to "" and -mode
                    // mapped to "haresnape", because a following option is never taken as a value.
                    if (nextArg != null && !IsToken(nextArg))
                    {
                        m_argumentValues[arg] = nextArg.Trim();
                        // Skips the consumed value so it is not examined again as an argument.
                        ++i;
                    }
                }
            }
        }
    }
}
