/*
 * GoToCommand holds a move target: optional X, Y, Z and Tool A, B, C values, each with a presence
 * flag, plus a sphere centre that can be attached later. CheckArguments walks the parser's token
 * arrays one group at a time and passes each keyword and number to SetPart, which rejects repeats
 * and stores the value. The result is a parser error number. getCommandStringT writes only the
 * parts that are present back into GoTo text.
 */
using System;
using System.Globalization;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// GoTo(X(x), Y(y), Z(z), Tool.A(a), Tool.B(b), Tool.C(c)): every part may be left out. An axis
    /// left out keeps its position; the server reads it before it moves.
    /// </summary>
    public class GoToCommand : Command
    {
        /// <summary>
        /// Tool values can only be set through CheckArguments; the constructors and setters cover
        /// the three axes alone.
        /// </summary>
        private bool hasX, hasY, hasZ, hasToolA, hasToolB, hasToolC, hasSphereCenter;
        private double x, y, z, toolA, toolB, toolC;
        private double sphereCenterX, sphereCenterY, sphereCenterZ;

        public GoToCommand() : this(0) { }

        public GoToCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.GoTo) { }

        public GoToCommand(int tgNum, bool inHasX, bool inHasY, bool inHasZ, double inX, double inY, double inZ)
            : this(tgNum)
        {
            hasX = inHasX; hasY = inHasY; hasZ = inHasZ;
            x = inX; y = inY; z = inZ;
        }

        public void setHasX(bool inHasX) { hasX = inHasX; }
        public void setHasY(bool inHasY) { hasY = inHasY; }
        public void setHasZ(bool inHasZ) { hasZ = inHasZ; }
        public void setX(double inX) { x = inX; }
        public void setY(double inY) { y = inY; }
        public void setZ(double inZ) { z = inZ; }
        public bool getHasX() { return hasX; }
        public bool getHasY() { return hasY; }
        public bool getHasZ() { return hasZ; }
        public double getX() { return x; }
        public double getY() { return y; }
        public double getZ() { return z; }
        public bool getHasToolA() { return hasToolA; }
        public bool getHasToolB() { return hasToolB; }
        public bool getHasToolC() { return hasToolC; }
        public double getToolA() { return toolA; }
        public double getToolB() { return toolB; }
        public double getToolC() { return toolC; }

        /// <summary>
        /// The centre of the sphere that the move goes around, once the server has set it.
        /// </summary>
        public void setSphereCenter(double inX, double inY, double inZ)
        {
            // hasSphereCenter becomes true only here, and nothing resets it.
            sphereCenterX = inX; sphereCenterY = inY; sphereCenterZ = inZ;
            hasSphereCenter = true;
        }
        public bool getHasSphereCenter() { return hasSphereCenter; }
        public double getSphereCenterX() { return sphereCenterX; }
        public double getSphereCenterY() { return sphereCenterY; }
        public double getSphereCenterZ() { return sphereCenterZ; }

        public string getCommandStringT(string tagString)
        {
            // args starts as null, so the first part gets no leading comma. If no part is present
            // it stays null, and the text ends as "GoTo()".
            string args = null;
            NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
            Action<bool, string, double> add = (has, name, value) =>
            {
                if (has)
                {
                    args += (args == null ? "" : ", ") + string.Format(nfi, "{0}({1:f6})", name, value);
                }
            };
            // Parts are written in the fixed order X, Y, Z, Tool.A, Tool.B, Tool.C, whatever order
            // they were parsed in. With only X=1 and Z=2.5 and tag t, the result is "t
            // GoTo(X(1.000000), Z(2.500000))".
            add(hasX, "X", x);
            add(hasY, "Y", y);
            add(hasZ, "Z", z);
            add(hasToolA, "Tool.A", toolA);
            add(hasToolB, "Tool.B", toolB);
            add(hasToolC, "Tool.C", toolC);
            return string.Format(nfi, "{0} GoTo({1})", tagString, args);
        }

        /// <summary>
        /// Reads groups of the form keyword ( number ), or Tool . A ( number ), parted by commas.
        /// </summary>
        public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords,
            int argSize, String[] argStrings, argItemType[] argTypes)
        {
            int i = 0;
            while (i < argCount)
            {
                if (argTypes[i] != argItemType.ARGKEYWORD)
                {
                    return (int)parserCmdErrorId.BAD_ARGUMENTS;
                }
                // As in Get, a Tool prefix needs Tool, a dot and a keyword, and i then moves to
                // the keyword.
                bool isTool = argKeywords[i].Item1 == (int)keywordType.TOOL && argKeywords[i].Item2 == typeof(otherKeyType);
                if (isTool)
                {
                    if (i + 2 >= argCount || argTypes[i + 1] != argItemType.ARGDOT || argTypes[i + 2] != argItemType.ARGKEYWORD)
                    {
                        return (int)parserCmdErrorId.BAD_DOTS;
                    }
                    i += 2;
                }
                if (argKeywords[i].Item2 != typeof(targetPosType))
                {
                    return (int)parserCmdErrorId.BAD_KEYWORD;
                }
                keywordType key = (keywordType)argKeywords[i].Item1;
                // Each group takes four tokens: keyword ( number ). If tokens run short or one is
                // the wrong kind, Y and Z report their own errors. Every other keyword, tool
                // letters included, reports the X error.
                if (i + 3 >= argCount || argTypes[i + 1] != argItemType.ARGPARENOPN ||
                    argTypes[i + 2] != argItemType.ARGDOUBLE || argTypes[i + 3] != argItemType.ARGPARENCLS)
                {
                    return (int)(key == keywordType.Y ? parserCmdErrorId.Y_NOT_FOLLOWED_BY_NUMBER_IN_PARENS :
                                 key == keywordType.Z ? parserCmdErrorId.Z_NOT_FOLLOWED_BY_NUMBER_IN_PARENS :
                                 parserCmdErrorId.X_NOT_FOLLOWED_BY_NUMBER_IN_PARENS);
                }
                // The number sits two tokens after the keyword and is read only after the token
                // kinds have been checked.
                double value = argDoubles[i + 2];
                // SetPart returns 0 on success, and this test relies on that equalling
                // parserCmdErrorId.OK. Any other value is returned as the command's error.
                int used = SetPart(isTool, key, value);
                if (used != (int)parserCmdErrorId.OK)
                {
                    return used;
                }
                // For GoTo(X(1), Y(2)) the tokens are X ( 1 ) , Y ( 2 ). i goes from 0 to 4, the
                // comma moves it to 5, and the Y group ends it at 9.
                i += 4;
                if (i < argCount)
                {
                    if (argTypes[i] != argItemType.ARGCOMMA || i + 1 == argCount)
                    {
                        return (int)parserCmdErrorId.BAD_ARGUMENTS;
                    }
                    i++;
                }
            }
            // An empty GoTo() sets nothing and fails here.
            if (!hasX && !hasY && !hasZ && !hasToolA && !hasToolB && !hasToolC)
            {
                return (int)parserCmdErrorId.X_Y_Z_ALL_MISSING;
            }
            return (int)parserCmdErrorId.OK;
        }

        /// <summary>
        /// Stores one part and marks it present. Each part may appear once; a repeat returns that
        /// part's own used-twice error and keeps the first value. A tool group accepts only A, B or
        /// C, and a plain group only X, Y or Z. Any other letter, R included, gives BAD_KEYWORD.
        /// </summary>
        private int SetPart(bool isTool, keywordType key, double value)
        {
            if (isTool)
            {
                switch (key)
                {
                    case keywordType.A:
                        if (hasToolA) return (int)parserCmdErrorId.TOOL_A_ARGUMENT_USED_TWICE;
                        hasToolA = true; toolA = value; return 0;
                    case keywordType.B:
                        if (hasToolB) return (int)parserCmdErrorId.TOOL_B_ARGUMENT_USED_TWICE;
                        hasToolB = true; toolB = value; return 0;
                    case keywordType.C:
                        if (hasToolC) return (int)parserCmdErrorId.TOOL_C_ARGUMENT_USED_TWICE;
                        hasToolC = true; toolC = value; return 0;
                }
                return (int)parserCmdErrorId.BAD_KEYWORD;
            }
            switch (key)
            {
                case keywordType.X:
                    if (hasX) return (int)parserCmdErrorId.X_ARGUMENT_USED_TWICE;
                    hasX = true; x = value; return 0;
                case keywordType.Y:
                    if (hasY) return (int)parserCmdErrorId.Y_ARGUMENT_USED_TWICE;
                    hasY = true; y = value; return 0;
                case keywordType.Z:
                    if (hasZ) return (int)parserCmdErrorId.Z_ARGUMENT_USED_TWICE;
                    hasZ = true; z = value; return 0;
            }
            return (int)parserCmdErrorId.BAD_KEYWORD;
        }
    }
}
