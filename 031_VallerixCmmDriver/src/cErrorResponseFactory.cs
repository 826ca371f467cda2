/*
 * Turns an ERROR_RESPONSE_NUMBERS value into a display text and a severity through two static
 * lookup tables keyed by the value's integer form. Each table is built on the first call of its
 * own method and reused afterwards. When a number has no entry, the methods fall back to Unknown
 * error for the text and ERS_0_INFO for the severity. The tables cover the same numbers except
 * 8000 to 8004 and 8100, which have texts but no severities and so report ERS_0_INFO. Controller
 * uses both methods to fill the ErrorResponse of its array methods.
 */
using System.Collections.Generic;

namespace Vallerix.Cmm.Driver
{
    /// <summary>
    /// Has only static members and state, so callers never need an instance.
    /// </summary>
    internal class cErrorResponseFactory
    {
        #region Private Int-to-String Converter

        /// <summary>
        /// Text table, null until GetErrorTextFromNumber first runs; its keys come in blocks 0 to
        /// 8, 500 to 515, 1000 to 1013, 1500 to 1507, 2000 to 2002, 2500 to 2506, 8000 to 8004, and
        /// 8100.
        /// </summary>
        static Dictionary<int, string> ern;

        #endregion

        #region Public Int-to-String Converter

        public static string
            GetErrorTextFromNumber(
            ERROR_RESPONSE_NUMBERS number)
        {
            // The lookup uses the integer value, so any value cast to ERROR_RESPONSE_NUMBERS,
            // named member or not, can be looked up.
            int num
                =
                (int)number;

            // Filled once, on first use; Dictionary.Add throws on a repeated key, so each number
            // may appear only once in the list below.
            if (ern == null)
            {
                ern
                    =
                    new Dictionary<int, string>();

                ern.Add(0, "Buffer full");
                ern.Add(1, "Illegal tag");
                ern.Add(2, "No space at pos. 6");
                ern.Add(3, "Reserved");
                ern.Add(4, "Reserved");
                ern.Add(5, "Reserved");
                ern.Add(6, "Transaction aborted (Use ClearAllErrors To Continue)");
                ern.Add(7, "Illegal character");
                ern.Add(8, "Protocol error");
                ern.Add(500, "Emergency stop");
                ern.Add(501, "Unsupported command");
                ern.Add(502, "Incorrect arguments");
                ern.Add(503, "Controller communications failure");
                ern.Add(504, "Argument out of range");
                ern.Add(505, "Argument not recognized");
                ern.Add(506, "Argument not supported");
                ern.Add(507, "Illegal command");
                ern.Add(508, "Bad context");
                ern.Add(509, "Bad argument");
                ern.Add(510, "Bad property");
                ern.Add(511, "Error processing method");
                ern.Add(512, "No daemons are active");
                ern.Add(513, "Daemon does not exist");
                ern.Add(514, "Use ClearAllErrors to continue");
                ern.Add(515, "Daemon already exists");
                ern.Add(1000, "Machine in error state");
                ern.Add(1001, "Illegal touch");
                ern.Add(1002, "Axis does not exist");
                ern.Add(1003, "No touch");
                ern.Add(1004, "Number of angles not supported on current device");
                ern.Add(1005, "Error during home");
                ern.Add(1006, "Surface not found");
                ern.Add(1007, "Theta out of range");
                ern.Add(1008, "Target position out of machine volume");
                ern.Add(1009, "Air pressure out of range");
                ern.Add(1010, "Vector has no norm");
                ern.Add(1011, "Unable to move");
                ern.Add(1012, "Bad lock combinations");
                ern.Add(1013, "Coordinate system not found");
                ern.Add(1500, "Failed to re-seat head");
                ern.Add(1501, "Probe not armed");
                ern.Add(1502, "Tool not found");
                ern.Add(1503, "Tool not defined");
                ern.Add(1504, "Collection not found");
                ern.Add(1505, "Tool not alignable");
                ern.Add(1506, "Tool property not applicable");
                ern.Add(1507, "Tool not alignable to given orientation");
                ern.Add(2000, "Tool not calibrated");
                ern.Add(2001, "Head error excessive force");
                ern.Add(2002, "Type of probe does not allow this operation");
                ern.Add(2500, "Machine limit encountered [Move Out Of Limits]");
                ern.Add(2501, "Axis not active");
                ern.Add(2502, "Axis position error");
                ern.Add(2503, "Scale read head failure");
                ern.Add(2504, "Collision");
                ern.Add(2505, "Specified angle out of range");
                ern.Add(2506, "Part not aligned");
                ern.Add(8000, "Generic Error");
                ern.Add(8001, "Driver error");
                ern.Add(8002, "Config file error");
                ern.Add(8003, "Bad condition");
                ern.Add(8004, "Config error");
                ern.Add(8100, "Method not implemented");
            }

            // Example: the value 503 finds Controller communications failure, while 9 or 600 are
            // not keys and fall through to Unknown error.
            if (ern.ContainsKey(num))
            {
                return ern[num];
            }
            
            return "Unknown error";
        }
        #endregion

