/*
 * Holds one row of statistics as nine settable strings. Every value, numeric or not, arrives
 * already formatted, and the class does no computation or checking of its own.
 */
using System;

namespace Meltazo.Calibration.Valrevia.Meltazo.ViewModels
{
    public class BidirStatisticData
    {
        #region Fields (9)

        public string Index { get; set; }

        public string Target { get; set; }

        public string MaxFw { get; set; }

        public string MinFw { get; set; }

        public string FwRep { get; set; }

        public string MaxBw { get; set; }

        public string MinBw { get; set; }

        public string BwRep { get; set; }

        public string BidirRep { get; set; }

        #endregion Fields
    }
}
