/*
 * Builds a date and time prefix once, when CONSTANTS is first initialized, not on each use.
 */
using System;
namespace Vallerix.Cmm.Server.Calibration
{
    public class CONSTANTS
    {
        public CONSTANTS()
        {
        }
        public static string DATE_PREFIX = String.Format("{0:yyyy-MM-dd_HH-mm-ss-tt}-", System.DateTime.Now); 
    }
}
