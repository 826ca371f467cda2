/*
 * Records which items a point-measurement report should contain, as one flag each for ER, IJK, R,
 * X, Y, Z and tool A, B and C. The flags come from the full constructor, the setters, or
 * CheckArguments, which sets one flag for each keyword entry it accepts from a parsed list.
 * getCommandStringT writes ER and IJK itself, passes the other seven flags to printLikeGet, and
 * appends whatever that returns. CheckArguments never clears a flag, so a flag that is already
 * true when it runs makes a matching keyword count as a duplicate.
 */
using System;
using System.Globalization;
using Vallerix.Cmm.Server.Devices;
using Vallerix.Cmm.Driver.Interface;

namespace Vallerix.Cmm.Server.Interface
{
    public class OnPtMeasReportCommand : Command
    {
        private bool hasER;
        private bool hasIJK;
        private bool hasR;
        private bool hasX;
        private bool hasY;
        private bool hasZ;
        private bool hasToolA;
        private bool hasToolB;
        private bool hasToolC;
		
		public OnPtMeasReportCommand( int tgNum ) : base( tgNum, tagIdType.CommandTag, commandNameType.OnPtMeasReport )
        {
			
        }

        public OnPtMeasReportCommand(int tgNum, bool inHasER, bool inHasIJK, bool inHasR, bool inHasX, bool inHasY, bool inHasZ, bool inHasToolA, bool inHasToolB, bool inHasToolC  ) : base (tgNum, tagIdType.CommandTag, commandNameType.OnPtMeasReport )
        {
            hasER = inHasER; 
            hasIJK = inHasIJK;
            hasR = inHasR;
            hasX = inHasX;
            hasY = inHasY;
            hasZ = inHasZ;
            hasToolA = inHasToolA;
            hasToolB = inHasToolB;
            hasToolC = inHasToolC;
        }

        ~OnPtMeasReportCommand()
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
        /// Writes "ER(), " and "IJK(), " with their trailing separators, then appends
        /// printLikeGet's text unchanged; no closing parenthesis is added here. The flags are
        /// passed positionally in the order R, X, Y, Z, tool A, B, C.
        /// </summary>
        public string getCommandStringT(string tagString)
        {
            String commandString;
            commandString = string.Format(NumberFormatInfo.InvariantInfo,
                "{0} OnPtMeasReport(", tagString );
            if (hasER) {commandString += string.Format(NumberFormatInfo.InvariantInfo, "ER(), ");}
            if (hasIJK) { commandString += string.Format(NumberFormatInfo.InvariantInfo, "IJK(), "); }
           commandString += printLikeGet(hasR, hasX, hasY, hasZ, hasToolA, hasToolB, hasToolC);
           return commandString;
        }

        public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords,
            int argSize, String[] argStrings, argItemType[] argTypes)
        {
            int j1;
            // A single item cannot form an entry, since even the shortest needs a keyword and two
            // parentheses.
            if (argCount < 2)
            {
                return 2 + 12; //Too few arguments
            }
            
            j1 = 0;
            // Entries are read in place. A simple keyword uses four items (keyword, open, close,
            // separator) and a tool entry uses six (TOOL, dot, letter, open, close, separator); j1
            // jumps over each one. For X(), Y() the items are X ( ) sep Y ( ), argCount 7: j1 = 0
            // checks items 1 to 3 and moves to 4, then checks 5 and 6 and stops at 8.
            while (j1 < argCount)
            {
                // Each entry must start with a keyword, and a keyword in the last position has no
                // parentheses after it, so both cases return 14.
                if ((argTypes[j1] != argItemType.ARGKEYWORD) || (j1 + 1 == argCount))
                {
                    return 2 + 12; //Too few arguments OR 
                    //A argument was of the wrong type for the there are no more arguments left 
                    //but we are expecting more arguments.
                }
                else if ((((keywordType)argKeywords[j1].Item1 == keywordType.ER)
                    || ((keywordType)argKeywords[j1].Item1 == keywordType.IJK)
                    || ((keywordType)argKeywords[j1].Item1 == keywordType.R)
                    || ((keywordType)argKeywords[j1].Item1 == keywordType.X)
                    || ((keywordType)argKeywords[j1].Item1 == keywordType.Y)
                    || ((keywordType)argKeywords[j1].Item1 == keywordType.Z)))
                {
                    // The item after the closing parenthesis must be a separator, and a separator
                    // may not be the last item. A trailing comma such as X(), with argCount 4, is
                    // therefore rejected.
                    if(((argTypes[j1 + 1] != argItemType.ARGPARENOPN)
                        || (argTypes[j1 + 2] != argItemType.ARGPARENCLS)
                        || (((j1 + 3 < argCount) && (argTypes[j1 + 3] != 0)))
                        || (((j1 + 3 < argCount) && ((j1 + 4) == argCount)))))
                    {
                        return 2 + 12; //Too few arguments OR 
                    //A argument was of the wrong type for the there are no more arguments left 
                    //but we are expecting more arguments.
                    }
                    //check we don't already have one of these.
                    if ((keywordType)argKeywords[j1].Item1 == keywordType.ER )
                    {
                        // Each keyword has its own duplicate code: ER 34, IJK 36, R 50, X 61, Y
                        // 64, Z 66.
                        if (hasER){ return 34; } //too many arguments
                        hasER = true;
                    }
                    else if((keywordType)argKeywords[j1].Item1 == keywordType.IJK)
                    {
                        if (hasIJK) { return 36; } //too many arguments
                        hasIJK = true;
                    }
                    else if((keywordType)argKeywords[j1].Item1 == keywordType.R)
                    {
                        if (hasR) { return 50; } //too many arguments
                        hasR = true;
                    }
                    else if((keywordType)argKeywords[j1].Item1 == keywordType.X)
                    {
                        if (hasX) { return 61; } //too many arguments
                        hasX = true;
                    }
                    else if((keywordType)argKeywords[j1].Item1 == keywordType.Y)
                    {
                        if (hasY) { return 64; } //too many arguments
                        hasY = true;
                    }
                    else if((keywordType)argKeywords[j1].Item1 == keywordType.Z)
                    {
                        if (hasZ) { return 66; } //too many arguments
                        hasZ = true;
                    }
                    j1 += 4; //Increade j1 by 4 to move to next keyword.
                }
                else if ((keywordType)argKeywords[j1].Item1 == keywordType.TOOL)
                {
                    // The letter sits two items after TOOL, so TOOL.A() is checked as keyword,
                    // dot, keyword, open, close. A separator must follow unless the entry ends the
                    // list.
                    if ((j1 + 3 >= argCount) || (argTypes[j1 + 1] != argItemType.ARGDOT) || (argTypes[j1 + 2] != argItemType.ARGKEYWORD) || (argTypes[j1 + 3] != argItemType.ARGPARENOPN)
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
                            // Duplicate codes are 58 for A, 59 for B and 60 for C. Any other
                            // letter keyword passes without setting a flag.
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
                    // Six items are skipped even when the entry is the last one; j1 then exceeds
                    // argCount and the loop ends.
                    j1 += 6; //Increade j1 by 6 to move to next keyword.
                }
                else
                  {
                       // Keywords other than ER, IJK, R, X, Y, Z and TOOL are rejected here.
                       return 2 + 12; //An argument is the wrong type
                  }
             }
             return 0; //Successful Return
        }
    }
}
