/*
 * Describes a point measurement with optional X, Y and Z target values and an optional IJK
 * direction held in a TargetVector. Each value travels with its own has-flag. getCommandStringT
 * writes only flagged values, and CheckArguments sets the flag and the value together for each
 * entry it accepts from a parsed list. The value setters change only the values, so a value set
 * with setX is written out only if its flag is set as well. CheckArguments does not clear flags
 * first, so a flag set earlier makes a matching entry count as a duplicate.
 */
using System;
using System.Globalization;
using Vallerix.Cmm.Server.Devices;
using Vallerix.Cmm.Driver.Interface;

namespace Vallerix.Cmm.Server.Interface
{
    public class PtMeasCommand : Command
    {
        private bool hasX;
        private bool hasY;
        private bool hasZ;
        private bool hasIJK;
        private bool hasToolA;
        private bool hasToolB;
        private bool hasToolAlignment;
        private double x;
        private double y;
        private double z;
        private double toolA;
        private double toolB;
        private TargetVector alIJK1 = new TargetVector();
        private TargetVector alIJK2 = new TargetVector();
        /// <summary>
        /// Holds the IJK direction. It is created with the object, so setIJK and CheckArguments
        /// write into it rather than replacing it.
        /// </summary>
        private TargetVector theIJK = new TargetVector();

		public PtMeasCommand( int tgNum ) : base( tgNum, tagIdType.CommandTag, commandNameType.PtMeas )
        {
			
        }

        /// <summary>
        /// i, j and k go straight into theIJK whatever inHasIJK is; the flag alone decides whether
        /// they are written out.
        /// </summary>
        public PtMeasCommand(int tgNum, bool inHasX, bool inHasY, bool inHasZ,
            bool inHasIJK, double inX, double inY, double inZ, double inI, 
            double inJ, double inK) : base(tgNum, tagIdType.CommandTag, commandNameType.PtMeas)
        {
            hasX = inHasX;
            hasY = inHasY;
            hasZ = inHasZ;
            hasIJK = inHasIJK;
            x = inX;
            y = inY;
            z = inZ;
            theIJK.setValues( inI,  inJ,  inK);
        }

        ~PtMeasCommand()
        {
            
        }

        public void setHasX(bool inHasX)
        {
            hasX = inHasX;
        }

        public void setHasY(bool inHasY)
        {
            hasY = inHasY;
        }

        public void setHasZ(bool inHasZ)
        {
            hasZ = inHasZ;
        }

        public void setX( double inX )
        {
            x = inX;
        }

        public void setY(double inY)
        {
            y = inY;
        }

        public void setZ(double inZ)
        {
            z = inZ;
        }

        public void setIJK(double inI, double inJ, double inK)
        {
            theIJK.setValues(inI, inJ, inK);
        }

        public bool getHasX()
        {
            return hasX;
        }

        public bool getHasY()
        {
            return hasY;
        }

        public bool getHasZ()
        {
            return hasZ;
        }

        public bool getHasIJK()
        {
            return hasIJK;
        }

        public double getX()
        {
            return x;
        }

        public double getY()
        {
            return y;
        }

        public double getZ()
        {
            return z;
        }

        public double getI()
        {
            return theIJK.getI();
        }

        public double getJ()
        {
            return theIJK.getJ();
        }

        public double getK()
        {
            return theIJK.getK();
        }

        /// <summary>
        /// Appends the flagged parts in the fixed order X, Y, Z, IJK, separated by ", ". With hasX
        /// and hasZ set, x = 1, z = -2.5 and tag "7", the result is 7 PtMeas(X(1.000000),
        /// Z(-2.500000)).
        /// </summary>
        public string getCommandStringT(string tagString)
        {
            string commandString;
            bool comma;
            comma = false;
            commandString = string.Format(NumberFormatInfo.InvariantInfo,
                "{0} PtMeas(", tagString);
            if (hasX)
            {
                if (comma)
                {
                    commandString += ", ";
                }
                commandString += string.Format(NumberFormatInfo.InvariantInfo,
                    "X({0:f6})", x);
                comma = true;
            }
            if (hasY)
            {
                if (comma)
                {
                    commandString += ", ";
                }
                commandString += string.Format(NumberFormatInfo.InvariantInfo,
                    "Y({0:f6})", y);
                comma = true;
            }
            if (hasZ)
            {
                if (comma)
                {
                    commandString += ", ";
                }
                commandString += string.Format(NumberFormatInfo.InvariantInfo,
                    "Z({0:f6})", z);
                comma = true;
            }
            if (hasIJK)
            {
                if (comma)
                {
                    commandString += ", ";
                }
                string vectorString;
                vectorString = theIJK.getVectorString();
                // If the vector yields no text, the whole result becomes null instead of a partial
                // command, and the closing parenthesis below is skipped.
                if (vectorString != null)
                {
                    commandString += string.Format(NumberFormatInfo.InvariantInfo,
                        "IJK({0})", vectorString);
                    comma = true;
                }
                else
                    commandString = null;
            }
            if (commandString != null)
            {
                commandString += ")";
            }
            return commandString;
        }

