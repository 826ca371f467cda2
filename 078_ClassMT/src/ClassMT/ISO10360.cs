/*
 * Plain data classes that describe ISO 10360 tests for the code that writes their DMIS program,
 * with no logic of their own. The abstract ISO10360 holds what all tests share: the tool, a
 * program message, the thermal coefficient and a MeasurementParameters that groups probing
 * distances and speeds. Each subclass adds the data of one test. Object and list properties start
 * initialised, so a new instance has empty lists and non-null parameter groups. Numbers, flags and
 * structs start at zero or false.
 */
using System.Collections.Generic;

namespace ClassMT
{
    /// <summary>A direction (unit vector components).</summary>
    public struct Direction3D
    {
        /// <summary>
        /// A default Direction3D has all three components zero, and nothing here scales the
        /// components to unit length.
        /// </summary>
        public double I, J, K;
    }

    /// <summary>A point in machine coordinates.</summary>
    public struct Point3D
    {
        /// <summary>
        /// Being a struct, a Point3D taken from RefPlnPnts is a copy, so a stored point is changed
        /// by assigning a whole new value to its list element.
        /// </summary>
        public double X, Y, Z;
    }

    /// <summary>Probing distances of the measuring program.</summary>
    public class MeasurementDists
    {
        public double Approach { get; set; }
        public double Retract { get; set; }
        public double Search { get; set; }
        public double Fly { get; set; }
    }

    /// <summary>Speeds and accelerations of the measuring program.</summary>
    public class MeasurementSpeeds
    {
        public double MeaSpeed { get; set; }
        public double MoveSpeed { get; set; }
        public double ScanSpeed { get; set; }
        public double MeaAcc { get; set; }
        public double MovAcc { get; set; }
        public double ScanAcc { get; set; }
    }

    public class MeasurementParameters
    {
        /// <summary>
        /// Both groups exist from construction, so callers can set values such as Dists.Approach
        /// directly; the setters still accept a replacement object or null.
        /// </summary>
        public MeasurementDists Dists { get; set; } = new MeasurementDists();
        public MeasurementSpeeds Speeds { get; set; } = new MeasurementSpeeds();
    }

    /// <summary>Orientation of the gauge: its axis and the safe side direction.</summary>
    public class GaugeOrientation
    {
        /// <summary>
        /// Direction3D is a struct, so PrimaryDir.I cannot be assigned through the property; the
        /// whole direction is set at once.
        /// </summary>
        public Direction3D PrimaryDir { get; set; }
        public Direction3D SecondaryDir { get; set; }
    }

    /// <summary>An ISO 10360 test whose DMIS program ClassDMISMgr writes.</summary>
    public abstract class ISO10360
    {
        public string ToolName { get; set; }
        public string ProgramMessage { get; set; }
        public double TermalExpCoeff { get; set; }
        /// <summary>
        /// Starts as a new parameter set whose distances, speeds and accelerations are all 0 until
        /// they are filled in.
        /// </summary>
        public MeasurementParameters MeasurementParameters { get; set; } = new MeasurementParameters();
    }

    /// <summary>ISO 10360-2 length measuring test, with its reference plane measurements.</summary>
    public class ISO10360_2 : ISO10360
    {
        /// <summary>
        /// Both length lists start empty, so a test with no lengths is an empty list and not null.
        /// </summary>
        public List<double> UniDirLengths { get; set; } = new List<double>();
        public List<double> BiDirLengths { get; set; } = new List<double>();
        /// <summary>
        /// Defaults to 0 repetitions until it is set.
        /// </summary>
        public int NRepetitions { get; set; }
        public GaugeOrientation Orientation { get; set; } = new GaugeOrientation();
        public double SafeDistance { get; set; }
        public bool SideStepGauge { get; set; }
        public bool SideTakeAllFirst { get; set; }
        public double SideOffset { get; set; }
        public bool UseTwoRefPlanes { get; set; }
        public Direction3D RefPrimAxis { get; set; }
        public Direction3D RefSecondAxis { get; set; }
        public int NPointsRef { get; set; }
        /// <summary>
        /// Starts empty and is not checked against NPointsRef here.
        /// </summary>
        public List<Point3D> RefPlnPnts { get; set; } = new List<Point3D>();
        public string ToolNamePln1 { get; set; }
        public string ToolNamePln2 { get; set; }
        public string ManualRefMessage { get; set; }
        public string AutoRefMessage { get; set; }
    }

    /// <summary>ISO 10360-2 probing error test on a reference sphere.</summary>
    public class ISO10360_2Probe : ISO10360
    {
        public int NPoints { get; set; }
        public double SphDiam { get; set; }
        public Direction3D ToolDir { get; set; }
        public Direction3D StemDir { get; set; }
        public double SphBounding { get; set; }
        public double StemAvoidZone { get; set; }
    }

    /// <summary>ISO 10360-4 scanning test on a reference sphere.</summary>
    public class ISO10360_4 : ISO10360
    {
        public double SphDiam { get; set; }
        public Direction3D ToolDir { get; set; }
        public Direction3D StemDir { get; set; }
        public double SphBounding { get; set; }
        public double StemAvoidZone { get; set; }
        public bool UseHD { get; set; }
        public double ScanStepHD { get; set; }
        public double ScanStepLD { get; set; }
        public double SafeDistance { get; set; }
    }

    /// <summary>ISO 10360-5 multi-stylus probing test on a reference sphere.</summary>
    public class ISO10360_5 : ISO10360
    {
        public int NPoints { get; set; }
        public double SphDiam { get; set; }
        public Direction3D ToolDir { get; set; }
        public Direction3D StemDir { get; set; }
        public double SphBounding { get; set; }
        public double StemAvoidZone { get; set; }
    }
}
