/*
 * GetCommand records which of R, X, Y, Z, Tool.A, Tool.B and Tool.C a Get request names, as seven
 * flags. CheckArguments sets those flags by walking the parser's parallel token arrays: argTypes
 * gives each token's kind, and argKeywords gives keyword ids with their enum type. It returns a
 * parser error number, or OK. getCommandStringT turns the flags back into request text.
 * CsyTransformCommand only stores a context number, a coordinate system and an X/Y/Z point, with a
 * presence flag for each axis.
 */
using System;
using System.Globalization;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// Get(R(), X(), Y(), Z(), Tool.A(), Tool.B(), Tool.C()): asks for the parts named.
    /// </summary>
    public class GetCommand : Command
    {
        /// <summary>
        /// These flags are set either by the full constructor or by CheckArguments. CheckArguments
        /// treats a flag that is already true as a repeat, so parse into a command built with the
        /// tag-only constructor.
        /// </summary>
        private bool hasR, hasX, hasY, hasZ, hasToolA, hasToolB, hasToolC;

        public GetCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.Get) { }

        public GetCommand(int tgNum, bool inHasR, bool inHasX, bool inHasY, bool inHasZ, bool inHasToolA, bool inHasToolB, bool inHasToolC)
            : this(tgNum)
        {
            hasR = inHasR; hasX = inHasX; hasY = inHasY; hasZ = inHasZ;
            hasToolA = inHasToolA; hasToolB = inHasToolB; hasToolC = inHasToolC;
        }

        public bool getHasR() { return hasR; }
        public bool getHasX() { return hasX; }
        public bool getHasY() { return hasY; }
        public bool getHasZ() { return hasZ; }
        public bool getHasToolA() { return hasToolA; }
        public bool getHasToolB() { return hasToolB; }
        public bool getHasToolC() { return hasToolC; }

        public string getCommandStringT(string tagString)
        {
            return string.Format(NumberFormatInfo.InvariantInfo, "{0} Get(", tagString) +
                printLikeGet(hasR, hasX, hasY, hasZ, hasToolA, hasToolB, hasToolC);
        }

        public override int CheckArguments(int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords,
            int argSize, String[] argStrings, argItemType[] argTypes)
        {
            // i always points at the first token of the next group. For Tool.A(), X() the tokens
            // are: 0-4 Tool . A ( ), 5 a comma, and 6-8 X ( ). The Tool group moves i to 2 and the
            // parens are read at 3 and 4, leaving i at 5. The comma takes it to 6, and the X group
            // ends it at 9, equal to argCount.
            int i = 0;
            while (i < argCount)
            {
                if (argTypes[i] != argItemType.ARGKEYWORD)
                {
                    return (int)parserCmdErrorId.BAD_ARGUMENTS;
                }
                // Tool is matched by both its id and its enum type, because an id alone does not
                // say which keyword enum it belongs to.
                bool isTool = argKeywords[i].Item1 == (int)keywordType.TOOL && argKeywords[i].Item2 == typeof(otherKeyType);
                if (isTool)
                {
                    // A tool prefix needs three tokens: Tool, a dot and a keyword. Stepping i by
                    // two leaves it on the keyword after the dot, so the rest of the loop handles
                    // Tool.A much like A.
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
                // Get parts carry no value, so the keyword must be followed directly by an open
                // and a close paren. Running out of tokens gives the same error.
                if (i + 2 >= argCount || argTypes[i + 1] != argItemType.ARGPARENOPN || argTypes[i + 2] != argItemType.ARGPARENCLS)
                {
                    return (int)parserCmdErrorId.ARGUMENT_MUST_END_WITH_EMPTY_PARENTHESES;
                }
                keywordType key = (keywordType)argKeywords[i].Item1;
                bool twice;
                if (isTool)
                {
                    // The repeat test reads the flag before it is set below. A letter other than
                    // A, B or C after Tool returns BAD_KEYWORD, but only after the paren check has
                    // passed.
                    twice = key == keywordType.A ? hasToolA : key == keywordType.B ? hasToolB : key == keywordType.C ? hasToolC : false;
                    if (key != keywordType.A && key != keywordType.B && key != keywordType.C) return (int)parserCmdErrorId.BAD_KEYWORD;
                    hasToolA |= key == keywordType.A; hasToolB |= key == keywordType.B; hasToolC |= key == keywordType.C;
                }
                else
                {
                    // An axis keyword other than R, X, Y or Z likewise gives BAD_KEYWORD.
                    twice = key == keywordType.R ? hasR : key == keywordType.X ? hasX : key == keywordType.Y ? hasY : key == keywordType.Z ? hasZ : false;
                    if (key != keywordType.R && key != keywordType.X && key != keywordType.Y && key != keywordType.Z) return (int)parserCmdErrorId.BAD_KEYWORD;
                    hasR |= key == keywordType.R; hasX |= key == keywordType.X; hasY |= key == keywordType.Y; hasZ |= key == keywordType.Z;
                }
                // Flags set by earlier groups are not cleared when an error returns.
                if (twice)
                {
                    return (int)parserCmdErrorId.ARGUMENT_USED_TWICE;
                }
                i += 3;
                if (i < argCount)
                {
                    // A comma must separate groups and cannot be the last token, so Get(X(),)
                    // fails here.
                    if (argTypes[i] != argItemType.ARGCOMMA || i + 1 == argCount)
                    {
                        return (int)parserCmdErrorId.BAD_ARGUMENTS;
                    }
                    i++;
                }
            }
            // An empty Get() sets no flag and fails as too few arguments.
            if (!hasR && !hasX && !hasY && !hasZ && !hasToolA && !hasToolB && !hasToolC)
            {
                return (int)parserCmdErrorId.TOO_FEW_ARGUMENTS;
            }
            return (int)parserCmdErrorId.OK;
        }
    }

    /// <summary>
    /// Built by the server to carry a point from one coordinate system into another; context says
    /// what the point is (a sphere centre, a tool offset, an alignment).
    /// </summary>
    public class CsyTransformCommand : Command
    {
        private int context;
        private global::Vallerix.Cmm.Server.Interface.coordSysType coordSys;
        private bool hasX, hasY, hasZ;
        private double x, y, z;

        public CsyTransformCommand(int tgNum) : base(tgNum, tagIdType.CommandTag, commandNameType.CsyTransform) { }

        public CsyTransformCommand(int tgNum, int inContext, global::Vallerix.Cmm.Server.Interface.coordSysType inCoordSys, bool inHasX, bool inHasY, bool inHasZ, double inX, double inY, double inZ)
            : this(tgNum)
        {
            context = inContext; coordSys = inCoordSys;
            hasX = inHasX; hasY = inHasY; hasZ = inHasZ;
            x = inX; y = inY; z = inZ;
        }

        /// <summary>
        /// Context and coordinate system have no setters; only the point and its flags can change
        /// after construction.
        /// </summary>
        public int getContext() { return context; }
        public global::Vallerix.Cmm.Server.Interface.coordSysType getCoordSys() { return coordSys; }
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
    }
}
