/*
 * Records which items a scan report should contain, one flag each for ER, IJK, Q, R, X, Y, Z and
 * tool A, B and C. The flags are set by the full constructor, by the setters, or by
 * CheckArguments. CheckArguments walks a parsed list of keyword entries, turns on one flag per
 * entry, and returns a numeric code at the first problem. getCommandStringT writes ER, IJK and Q
 * directly, hands the remaining seven flags to printLikeGet, and appends its result.
 * CheckArguments never clears a flag, so one already set before the call turns a matching keyword
 * into a duplicate.
 */
using System;
using System.Globalization;
using Vallerix.Cmm.Server.Devices;
using Vallerix.Cmm.Driver.Interface;

namespace Vallerix.Cmm.Server.Interface
{
    public class OnScanReportCommand : Command
    {
        private bool hasER;
        private bool hasIJK;
        private bool hasQ;
        private bool hasR;
        private bool hasX;
        private bool hasY;
        private bool hasZ;
        private bool hasToolA;
        private bool hasToolB;
        private bool hasToolC;
		
		public OnScanReportCommand( int tgNum ) : base( tgNum, tagIdType.CommandTag, commandNameType.OnScanReport )
        {
			
        }

        public OnScanReportCommand(int tgNum, bool inHasER, bool inHasIJK, bool inHasQ, bool inHasR, bool inHasX, bool inHasY, bool inHasZ, bool inHasToolA, bool inHasToolB, bool inHasToolC) : base(tgNum, tagIdType.CommandTag, commandNameType.OnScanReport )
        {
            hasER = inHasER;
            hasIJK = inHasIJK;
            hasQ = inHasQ;
            hasR = inHasR;
            hasX = inHasX;
            hasY = inHasY;
            hasZ = inHasZ;
            hasToolA = inHasToolA;
            hasToolB = inHasToolB;
            hasToolC = inHasToolC;
        }

        ~OnScanReportCommand()
        {
            
        }

        public void setHasER(bool inHasER)
        {
            hasER = inHasER;    
        }
 
        public void setHasIJK(bool inHasIJK)
        {
            hasIJK = inHasIJK;
        }

        public void setHasQ(bool inHasQ)
        {
            hasQ = inHasQ;
        }