        public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords,
            int argSize, String[] argStrings, argItemType[] argTypes)
        {

            int j1;
            // Entries are read five items at a time: keyword, open, value, close, separator. For
            // X(1), IJK(0,0,1) there are 13 items: j1 = 0 reads X, and j1 = 5 reads IJK across
            // nine items. j1 then moves to 9, and the loop step makes it 14, past the end.
            for (j1 = 0; j1 <= argCount-1; j1+=5)
            {
                // Item2 gives the enum type the keyword came from. TOOL must come from
                // otherKeyType and every other keyword from targetPosType; otherwise the call
                // returns 14.
                if (((keywordType)argKeywords[j1].Item1 == keywordType.TOOL) || ((keywordType)argKeywords[j1].Item1 == keywordType.TOOL))
                {
                    if (argKeywords[j1].Item2 != typeof(otherKeyType))
                    {
                        return 2 + 12; //invalid set keyword
                    }
                }
                else if (argKeywords[j1].Item2 != typeof(targetPosType))
                {
                    return 2 + 12; //invalid set keyword
                }
                if ((keywordType)argKeywords[j1].Item1 == keywordType.X)
                {
                    // The value must be a double inside parentheses. A wrong form returns 62 and a
                    // second X returns 61.
                    if ((argTypes[j1+1] != argItemType.ARGPARENOPN) || (argTypes[j1+2] != argItemType.ARGDOUBLE)
                        || (argTypes[j1+3] != argItemType.ARGPARENCLS))
                    {
                        return 7 + 55; //x was of the wrong type (open parenthesis, double, close parenthesis)
                    }
                    if (hasX)
                    {
                        return 7 + 54; //Too many arguments
                    }
                    hasX = true;
                    x = argDoubles[j1+2];
                }
                else if ((keywordType)argKeywords[j1].Item1 == keywordType.Y)
                {
                    // Y uses 65 for a wrong form and 64 for a repeat.
                    if ((argTypes[j1 + 1] != argItemType.ARGPARENOPN) || (argTypes[j1 + 2] != argItemType.ARGDOUBLE)
                        || (argTypes[j1 + 3] != argItemType.ARGPARENCLS))
                    {
                        return 65; //y was of the wrong type (open parenthesis, double, close parenthesis)
                    }
                    if (hasY)
                    {
                        return 64; //Too many arguments
                    }
                    hasY = true;
                    y = argDoubles[j1+2];
                }
                else if ((keywordType)argKeywords[j1].Item1 == keywordType.Z)
                {
                    // Z uses 67 for a wrong form and 66 for a repeat.
                    if ((argTypes[j1 + 1] != argItemType.ARGPARENOPN) || (argTypes[j1 + 2] != argItemType.ARGDOUBLE)
                        || (argTypes[j1 + 3] != argItemType.ARGPARENCLS))
                    {
                        return 67; //z was of the wrong type (open parenthesis, double, close parenthesis)
                    }
                    if (hasZ)
                    {
                        return 66; //Too many arguments
                    }
                    hasZ = true;
                    z = argDoubles[j1+2];
                }
                else if ((keywordType)argKeywords[j1].Item1 == keywordType.IJK)
                {
                    // IJK needs nine items: keyword, open, three doubles with separators (type 0)
                    // between them, and close. The j1 + 7 check keeps the closing parenthesis
                    // inside the list.
                    if ((j1 + 7 >= argCount) || (argTypes[j1 + 1] != argItemType.ARGPARENOPN)
                        || (argTypes[j1 + 2] != argItemType.ARGDOUBLE) || (argTypes[j1 + 3] != 0)
                        || (argTypes[j1 + 4] != argItemType.ARGDOUBLE) || (argTypes[j1 + 5] != 0)
                        || (argTypes[j1 + 6] != argItemType.ARGDOUBLE) || (argTypes[j1 + 7] != argItemType.ARGPARENCLS))
                    {
                        return 37; //ijk was of the wrong type (open parenthesis, double, comma, double, comma, double, close parenthesis)
                    }
                    if (hasIJK)
                    {
                        return 36; //too many arguments
                    }
                    hasIJK = true;
                    double i3, j3, k3;
                    i3 = argDoubles[j1+2];
                    j3 = argDoubles[j1+4];
                    k3 = argDoubles[j1+6];
                    theIJK.setValues(i3, j3, k3);
                    // Adds 4 so that, with the loop's 5, j1 skips all nine IJK items and lands on
                    // the next keyword.
                    j1 = j1 + 4; //increment j1, the for loop adds 5 for us
                }

            }
            // At least one of X, Y or Z must be present; IJK alone returns 63.
            if (!hasX && !hasY && !hasZ) 
            {
                return 63; //x y or z has not been specified
            }
            return 0; //Successful Return
        }
    }
}
