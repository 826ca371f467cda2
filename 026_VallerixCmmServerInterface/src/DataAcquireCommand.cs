/*
 * Holds one data-acquisition command: a name, a DataAcquireType keyword, a settings name, a point
 * count N, nine parallel per-point arrays and a trailing value s. The fields are filled in one of
 * two ways. The full constructor and the setters copy the arrays they are given. CheckArguments
 * reads the fields from a parsed argument list and reports a numeric code. getCommandStringT turns
 * the stored fields back into text in the same positional order CheckArguments reads, using
 * invariant culture and six decimals. It indexes every array from 0 to N - 1, so all nine must
 * hold at least N values before it runs.
 */
using System;
using System.Globalization;
using Vallerix.Cmm.Server.Devices;
using Vallerix.Cmm.Driver.Interface;

namespace Vallerix.Cmm.Server.Interface
{
    public class DataAcquireCommand : Command
    {
        private string acqName;
        private DataAcquireType type;
        private string acquiseSettingsName;
        /// <summary>
        /// Point count. It bounds the serialization loop, and in CheckArguments it decides where
        /// the point block ends and s begins.
        /// </summary>
        private int N;
        /// <summary>
        /// x through n are parallel: entry c of each array belongs to point c. Serialization writes
        /// them per point in the order x, y, z, i, j, k, l, m, n.
        /// </summary>
        private double[] x;
        private double[] y;
        private double[] z;
        private double[] i;
        private double[] j;
        private double[] k;
        private double[] l;
        private double[] m;
        private double[] n;
        /// <summary>
        /// Written last, after all points. CheckArguments stores it truncated to a whole number and
        /// rejects values below zero.
        /// </summary>
        private double s;


        public DataAcquireCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.DataAcquire)
        {

        }

        /// <summary>
        /// Each array is cloned, so later changes to the caller's arrays do not reach this command;
        /// a null array throws NullReferenceException here. N is stored as given and is not
        /// compared with the array lengths.
        /// </summary>
        public DataAcquireCommand(int tgNum, string inAcqName, DataAcquireType inType, String inAcquiseSettingsName, int inN, 
            double[] aX, double[] aY, double[] aZ, double[] aI, double[] aJ, double[] aK, double[] aL, 
            double[] aM, double[] aN, double inS) : base(tgNum, tagIdType.CommandTag, commandNameType.DataAcquire)
        {
            acqName = inAcqName;
            type = inType;
            acquiseSettingsName = inAcquiseSettingsName;
            N = inN;
            x = (double[])aX.Clone();
            y = (double[])aY.Clone();
            z = (double[])aZ.Clone();
            i = (double[])aI.Clone();
            j = (double[])aJ.Clone();
            k = (double[])aK.Clone();
            l = (double[])aL.Clone();
            m = (double[])aM.Clone();
            n = (double[])aN.Clone();
            s = inS;
        }

        ~DataAcquireCommand()
        {

        } //destructor
//all set and get functions, so that it is easier to edit commands;
        public void setAcqName(string inAcqName)
        {
            acqName = inAcqName;
        }

        public void setType(DataAcquireType inType)
        {
            type = inType;
        }

        public void setAcquiseSettingsName(string inAcquiseSettingsName)
        {
            acquiseSettingsName = inAcquiseSettingsName;
        }

        public void setN(int inN)
        {
            N = inN;
        }

        /// <summary>
        /// Replaces three arrays with copies but leaves N unchanged, so N must still fit the new
        /// lengths before getCommandStringT is called.
        /// </summary>
        public void setXYZa(double[] aX, double[] aY, double[] aZ)
        {
            x = (double[])aX.Clone();
            y = (double[])aY.Clone();
            z = (double[])aZ.Clone();
        }

        public void setIJKa(double[] aI, double[] aJ, double[] aK)
        {
            i = (double[])aI.Clone();
            j = (double[])aJ.Clone();
            k = (double[])aK.Clone();
        }

        public void setLMNa(double[] aL, double[] aM, double[] aN)
        {
            l = (double[])aL.Clone();
            m = (double[])aM.Clone();
            n = (double[])aN.Clone();
        }

        public string getAcqName()
        {
            return acqName;
        }

        public DataAcquireType getType()
        {
            return type;
        }

        public string getAcquiseSettingsName()
        {
            return acquiseSettingsName;
        }

        public int getN()
        {
            return N;
        }

        /// <summary>
        /// Returns the stored array itself, not a copy, so a caller writing into it changes this
        /// command. The same holds for every other array getter here.
        /// </summary>
        public double[] getXa()
        {
            return x;
        }

        public double[] getYa()
        {
            return y;
        }

        public double[] getZa()
        {
            return z;
        }

        public double[] getIa()
        {
            return i;
        }

        public double[] getJa()
        {
            return j;
        }

