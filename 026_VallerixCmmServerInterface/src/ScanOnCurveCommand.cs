/*
 * Validates a scan-on-curve command and converts its trailing numbers into a table of points. The
 * list is walked by position. First come a keyword with a 0-or-1 closed flag and an optional
 * keyword with a 0-or-1 flag. Then comes a parenthesised format list whose five required keywords
 * may be followed by one or two optional groups of three. The number of optional groups sets
 * numData, the values per point, and the numbers after the last keyword are cut into rows of that
 * width. CheckArguments returns 0 on success, 14 for a wrong structure or count, 23 for a wrong
 * keyword and 78 for a flag other than 0 or 1.
 */
using System;
using Vallerix.Diagnostics;

namespace Vallerix.Cmm.Server.Interface
{
    public class ScanOnCurveCommand : Command
    {
        bool isPFormat;
        bool isSFormat;
        bool closed;
        bool hasRT;
        bool rt;
        double[][] data;
        int numData;
        public bool IsPFormat { get { return isPFormat; } set { isPFormat = value; } }
        public bool IsSFormat { get { return isSFormat; } set { isSFormat = value; } }
        public int NumData { get { return numData; } set { numData = value; } }
        public bool Closed { get { return closed; } set { closed = value; } }
        public bool HasRT { get { return hasRT; } set { hasRT = value; } }
        public bool Rt { get { return rt; } set { rt = value; } }
        public double[][] Data { get { return data; } set { data = value; } }