        #region Private Int-to-Severity Converter

        /// <summary>
        /// Severity table, null until GetErrorSeverityFromNumber first runs; it stores plain ints,
        /// only 0, 1, 2, 3 and 9, which are cast to ERROR_RESPONSE_SEVERITY on the way out.
        /// </summary>
        static Dictionary<int, int> ers;

        #endregion

        #region Public Int-to-Severity Converter

        public static ERROR_RESPONSE_SEVERITY
            GetErrorSeverityFromNumber(
            ERROR_RESPONSE_NUMBERS number)
        {
            int num
                =
                (int)number;

            // Built separately from the text table, so calling one method never fills the other's
            // table.
            if (ers == null)
            {
                ers
                    =
                    new Dictionary<int, int>();

                ers.Add(0, 0);
                ers.Add(1, 2);
                ers.Add(2, 2);
                ers.Add(3, 2);
                ers.Add(4, 2);
                ers.Add(5, 2);
                ers.Add(6, 2);
                ers.Add(7, 3);
                ers.Add(8, 3);
                ers.Add(500, 3);
                ers.Add(501, 3);
                ers.Add(502, 3);
                ers.Add(503, 9);
                ers.Add(504, 1);
                ers.Add(505, 3);
                ers.Add(506, 3);
                ers.Add(507, 3);
                ers.Add(508, 3);
                ers.Add(509, 3);
                ers.Add(510, 3);
                ers.Add(511, 3);
                ers.Add(512, 1);
                ers.Add(513, 2);
                ers.Add(514, 2);
                ers.Add(515, 2);
                ers.Add(1000, 3);
                ers.Add(1001, 2);
                ers.Add(1002, 9);
                ers.Add(1003, 2);
                ers.Add(1004, 9);
                ers.Add(1005, 3);
                ers.Add(1006, 2);
                ers.Add(1007, 3);
                ers.Add(1008, 3);
                ers.Add(1009, 3);
                ers.Add(1010, 2);
                ers.Add(1011, 2);
                ers.Add(1012, 2);
                ers.Add(1013, 3);
                ers.Add(1500, 3);
                ers.Add(1501, 3);
                ers.Add(1502, 3);
                ers.Add(1503, 3);
                ers.Add(1504, 3);
                ers.Add(1505, 2);
                ers.Add(1506, 1);
                ers.Add(1507, 3);
                ers.Add(2000, 3);
                ers.Add(2001, 2);
                ers.Add(2002, 3);
                ers.Add(2500, 3);
                ers.Add(2501, 3);
                ers.Add(2502, 3);
                ers.Add(2503, 9);
                ers.Add(2504, 3);
                ers.Add(2505, 2);
                ers.Add(2506, 2);
            }

            // Example: 503 maps to 9 and 1009 to 3, each returned as that ERROR_RESPONSE_SEVERITY
            // value; 8100 has no key and falls through.
            if (ers.ContainsKey(num))
            {
                return
                    (ERROR_RESPONSE_SEVERITY)ers[num];
            }
            
            // Default for any number outside the table, including 8000 to 8004 and 8100.
            return ERROR_RESPONSE_SEVERITY.ERS_0_INFO;
        }

        #endregion
    }
}