        public double[] getKa()
        {
            return k;
        }

        public double[] getLa()
        {
            return l;
        }

        public double[] getMa()
        {
            return m;
        }

        public double[] getNa()
        {
            return n;
        }

        /// <summary>
        /// Builds tag DataAcquire("name", Type, "settings", N, nine values per point, s). For N = 1
        /// and x[0] = 2.5, the point block begins ", 2.500000", and the text ends with s, such as
        /// ", 10.000000)". With N = 0 the count is followed directly by s.
        /// </summary>
        public string getCommandStringT(string tagString)
        {
            string commandString;
            bool comma;
            int c1;
            comma = false;
            commandString = string.Format(NumberFormatInfo.InvariantInfo,
                "{0} DataAcquire(", tagString);
            commandString += string.Format(NumberFormatInfo.InvariantInfo,
                "\"{0}\"", acqName);
            // Writes the member name rather than its number. A value that is not a defined member
            // gives null, which string.Format writes as nothing.
            commandString += string.Format(NumberFormatInfo.InvariantInfo,
                ", {0}", Enum.GetName(typeof(DataAcquireType), type));
            commandString += string.Format(NumberFormatInfo.InvariantInfo,
                ", \"{0}\"", acquiseSettingsName);
            commandString += string.Format(NumberFormatInfo.InvariantInfo,
                ", {0}", N);
            // Set before the loop so that every number after N, including the first x and the
            // final s, is preceded by ", ".
            comma = true;
            // One pass per point; each pass appends nine f6 values in x-to-n order, so N points
            // add 9N numbers.
            for (c1 = 0; c1 < N; c1++)
            {
                if (comma)
                {
                    commandString += ", ";
                }
                commandString += string.Format(NumberFormatInfo.InvariantInfo,
                    "{0:f6}", x[c1]);
                comma = true;
                if (comma)
                {
                    commandString += ", ";
                }
                commandString += string.Format(NumberFormatInfo.InvariantInfo,
                    "{0:f6}", y[c1]);
                comma = true;
                if (comma)
                {
                    commandString += ", ";
                }
                commandString += string.Format(NumberFormatInfo.InvariantInfo,
                    "{0:f6}", z[c1]);
                comma = true;
                if (comma)
                {
                    commandString += ", ";
                }
                commandString += string.Format(NumberFormatInfo.InvariantInfo,
                    "{0:f6}", i[c1]);
                comma = true;
                if (comma)
                {
                    commandString += ", ";
                }
                commandString += string.Format(NumberFormatInfo.InvariantInfo,
                    "{0:f6}", j[c1]);
                comma = true;
                if (comma)
                {
                    commandString += ", ";
                }
                commandString += string.Format(NumberFormatInfo.InvariantInfo,
                    "{0:f6}", k[c1]);
                comma = true;
                if (comma)
                {
                    commandString += ", ";
                }
                commandString += string.Format(NumberFormatInfo.InvariantInfo,
                    "{0:f6}", l[c1]);
                comma = true;
                if (comma)
                {
                    commandString += ", ";
                }
                commandString += string.Format(NumberFormatInfo.InvariantInfo,
                    "{0:f6}", m[c1]);
                comma = true;
                if (comma)
                {
                    commandString += ", ";
                }
                commandString += string.Format(NumberFormatInfo.InvariantInfo,
                    "{0:f6}", n[c1]);
                comma = true;
            }
            if (comma)
            {
                commandString += ", ";
            }
            commandString += string.Format(NumberFormatInfo.InvariantInfo,
                "{0:f6}", s);
            if (commandString != null)
            {
                commandString += ")";
            }
            return commandString;
        }

