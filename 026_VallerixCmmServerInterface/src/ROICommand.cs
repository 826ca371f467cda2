/*
 * Validates and unpacks a region-of-interest command: a name string, a featureType keyword, a
 * parenthesised list of numbers and a trailing regionInclusionType keyword. The feature type sets,
 * through featureArgSize, how many numbers are required and how they are stored. Type values 6 and
 * 7 store equal-length x, y, z point lists, one or two numbers become dr and dh, and other types
 * store one point followed by i–n, r and h. An empty list is accepted, and CheckArguments
 * otherwise returns 0 on success and 14 on any mismatch.
 */
using System.Collections.Generic;
using Vallerix.Diagnostics;

namespace Vallerix.Cmm.Server.Interface
{
    public class ROICommand : Command
    {
        /// <summary>
        /// Size of the scratch buffer. It equals the largest finite entry in featureArgSize, and
        /// for types other than 6 and 7 the loop writes at most that many values, so the buffer is
        /// not overrun.
        /// </summary>
        private const int MAX_FEATURE_ARGS = 11;
        bool hasArguments;
        string roiName;
        regionInclusionType inclusion;
        featureType roiType;
        double[] x;
        double[] y;
        double[] z;
        double i;
        double j;
        double k;
        double l;
        double m;
        double n;
        double r;
        double h;
        double dr;
        double dh;
        public double I { get { return i; } set { i = value; } }
        public double J { get { return j; } set { j = value; } }
        public double K { get { return k; } set { k = value; } }
        public double L { get { return l; } set { l = value; } }
        public double M { get { return m; } set { m = value; } }
        public double N { get { return n; } set { n = value; } }
        public double R { get { return r; } set { r = value; } }
        public double H { get { return h; } set { h = value; } }
        public double Dr { get { return dr; } set { dr = value; } }
        public double Dh { get { return dh; } set { dh = value; } }
        public bool HasArguments { get { return hasArguments; } set { hasArguments = value; } }
        public string RoiName { get { return roiName; } set { roiName = value; } }
        public regionInclusionType Inclusion { get { return inclusion; } set { inclusion = value; } }
        public featureType RoiType { get { return roiType; } set { roiType = value; } }
        public double[] X { get { return x; } set { x = value; } }
        public double[] Y { get { return y; } set { y = value; } }
        public double[] Z { get { return z; } set { z = value; } }

        /// <summary>
        /// Number of values each feature type must carry. An int.MaxValue entry can never equal the
        /// count derived from argCount, so such a type is accepted only when its value is 6 or 7,
        /// which skip the length check.
        /// </summary>
        private Dictionary<featureType,int> featureArgSize =  new Dictionary<featureType, int> { 
                        { featureType.Cylinder, 11 },
                        { featureType.CylinderRel, 2 },
                        { featureType.Circle, 10 },
                        { featureType.CircleRel, 1 },
                        { featureType.Line, 7 },
                        { featureType.Point, 6 },
                        { featureType.Polygon2D, int.MaxValue },
                        { featureType.Polygon3D, int.MaxValue },
                        { featureType.Sphere, 10 },
                        { featureType.SphereRel, 1 }
                    };

        public ROICommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.ROI)
        {
        }

