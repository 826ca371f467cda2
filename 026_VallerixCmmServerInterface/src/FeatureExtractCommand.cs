/*
 * Validates the argument tokens of a FeatureExtract request and stores its parts: a list of
 * acquisition names, one feature kind with its numbers, a list of region names, a settings name
 * and a report kind. CheckArguments reads the tokens front to back with one running index, loop.
 * It checks each section, then jumps over the keywords and brackets between sections. Names in the
 * first list sit at even indices, while the numbers and the second name list sit at odd ones; that
 * parity is how commas are told apart from values. Fields are written only after the whole
 * sequence has been accepted.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// The Feature Extract Command
    /// </summary>
    public class FeatureExtractCommand : Command
    {
        #region Constant Fields

        /// <summary>
        /// Sets the size of the array for numbers and caps how many numbers the loop reads; eleven
        /// is the count for Cylinder, the largest accepted feature.
        /// </summary>
        private const int MAX_FEATURE_ARGS = 11;

        #endregion

        #region Private Fields

        /// <summary>
        /// Gives the exact count of numbers each feature kind must carry. Only Cylinder, Circle,
        /// Line and Point get past the check in CheckArguments, so only those four entries are
        /// looked up there.
        /// </summary>
        private Dictionary<featureType, int> featureArgSize = new Dictionary<featureType, int>()
                                                                  {
                                                                      {featureType.Cylinder, 11},
                                                                      {featureType.CylinderRel, 2},
                                                                      {featureType.Circle, 10},
                                                                      {featureType.CircleRel, 1},
                                                                      {featureType.Line, 7},
                                                                      {featureType.Point, 6},
                                                                      {featureType.Polygon2D, Int32.MaxValue},
                                                                      {featureType.Polygon3D, Int32.MaxValue},
                                                                      {featureType.Sphere, 10},
                                                                      {featureType.SphereRel, 1},
                                                                  };

        private string[] acqs;
        private string[] rois;
        private string featExtractSettingsName;
        private reportType typeOfReport;
        private featureType feature;
        private double x;
        private double y;
        private double z;
        private double i;
        private double j;
        private double k;
        private double l;
        private double m;
        private double n;
        private double r;
        private double h;

        #endregion

        #region Public Properties

        public reportType TypeOfReport { get { return typeOfReport; } set { typeOfReport = value; } }

        public featureType Feature { get { return feature; } set { feature = value; } }

        public string FeatExtractSettingsName { get { return featExtractSettingsName; } set { featExtractSettingsName = value; } }

        public double X { get { return x; } set { x = value; } }

        public double Y { get { return y; } set { y = value; } }

        public double Z { get { return z; } set { z = value; } }

        public double I { get { return i; } set { i = value; } }

        public double J { get { return j; } set { j = value; } }

        public double K { get { return k; } set { k = value; } }

        public double L { get { return l; } set { l = value; } }

        public double M { get { return m; } set { m = value; } }

        public double N { get { return n; } set { n = value; } }

        public double R { get { return r; } set { r = value; } }

        public double H { get { return h; } set { h = value; } }

        #endregion

        #region Public Methods

        /// <summary>
        /// FeatureExtract Command constructor
        /// </summary>
        /// <param name="tgNum">the tag number</param>
        public FeatureExtractCommand(int tgNum)
            : base(tgNum, tagIdType.CommandTag, commandNameType.FeatureExtract)
        {
            return;
        }

        /// <summary>
        /// FeatureExtract destructor
        /// </summary>
        ~FeatureExtractCommand()
        {
            return;
        }

        /// <summary>
        /// Check the FeatureExtract arguments
        /// </summary>
        /// <param name="argCount">the number os arguments</param>
        /// <param name="argDoubles">the array of doubles</param>
        /// <param name="argKeywords">the array of keywords</param>
        /// <param name="argSize">the array size</param>
        /// <param name="argStrings">the arrat of strings</param>
        /// <param name="argTypes">the array of types</param>
        public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize,
                                           string[] argStrings, argItemType[] argTypes)
        {
            List<string> al = new List<string>();
            List<string> rl = new List<string>();
            // Freshly zeroed on each call, so numbers a feature does not carry end up as 0 in the
            // fields; a Point sets X through K and leaves L through H at 0.
            double[] dArgs = new double[MAX_FEATURE_ARGS];
            int loop;
            int loop1;
            int featArgSize;

            //check min possible
            if (argCount < 24)
            {
                // Rejects short input before the fixed leading tokens are indexed.
                return 14;
            }
            if (argTypes[0] != argItemType.ARGKEYWORD || argKeywords[0].Item1 != (int) otherKeyType.FEATURE_EXTRACT ||
                argKeywords[0].Item2 != typeof(otherKeyType) || argTypes[1] != argItemType.ARGPARENOPN)
            {
                return 14;
            }
            // Acquisition names start at index 2 and alternate with commas, so an even index must
            // hold a string and an odd one a comma; the loop stops on the close paren of the list.
            loop = 2;
            while (argTypes[loop] != argItemType.ARGPARENCLS && (loop < argCount))
            {
                if (loop%2 == 0) //check acq names
                {
                    if (argTypes[loop] != argItemType.ARGSTRING)
                    {
                        return 14;
                    }
                    al.Add(argStrings[loop]);
                }
                else
                {
                    if (argTypes[loop] != argItemType.ARGCOMMA)
                    {
                        return 14;
                    }
                }
                loop++;
            }
            //emptyy size
            if (al.Count == 0)
            {
                // An empty list, meaning a close paren right at index 2, returns 14.
                return 14;
            }
            //end acqnames
            if (loop + 5 >= argCount - 1)
            {
                // Requires the five tokens checked next, plus at least one more, to lie before the
                // last token.
                return 14;
            }
            // After the list come a comma, the FEATURE keyword, an open paren, a featureType
            // keyword and another open paren.
            if (argTypes[loop + 1] != argItemType.ARGCOMMA || argTypes[loop + 2] != argItemType.ARGKEYWORD ||
                argKeywords[loop + 2].Item1 != (int) otherKeyType.FEATURE ||
                argKeywords[loop + 2].Item2 != typeof (otherKeyType) || argTypes[loop + 3] != argItemType.ARGPARENOPN ||
                argTypes[loop + 4] != argItemType.ARGKEYWORD || argKeywords[loop + 4].Item2 != typeof (featureType) ||
                argTypes[loop + 5] != argItemType.ARGPARENOPN)
            {
                return 14;
            }
            // Only four feature kinds are accepted here; any other featureType value returns 23.
            if (argKeywords[loop + 4].Item1 != (int) featureType.Cylinder &&
                argKeywords[loop + 4].Item1 != (int) featureType.Circle &&
                argKeywords[loop + 4].Item1 != (int) featureType.Line && argKeywords[loop + 4].Item1 != (int) featureType.Point)
            {
                return 23;
            }
            feature = (featureType) argKeywords[loop + 4].Item1;
            // Moves to the first number. With n names, the list's close paren is at 2n + 1, so
            // numbers start at 2n + 7, an odd index, which matches the parity test below.
            loop += 6;
            loop1 = 0;
            // Reads at most eleven numbers. If a twelfth follows, the loop stops on a comma and
            // the close-paren check after it returns 14.
            while (argTypes[loop] != argItemType.ARGPARENCLS && (loop < argCount && loop1 < MAX_FEATURE_ARGS))
            {
                if (loop%2 == 1) //check doubles
                {
                    if (argTypes[loop] != argItemType.ARGDOUBLE)
                    {
                        return 14;
                    }
                    dArgs[loop1] = argDoubles[loop];
                    loop1++;
                }
                else
                {
                    if (argTypes[loop] != argItemType.ARGCOMMA)
                    {
                        return 14;
                    }
                }
                loop++;
            }
            featureArgSize.TryGetValue(feature, out featArgSize);
            if (loop1 != featArgSize)
            {
                return 14;
            }
            //end doubles
            if (loop + 4 >= argCount - 1)
            {
                // Requires the four tokens that close the feature and open the region list, plus
                // at least one more.
                return 14;
            }
            // After the numbers come the close paren of the feature kind, the close paren of
            // FEATURE, a comma, the ROI keyword and an open paren.
            if (argTypes[loop + 1] != argItemType.ARGPARENCLS || argTypes[loop + 2] != argItemType.ARGCOMMA ||
                argTypes[loop + 3] != argItemType.ARGKEYWORD || argKeywords[loop + 3].Item1 != (int) otherKeyType.ROI ||
                argKeywords[loop + 3].Item2 != typeof (otherKeyType) || argTypes[loop + 4] != argItemType.ARGPARENOPN)
            {
                return 14;
            }
            // The numbers' close paren is at an even index, so region names start at an odd one,
            // and the parity test is the reverse of the first list's.
            loop += 5; //start of strings
            while (argTypes[loop] != argItemType.ARGPARENCLS && loop < argCount)
            {
                if (loop%2 == 1) //check roi names
                {
                    if (argTypes[loop] != argItemType.ARGSTRING)
                    {
                        return 14;
                    }
                    rl.Add(argStrings[loop]);
                }
                else
                {
                    if (argTypes[loop] != argItemType.ARGCOMMA)
                    {
                        return 14;
                    }
                }
                loop++;
            }
            //emptyy size
            if (rl.Count == 0)
            {
                // An empty region list returns 14.
                return 14;
            }
            //end roinames
            if (loop + 7 != argCount - 1)
            {
                // The tail must end exactly on the last token. With one acquisition name and a
                // Point, the list close paren is at 3 and the numbers at 9 to 19. Their close
                // paren is at 20, the region name at 25 and its close paren at 26. That gives 26 +
                // 8 = 34 tokens, with the settings name at 28 and the report kind at 32.
                return 14;
            }
            // The tail is comma, settings string, comma, TYPE_OF_REPORT keyword, open paren,
            // reportType keyword, close paren.
            if (argTypes[loop + 1] != argItemType.ARGCOMMA || argTypes[loop + 2] != argItemType.ARGSTRING ||
                argTypes[loop + 3] != argItemType.ARGCOMMA || argTypes[loop + 4] != argItemType.ARGKEYWORD ||
                argKeywords[loop + 4].Item1 != (int) otherKeyType.TYPE_OF_REPORT ||
                argKeywords[loop + 4].Item2 != typeof (otherKeyType) || argTypes[loop + 5] != argItemType.ARGPARENOPN ||
                argTypes[loop + 6] != argItemType.ARGKEYWORD || argKeywords[loop + 6].Item2 != typeof (reportType) ||
                argTypes[loop + 7] != argItemType.ARGPARENCLS)
            {
                return 14;
            }
            // Fields are written only here, after all checks, so any earlier return leaves the
            // previous values unchanged.
            acqs = al.ToArray();
            x = dArgs[0];
            y = dArgs[1];
            z = dArgs[2];
            i = dArgs[3];
            j = dArgs[4];
            k = dArgs[5];
            l = dArgs[6];
            m = dArgs[7];
            n = dArgs[8];
            r = dArgs[9];
            h = dArgs[10];
            rois = rl.ToArray();
            featExtractSettingsName = argStrings[loop + 2];
            typeOfReport = (reportType) argKeywords[loop + 6].Item1;

            return 0;
        }
        #endregion
    }
}