        /// <summary>
        /// Checks items by position. Index 0 is a string, 2 a DataAcquireType keyword, 4 a string
        /// and 6 the point count N. Points start at 8, with 18 items per point (nine values, each
        /// followed by a separator), and the speed comes at 8 + 18N. Returns 0, 75 for fewer than 7
        /// items or a list that ends before the speed, 14 for a wrong item and 17 for an item past
        /// the speed. Type, N and the arrays are written as parsing goes, so a failed call leaves
        /// them partly changed.
        /// </summary>
        public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords,
            int argSize, String[] argStrings, argItemType[] argTypes)
        {
            // Seven items are the least that reach index 6, the point count, on which every later
            // position depends.
            if (argCount < 7)
            {
                return 75; //too few variables
            }
            bool lastComma;
            // lastComma marks that the previous item was a value, so the next item must be a
            // separator (type 0). Values and separators therefore alternate from index 0.
            lastComma = false; //inital comma argument possibility
            for (int j1 = 0; j1 < argCount; j1++)
            {
                if (lastComma == true)
                {
                    // Any item type other than 0 in a separator position is rejected with 14.
                    if ((int)argTypes[j1] != 0)
                    {
                        return (2 + 12); //Comma argument type expected.
                    }
                    lastComma = false;
                }
                else if ((j1 == 0) || (j1 == 4)) //First string and Fourth string
                {
                    if (argTypes[j1] != argItemType.ARGSTRING)
                    {
                        return 2 + 12; //String expected
                    }
                    lastComma = true;
                }
                else if (j1 == 2)
                {
                    if(argTypes[j1] != argItemType.ARGKEYWORD)
                    {
                        return 2 + 12; //Argument of the wrong type detected, not a keyword
                    }
                    else
                    {
                        //check the keyword is in the enum.
                        if (!Enum.IsDefined(typeof(DataAcquireType), (DataAcquireType)argKeywords[j1].Item1))
                            return 2 + 12; //Not in enum group.
                        // Item1 holds the keyword's integer value, cast directly to
                        // DataAcquireType once the IsDefined check has passed.
                        type = (DataAcquireType)argKeywords[j1].Item1;
                        lastComma = true;
                    }
                }
                else if (j1 == 6) //The number of points
                {
                    if(argTypes[j1] != argItemType.ARGDOUBLE)
                    {
                        return 2 + 12; //Argument wasn't a double (the number of points)
                    }
                    else
                    {
                        // The double is truncated to an int, so 2.7 gives 2 points. A count larger
                        // than argCount is rejected because those points could not fit in the
                        // list.
                        N = (int)argDoubles[j1];
                        if ((N < 0) || (N > argCount))
                        {
                            return 2 + 12; //Invalid number of points
                        }
                        // Fresh arrays of length N replace any earlier ones, so values from the
                        // constructor or a previous call are dropped here.
                        x = new double[N];
                        y = new double[N];
                        z = new double[N];
                        i = new double[N];
                        j = new double[N];
                        k = new double[N];
                        l = new double[N];
                        m = new double[N];
                        n = new double[N];
                        lastComma = true;
                    }
                }
                else if(j1>=8 && j1<8+(N*18) ) //The points themselves
                {
                    if (argTypes[j1] != argItemType.ARGDOUBLE)
                    {
                        return 2 + 12; //Argument wasn't a double
                    }
                    else
                    {
                        int point;
                        int property;
                        // Each point takes 18 items, with values and separators alternating. For
                        // j1 = 30: 30 - 8 = 22, point = 22 / 18 = 1, offset 22 - 18 = 4, property
                        // = 4 / 2 = 2, so the value goes to z[1]. Odd offsets are separators and
                        // are handled by the lastComma branch before this one is reached.
                        point = (int)(j1-8)/18; //which point is it 
                        property =(int)((j1-8-(18*point))/2); //which property for the point is it
                        if (property == 0)
                        {
                            x[point] = argDoubles[j1];
                        }
                        else if (property == 1)
                        {
                            y[point] = argDoubles[j1];
                        }
                        else if (property == 2)
                        {
                            z[point] = argDoubles[j1];
                        }
                        else if (property == 3)
                        {
                            i[point] = argDoubles[j1];
                        }
                        else if (property == 4)
                        {
                            j[point] = argDoubles[j1];
                        }
                        else if (property == 5)
                        {
                            k[point] = argDoubles[j1];
                        }
                        else if (property == 6)
                        {
                            l[point] = argDoubles[j1];
                        }
                        else if (property == 7)
                        {
                            m[point] = argDoubles[j1];
                        }
                        else if (property == 8)
                        {
                            n[point] = argDoubles[j1];
                        }
                        // Every point value sets lastComma, so a separator is required even after
                        // the last value of the last point. This places s at 8 + 18N.
                        lastComma = true;
                    }
                }
                else if(j1 == 8+(N*18) ) //The scanSpeed
                {
                    if (argTypes[j1] != argItemType.ARGDOUBLE)
                    {
                        return 2 + 12; //Argument wasn't a double
                    }
                    else
                    {
                        // The value is truncated toward zero, so 12.9 is stored as 12. lastComma
                        // stays false, so any item after this one falls to the final branch.
                        s = (int)argDoubles[j1];
                        if (s < 0)
                        {
                            return 2 + 12; //Invalid argument (not a speed > 0)
                        }
                    }
                }
                else
                {
                    return 2 + 15; //Invalid Command length
                }

            }
            // For N = 1 the speed sits at index 26, so 27 items are needed. A list that stops
            // inside or before the point block returns 75 here rather than inside the loop.
            if (argCount < 9 + (N * 18))
            {
                return 75; //too few variables
            }
            // The two names are copied only after every check has passed, so a failed call leaves
            // them unchanged.
            acqName = argStrings[0];
            acquiseSettingsName = argStrings[4];
            return 0; //Successful Return
        }
    }
}
