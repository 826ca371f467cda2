using System;
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    /// <summary>
    /// Compensation (GEC) data of the wizard: the node grid of each axis, the machine layout and
    /// the state of the running measurement.
    /// </summary>
    public class CAAData
    {
        /// <summary>Axis index into Axis[]; E_X is the X axis as the laser pages name it.</summary>
        public enum CMMAxis { XAxis = 0, YAxis = 1, ZAxis = 2, E_X = XAxis }

        /// <summary>Order of the geometry combo box.</summary>
        public enum CMMGeometry { Portal, HorizontalArm }

        public enum CMMPrimaryAxis { XAxis, YAxis, ZAxis }
        public enum CMMSecondaryAxis { XAxis, YAxis, ZAxis }
        public enum CMMTertiaryAxis { XAxis, YAxis, ZAxis }

        public CAAAxisData[] Axis;
        public CAAConfiguration Configuration = new CAAConfiguration();
        public CAAMeasureHelper MeasurementHelper = new CAAMeasureHelper();
        public CMMPrimaryAxis PrimaryAxis = CMMPrimaryAxis.YAxis;
        public CMMSecondaryAxis SecondaryAxis = CMMSecondaryAxis.XAxis;
        public CMMTertiaryAxis TertiaryAxis = CMMTertiaryAxis.ZAxis;

        public CAAData(int axes)
        {
            Axis = new CAAAxisData[axes];
            for (int i = 0; i < axes; i++)
                Axis[i] = new CAAAxisData();
        }

        /// <summary>True when start, end or step give another grid than the one stored.</summary>
        public bool HasDimensionChanged(CMMAxis axis, double start, double end, double step)
        {
            CAAAxisData a = Axis[(int)axis];
            if (a.Coordinates == null || a.Dimension == 0)
                return true;
            return a.Step != step || a.Dimension != CalculateNodes(start, end, step, false);
        }

        /// <summary>Step that divides start..end into numberOfNodes nodes (at least 2).</summary>
        public static double CalculateStep(double start, double end, ref int numberOfNodes, bool wpcBased)
        {
            if (numberOfNodes < 2)
                numberOfNodes = 2;
            return System.Math.Abs(end - start) / (numberOfNodes - 1);
        }

        /// <summary>Number of nodes from start to end at the given step, the end node included.</summary>
        public static int CalculateNodes(double start, double end, double step, bool wpcBased)
        {
            step = System.Math.Abs(step);
            if (step == 0)
                return 1;
            return (int)System.Math.Ceiling(System.Math.Abs(end - start) / step - 1e-9) + 1;
        }

        /// <summary>Gives every axis without a grid its default state before the wizard starts.</summary>
        public static void UpdateToDefaultConfig(CAAData data, ref Cmc cmc)
        {
            for (int i = 0; i < data.Axis.Length; i++)
                if (data.Axis[i] == null)
                    data.Axis[i] = new CAAAxisData();
            if (data.Configuration.DefaultToolOffset == null)
                data.Configuration.DefaultToolOffset = new double[3];
        }
    }

    public class CAAConfiguration
    {
        public CAAData.CMMGeometry MachineGeometry = CAAData.CMMGeometry.Portal;
        public double[] DefaultToolOffset = new double[3];
    }

    /// <summary>Node grid of one axis and its linear error values.</summary>
    public class CAAAxisData
    {
        public double[] Coordinates;
        public int Dimension;
        public double Step;
        public double HomeOffset;
        public CAAErrorData Linear = new CAAErrorData();

        public void SetDimension(int dim)
        {
            Dimension = dim;
            Coordinates = new double[dim];
            Linear.Values = new double[dim];
        }

        /// <summary>
        /// Lays the nodes from start towards end at step; the last node is end. With resize the
        /// error values are dropped for the new dimension.
        /// </summary>
        public void SetCoordinates(double start, double end, double step, double homeOffset, bool wpcBased, bool resize)
        {
            int dim = CAAData.CalculateNodes(start, end, step, wpcBased);
            double s = end < start ? -System.Math.Abs(step) : System.Math.Abs(step);
            if (resize || Coordinates == null || Coordinates.Length != dim)
                SetDimension(dim);
            for (int i = 0; i < dim; i++)
                Coordinates[i] = i == dim - 1 ? end : start + i * s;
            Step = System.Math.Abs(step);
            HomeOffset = homeOffset;
        }
    }

    public class CAAErrorData
    {
        public double[] Values;
        public CAAToolOffset ToolOffset = new CAAToolOffset();
    }

    public class CAAToolOffset
    {
        public double X;
        public double Y;
        public double Z;
    }
}