        ~ROICommand()
        {
        }
        public override int CheckArguments(int argCount, double[] argDoubles, System.Tuple<int, System.Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
        {
            var xCoords = new List<double>();
            var yCoords = new List<double>();
            var zCoords = new List<double>();
            var tmpDoubles = new double[MAX_FEATURE_ARGS];
            // No arguments at all is a valid form: HasArguments becomes false and every other
            // field keeps its value.
            if (argCount == 0)
            {
                hasArguments = false;
                return 0;
            }
            hasArguments = true;
            if (argCount < 3 || argCount > argTypes.Length || argCount > argKeywords.Length || argCount > argDoubles.Length)
            {
                return 14;
            }
            if (argTypes[0] != argItemType.ARGSTRING || argTypes[2] != argItemType.ARGKEYWORD || argKeywords[2].Item2 != typeof(featureType) || argKeywords[2].Item1 == 5 || argTypes[argCount - 1] != argItemType.ARGKEYWORD || argKeywords[argCount - 1].Item2 != typeof(regionInclusionType))
            {
                return 14;
            }

            roiName = argStrings[0];
            inclusion = (regionInclusionType)argKeywords[argCount - 1].Item1;
            roiType = (featureType)argKeywords[2].Item1;

            int count = 0;
            int halfArgNum;
            if (!featureArgSize.TryGetValue((featureType)argKeywords[2].Item1, out halfArgNum))
            {
                return 14;
            }
            // Number of values implied by the layout. Values sit at even indices from 4, each
            // followed by a blank, and the last is followed by the closing parenthesis at argCount
            // − 3. For a Point with six values argCount is 18, and (18 − 7) / 2 + 1 = 6 matches
            // its table entry.
            int fixedArgNum = ((argCount - 7) / 2) + 1;
            if (argKeywords[2].Item1 != 6 && argKeywords[2].Item1 != 7 && fixedArgNum != halfArgNum)
            {
                return 14;
            }
            int tmpIndex = 0;
            // The loop variable i hides the field i only inside this loop; the assignment from
            // tmpDoubles[3] further down writes the field. A value is kept only when the next item
            // is a blank before the closing parenthesis, or is that parenthesis.
            for (int i = 4; i < 4 + argCount - 7; i+=2)
            {
                if (argTypes[i] == argItemType.ARGDOUBLE)
                {
                    if (argTypes[i + 1] == argItemType.ARGBLANK && i + 1 < argCount-3
                        || argTypes[i + 1] == argItemType.ARGPARENCLS && i + 1 == argCount-3)
                    {
                        switch (argKeywords[2].Item1)
                        {
                            // Values are dealt in turn to x, y and z, so every third value starts
                            // a new point; 9 values give three points.
                            case 6:
                            case 7:
                                if (count == 0) 
                                { 
                                    xCoords.Add(argDoubles[i]);
                                    count++;
                                } 
                                else if (count == 1) 
                                {
                                    yCoords.Add(argDoubles[i]);
                                    count++;
                                } 
                                else 
                                {
                                    zCoords.Add(argDoubles[i]);
                                    count = 0;
                                }
                                break;
                            default:
                                tmpDoubles[tmpIndex++] = argDoubles[i];
                                break;
                        }
                    }
                }
            }
            
            if (xCoords.Count > 0)
            {
                // A value count not divisible by three leaves the lists uneven and the command is
                // rejected; 7 values, for example, give 3, 2 and 2.
                if (xCoords.Count != yCoords.Count || yCoords.Count != zCoords.Count)
                {
                    return 14; 
                }
                x = xCoords.ToArray();
                y = yCoords.ToArray();
                z = zCoords.ToArray();
            }
            else
            {
                // One or two values are relative sizes, and a missing second value reads 0 from
                // the fresh buffer. If type 6 or 7 stored no values, this branch also runs and
                // sets dr and dh to 0.
                if (tmpIndex <= 2)
                {
                    dr = tmpDoubles[0];
                    dh = tmpDoubles[1];
                }
                else
                {
                    // The first three values form a single point. Slots past the type's count stay
                    // 0, so a Point's six values leave l, m, n, r and h at 0.
                    x = new double[] { tmpDoubles[0] };
                    y = new double[] { tmpDoubles[1] };
                    z = new double[] { tmpDoubles[2] };
                    i = tmpDoubles[3];
                    j = tmpDoubles[4];
                    k = tmpDoubles[5];
                    l = tmpDoubles[6];
                    m = tmpDoubles[7];
                    n = tmpDoubles[8];
                    r = tmpDoubles[9];
                    h = tmpDoubles[10];
                }
            }
                return 0;
        }
    }
}