        public ScanOnCurveCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.ScanOnCurve)
        {
        }
        ~ScanOnCurveCommand()
        {
        }
        public override int CheckArguments(int argCount, double[] argDoubles, System.Tuple<int, System.Type>[] argKeywords, int argSize, string[] argStrings, argItemType[] argTypes)
        {
            // Fewer than 27 items is rejected before any index is read, and argCount must not run
            // past any of the parallel arrays.
            if (argCount < 27 || argCount > argTypes.Length || argCount > argKeywords.Length || argCount > argDoubles.Length)
            {
                return 14;
            }
            if (argTypes[0] != argItemType.ARGKEYWORD || argKeywords[0].Item1 != 72 || argKeywords[0].Item2 != typeof(otherKeyType))
            {
                return 23;
            }
            bool firstDoublesSequence = CheckSimplePattern(argTypes, 1, 3, false, argItemType.ARGDOUBLE);
            if (!firstDoublesSequence)
            {
                return 14;
            }
            if (argDoubles[2] != 0.0 && argDoubles[2] != 1.0)
            {
                return 78;
            }
            closed = argDoubles[2] == 0 ? false : true;
            if (argTypes[5] != argItemType.ARGKEYWORD || argKeywords[5].Item2 != typeof(otherKeyType) || (argKeywords[5].Item1 != 73 && argKeywords[5].Item1 != 74))
            {
                return 23;
            }
            int nextIndex;
            bool rtArgSuccess;
            // With keyword 73, a second 0-or-1 flag at index 7 is read and the format list is
            // sought after index 10. With 74, the format list follows index 5 directly.
            if (argKeywords[5].Item1 == 73)
            {
                rtArgSuccess = CheckSimplePattern(argTypes, 6, 8, false, argItemType.ARGDOUBLE);
                if (!rtArgSuccess)
                {
                    return 14;
                }
                if (argDoubles[7] != 0.0 && argDoubles[7] != 1.0)
                {
                    return 78;
                }
                nextIndex = 10;
                hasRT = true;
                rt = argDoubles[7] == 0 ? false : true;
            }
            else
            {
                nextIndex = 5;
                hasRT = false;
            }
            if (argTypes[nextIndex + 1] != argItemType.ARGPARENOPN)
            {
                return 14;
            }
            // i indexes the first item inside the format list. The five required keywords sit four
            // items apart, at i to i + 16, and i + 19 must still lie inside the list.
            int i = nextIndex + 2;
            if (argCount <= i + 19)
            {
                return 14;
            }
            //point pattern will be checked anyway, now checking keywords
            if (argTypes[i] != argItemType.ARGKEYWORD || argTypes[i + 4] != argItemType.ARGKEYWORD || argTypes[i + 8] != argItemType.ARGKEYWORD || argTypes[i + 12] != argItemType.ARGKEYWORD || argTypes[i + 16] != argItemType.ARGKEYWORD)
            {
                return 23;
            }
            if (argKeywords[i].Item1 != 4 || argKeywords[i + 4].Item1 != 5 || argKeywords[i + 8].Item1 != 6 || argKeywords[i + 12].Item1 != 7 || argKeywords[i + 16].Item1 != 75 || argKeywords[i].Item2 != typeof(targetPosType) || argKeywords[i + 4].Item2 != typeof(targetPosType) || argKeywords[i + 8].Item2 != typeof(targetPosType) || argKeywords[i + 12].Item2 != typeof(targetPosType) || argKeywords[i + 16].Item2 != typeof(otherKeyType))
            {
                return 23;
            }
            int nextFormat = i + 19;
            // A blank after the fifth group opens the first optional group of three keywords, two
            // items apart, and a blank after that group opens the second. Each optional group
            // moves nextFormat six items further.
            if (argTypes[i + 17] == argItemType.ARGBLANK)
            {
                if (argCount <= i + 25)
                {
                    return 14;
                }
                if (argTypes[i + 18] != argItemType.ARGKEYWORD || argTypes[i + 20] != argItemType.ARGKEYWORD || argTypes[i + 22] != argItemType.ARGKEYWORD)
                {
                    return 23;
                }
                if (argKeywords[i + 18].Item1 != 76 || argKeywords[i + 20].Item1 != 77 || argKeywords[i + 22].Item1 != 78 || argKeywords[i + 18].Item2 != typeof(otherKeyType) || argKeywords[i + 20].Item2 != typeof(otherKeyType) || argKeywords[i + 22].Item2 != typeof(otherKeyType))
                {
                    return 23;
                }
                isPFormat = true;
                nextFormat = i + 25;

                if (argTypes[i + 23] == argItemType.ARGBLANK)
                {
                    if (argCount <= i + 31)
                    {
                        return 14;
                    }
                    if (argTypes[i + 24] != argItemType.ARGKEYWORD || argTypes[i + 26] != argItemType.ARGKEYWORD || argTypes[i + 28] != argItemType.ARGKEYWORD)
                    {
                        return 23;
                    }
                    if (argKeywords[i + 24].Item1 != 79 || argKeywords[i + 26].Item1 != 80 || argKeywords[i + 28].Item1 != 81 || argKeywords[i + 24].Item2 != typeof(otherKeyType) || argKeywords[i + 26].Item2 != typeof(otherKeyType) || argKeywords[i + 28].Item2 != typeof(otherKeyType))
                    {
                        return 23;
                    }
                    isSFormat = true;
                    nextFormat = i + 31;
                }
            }
            // Each optional group adds three values per point: 7 with none, 10 with one, 13 with
            // two.
            if (isSFormat)
            {
                numData = 13;
            }
            else if (isPFormat)
            {
                numData = 10;
            }
            else
            {
                numData = 7;
            }
            if (argTypes[nextFormat] != argItemType.ARGKEYWORD || argKeywords[nextFormat].Item1 != 82 || argKeywords[nextFormat].Item2 != typeof(otherKeyType))
            {
                return 23;
            }
            bool pointsDoubles = CheckSimplePattern(argTypes, nextFormat + 1, argCount - 1, true, argItemType.ARGDOUBLE);
            if (!pointsDoubles)
            {
                return 14;
            }
            // Values sit two items apart from nextFormat + 2, so halving the item count after
            // nextFormat + 1 gives the value count. With keyword 74 and no optional group,
            // nextFormat is 26; argCount 42 then gives (42 − 28) / 2 = 7 values, one point, read
            // from 28, 30, …, 40.
            int pointsInAllArguments = argCount - (nextFormat + 2);
            int pointsInAllArgumentsWithoutBlanks = pointsInAllArguments / 2;
            if ((pointsInAllArgumentsWithoutBlanks) % numData != 0)
            {
                return 14;
            }
            int numOfPoints = (pointsInAllArgumentsWithoutBlanks) / numData;
            data = new double[numOfPoints][];
            // count steps over every second item, so each row takes numData consecutive values and
            // skips the separators.
            int count = nextFormat + 2;
            for (int i1 = 0; i1 < numOfPoints; i1++)
            {
                var tmp = new double[numData];
                for (int j = 0; j < numData; j++)
                {
                    tmp[j] = argDoubles[count];
                    count += 2;
                }
                data[i1] = tmp;
            }
            return 0;
        }
    }
}