        public void setHasR(bool inHasR)
        {
            hasR = inHasR;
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


        public void setHasToolA(bool inHasToolA)
        {
            hasToolA = inHasToolA;
        }
        public void setHasToolB(bool inHasToolB)
        {
            hasToolB = inHasToolB;
        }

        public void setHasToolC(bool inHasToolC)
        {
            hasToolC = inHasToolC;
        }

        public bool getHasER()
        {
            return hasER;
        }

        public bool getHasIJK()
        {
            return hasIJK;
        }

        public bool getHasQ()
        {
            return hasQ;
        }

        public bool getHasR()
        {
            return hasR;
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

        public bool getHasToolA()
        {
            return hasToolA;
        }

        public bool getHasToolB()
        {
            return hasToolB;
        }

        public bool getHasToolC()
        {
            return hasToolC;
        }

        /// <summary>
        /// Writes each of ER(), IJK() and Q() with a trailing ", " when its flag is set, in that
        /// order, then appends printLikeGet's output as returned. With ER and Q set, the prefix is
        /// tag OnScanReport(ER(), Q(), followed by that output.
        /// </summary>
        public string getCommandStringT(string tagString)
        {
            String commandString;
            commandString = string.Format(NumberFormatInfo.InvariantInfo,
                "{0} OnScanReport(", tagString );
            if (hasER) { commandString += string.Format(NumberFormatInfo.InvariantInfo, "ER(), "); }
            if (hasIJK) { commandString += string.Format(NumberFormatInfo.InvariantInfo, "IJK(), "); }
            if (hasQ) { commandString += string.Format(NumberFormatInfo.InvariantInfo, "Q(), "); }
            commandString += printLikeGet(hasR, hasX, hasY, hasZ, hasToolA, hasToolB, hasToolC);
            return commandString;
        }

        public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords,
            int argSize, String[] argStrings, argItemType[] argTypes)
        {
            int j1;
            // Fewer than two items return 14, because no entry fits in a single item.
            if (argCount < 2)
            {
                return 2 + 12; //Too few arguments
            }
            
            j1 = 0;
            // j1 always points at an entry's keyword. Simple entries span four items and tool
            // entries six, separators included. For Q(), TOOL.B() the items are Q ( ) sep TOOL . B
            // ( ), argCount 9: j1 = 0 handles Q and moves to 4, then the tool entry checks items 5
            // to 8 and moves to 10, which ends the loop.
            while (j1 < argCount)
            {
                // An entry needs a keyword first, and a keyword in the last position leaves no
                // room for its parentheses.
                if ((argTypes[j1] != argItemType.ARGKEYWORD) || (j1 + 1 == argCount))
                {
                    return 2 + 12; //Too few arguments OR 
                    //A argument was of the wrong type for the there are no more arguments left 
                    //but we are expecting more arguments.
                }
                else if ((((keywordType)argKeywords[j1].Item1 == keywordType.ER)
                    || ((keywordType)argKeywords[j1].Item1 == keywordType.IJK)
                    || ((keywordType)argKeywords[j1].Item1 == keywordType.Q)
                    || ((keywordType)argKeywords[j1].Item1 == keywordType.R)
                    || ((keywordType)argKeywords[j1].Item1 == keywordType.X)
                    || ((keywordType)argKeywords[j1].Item1 == keywordType.Y)
                    || ((keywordType)argKeywords[j1].Item1 == keywordType.Z)))
                {
                    // Requires open and close parentheses right after the keyword. If more items
                    // follow, the next one must be a separator and something must come after it,
                    // so Q(), alone fails with 14.
                    if (((j1 + 2 >= argCount) || (argTypes[j1 + 1] != argItemType.ARGPARENOPN)
                        || (argTypes[j1 + 2] != argItemType.ARGPARENCLS)
                        || (((j1 + 3 < argCount) && (argTypes[j1 + 3] != 0)))
                        || (((j1 + 3 < argCount) && ((j1 + 4) == argCount)))))
                    {
                        return 2 + 12; //Too few arguments OR 
                    //A argument was of the wrong type for the there are no more arguments left 
                    //but we are expecting more arguments.
                    }
                    //check we don't already have one of these.
                    if ((keywordType)argKeywords[j1].Item1 == keywordType.ER)
                    {
                        // Duplicate codes per keyword: ER 34, IJK 36, Q 49, R 50, X 61, Y 64, Z
                        // 66.
                        if (hasER) { return 34; } //too many arguments
                        hasER = true;
                    }
                    else if ((keywordType)argKeywords[j1].Item1 == keywordType.IJK)
                    {
                        if (hasIJK) { return 36; } //too many arguments
                        hasIJK = true;
                    }
                    else if ((keywordType)argKeywords[j1].Item1 == keywordType.Q)
                    {
                        if (hasQ) { return 49; } //too many arguments
                        hasQ = true;
                    }
                    else if ((keywordType)argKeywords[j1].Item1 == keywordType.R)
                    {
                        if (hasR) { return 50; } //too many arguments
                        hasR = true;
                    }
                    else if ((keywordType)argKeywords[j1].Item1 == keywordType.X)
                    {
                        if (hasX) { return 61; } //too many arguments
                        hasX = true;
                    }
                    else if ((keywordType)argKeywords[j1].Item1 == keywordType.Y)
                    {
                        if (hasY) { return 64; } //too many arguments
                        hasY = true;
                    }
                    else if ((keywordType)argKeywords[j1].Item1 == keywordType.Z)
                    {
                        if (hasZ) { return 66; } //too many arguments
                        hasZ = true;
                    }
                    j1 += 4; //Increade j1 by 4 to move to next keyword.
                }
                else if ((keywordType)argKeywords[j1].Item1 == keywordType.TOOL)
                {
                    // The list must reach the closing parenthesis at j1 + 4. The letter is read
                    // from j1 + 2, as a keyword between the dot and the parentheses.
                    if ((j1 + 4 >= argCount) || (argTypes[j1 + 1] != argItemType.ARGDOT) || (argTypes[j1 + 2] != argItemType.ARGKEYWORD) || (argTypes[j1 + 3] != argItemType.ARGPARENOPN)
                        || (argTypes[j1 + 4] != argItemType.ARGPARENCLS) || ((j1 + 5 < argCount) && (argTypes[j1 + 5] != 0))
                        || ((j1 + 5 < argCount) && ((j1 + 6) == argCount)))
                    {
                        return 2 + 12; //Too few arguments OR 
                    //A argument was of the wrong type for the there are no more arguments left 
                    //but we are expecting more arguments.
                    }
                    else
                    {
                        //check the Tool keyword and f it is duplicate then return the error.
                        if ((keywordType)argKeywords[j1 + 2].Item1 == keywordType.A)
                        {
                            // A repeated A, B or C returns 58, 59 or 60. Any other letter keyword
                            // is accepted without changing a flag.
                            if (hasToolA) { return 58; } //too many arguments
                            hasToolA = true;
                        }
                        else if ((keywordType)argKeywords[j1 + 2].Item1 == keywordType.B)
                        {
                            if (hasToolB) { return 59; } //too many arguments
                            hasToolB = true;
                        }
                        else if ((keywordType)argKeywords[j1 + 2].Item1 == keywordType.C)
                        {
                            if (hasToolC) { return 60; } //too many arguments
                            hasToolC = true;
                        }
                    }
                    // Moves past TOOL, dot, letter, parentheses and separator. At the end of the
                    // list this overshoots argCount, which still stops the loop.
                    j1 += 6; //Increade j1 by 6 to move to next keyword.
                }
                else
                {
                    // A keyword outside the accepted set returns 14.
                    return 2 + 12; //An argument is the wrong type
                }
            }
            return 0; //Successful Return
        }
    }
}
