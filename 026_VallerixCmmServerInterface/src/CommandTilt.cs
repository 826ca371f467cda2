/*
 * Two tilt commands that each hold plain numeric parameters. The values are filled from
 * constructors, setters or CheckArguments, and getCommandStringT writes them with five decimals in
 * the invariant culture. CheckArguments expects numbers alternating with dollar separators, so the
 * numbers sit at even indexes of argDoubles and the dollars at odd indexes. Each CheckArguments
 * checks the full count and layout before assigning any field, so a rejected list leaves the
 * earlier values in place.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System;
    using System.Globalization;

    /******************
     * class: TiltCenterPartCommand
     * ******************/
    public class TiltCenterPartCommand : Command
    {
        /// <summary>
        /// The first point comes in x, y, z order, followed by the second point. CheckArguments
        /// fills the first point from argDoubles 0, 2 and 4 and the second from 6, 8 and 10.
        /// </summary>
        private Double px1;
        private Double py1;
        private Double pz1;
        private Double px2;
        private Double py2;
        private Double pz2;
        /// <summary>
        /// Last of the seven values, taken from argDoubles index 12 and written last in the command
        /// text.
        /// </summary>
        private Double limit;

        public TiltCenterPartCommand(Int32 tgNum) :
            base(tgNum, tagIdType.CommandTag, commandNameType.TiltCenterPart)
        {
        }

        /// <summary>
        /// Sets every parameter at once. The tag-only constructor leaves all of them at 0.
        /// </summary>
        public TiltCenterPartCommand(
            Int32 tgNum, Double inPx1, Double inPy1, Double inPz1, 
            Double inPx2, Double inPy2, Double inPz2, Double inLimit) :
            base(tgNum, tagIdType.CommandTag, commandNameType.TiltCenterPart)
        {
            px1 = inPx1;
            py1 = inPy1;
            pz1 = inPz1;
            px2 = inPx2;
            py2 = inPy2;
            pz2 = inPz2;
            limit = inLimit;
        }

        ~TiltCenterPartCommand()
        {
        }

        public void setPx1(Double inPx1)
        {
            px1 = inPx1;
        }

        public void setPy1(Double inPy1)
        {
            py1 = inPy1;
        }

        public void setPz1(Double inPz1)
        {
            pz1 = inPz1;
        }

        public void setPx2(Double inPx2)
        {
            px2 = inPx2;
        }

        public void setPy2(Double inPy2)
        {
            py2 = inPy2;
        }

        public void setPz2(Double inPz2)
        {
            pz2 = inPz2;
        }

        public void setLimit(Double inLimit)
        {
            limit = inLimit;
        }

        public Double getPx1()
        {
            return px1;
        }

        public Double getPy1()
        {
            return py1;
        }

        public Double getPz1()
        {
            return pz1;
        }

        public Double getPx2()
        {
            return px2;
        }

        public Double getPy2()
        {
            return py2;
        }

        public Double getPz2()
        {
            return pz2;
        }

        public Double getLimit()
        {
            return limit;
        }

        /// <summary>
        /// Writes all seven values in field order with f5 formatting, so 1 becomes 1.00000. The dot
        /// separator does not depend on the current culture.
        /// </summary>
        public String getCommandStringT(String tagString)
        {
            NumberFormatInfo format = NumberFormatInfo.InvariantInfo;
            String format1 = "{0} TiltCenterPart({1:f5}, {2:f5}, {3:f5}, {4:f5}, {5:f5}, {6:f5}, {7:f5})";

            return String.Format(
                format, format1, tagString, 
                px1, py1, pz1, px2, py2, pz2, limit);
        }

        public override int CheckArguments(
            int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, 
            string[] argStrings, argItemType[] argTypes)
        {
            // Seven numbers with six dollar separators between them make exactly 13 items. Any
            // other count returns code 43 before the type checks run.
            if (argCount != 13)
            {
                return (43);
            }
            else if ((argTypes[0] != argItemType.ARGDOUBLE) || (argTypes[1] != argItemType.ARGDOLLAR) || 
                 (argTypes[2] != argItemType.ARGDOUBLE) || (argTypes[3] != argItemType.ARGDOLLAR) || 
                 (argTypes[4] != argItemType.ARGDOUBLE) || (argTypes[5] != argItemType.ARGDOLLAR) || 
                 (argTypes[6] != argItemType.ARGDOUBLE) || (argTypes[7] != argItemType.ARGDOLLAR) || 
                 (argTypes[8] != argItemType.ARGDOUBLE) || (argTypes[9] != argItemType.ARGDOLLAR) || 
                 (argTypes[10] != argItemType.ARGDOUBLE) || (argTypes[11] != argItemType.ARGDOLLAR) || 
                 (argTypes[12] != argItemType.ARGDOUBLE))
            {
                // Any item out of the number-dollar alternation rejects the whole list, and no
                // field is changed.
                return (Error.ERROR_ARGUMENT_EXPECTING_OTHER_ARGUMENT_TYPE);
            }

            // Fields are assigned only after every check has passed. The values come from the even
            // indexes because the odd ones hold separators.
            px1 = argDoubles[0];
            py1 = argDoubles[2];
            pz1 = argDoubles[4];
            px2 = argDoubles[6];
            py2 = argDoubles[8];
            pz2 = argDoubles[10];
            limit = argDoubles[12];
            return (Error.ERROR_SUCCESS);
        }
    }

    /******************
     * class: TiltPartCommand
     * ******************/
    public class TiltPartCommand : Command
    {
        /// <summary>
        /// CheckArguments fills dx, dy and dz from argDoubles 0, 2 and 4, and fills limit from
        /// index 6.
        /// </summary>
        private Double dx;
        private Double dy;
        private Double dz;
        private Double limit;

        public TiltPartCommand(Int32 tgNum) :
            base(tgNum, tagIdType.CommandTag, commandNameType.TiltPart)
        {
        }

        public TiltPartCommand(
            Int32 tgNum, Double inDx, Double inDy, Double inDz, Double inLimit) :
            base(tgNum, tagIdType.CommandTag, commandNameType.TiltPart)
        {
            dx = inDx;
            dy = inDy;
            dz = inDz;
            limit = inLimit;
        }

        ~TiltPartCommand()
        {
        }

        public void setDx(Double inDx)
        {
            dx = inDx;
        }

        public void setDy(Double inDy)
        {
            dy = inDy;
        }

        public void setDz(Double inDz)
        {
            dz = inDz;
        }

        public void setLimit(Double inLimit)
        {
            limit = inLimit;
        }

        public Double getDx()
        {
            return dx;
        }

        public Double getDy()
        {
            return dy;
        }

        public Double getDz()
        {
            return dz;
        }

        public Double getLimit()
        {
            return limit;
        }

        /// <summary>
        /// For tag T with dx 0, dy 0, dz 1 and limit 0.5, this gives T TiltPart(0.00000, 0.00000,
        /// 1.00000, 0.50000).
        /// </summary>
        public String getCommandStringT(String tagString)
        {
            NumberFormatInfo format = NumberFormatInfo.InvariantInfo;
            String format1 = "{0} TiltPart({1:f5}, {2:f5}, {3:f5}, {4:f5})";

            return String.Format(
                format, format1, tagString, 
                dx, dy, dz, limit);
        }

        public override int CheckArguments(
            int argCount, double[] argDoubles, Tuple<int, Type>[] argKeywords, int argSize, 
            string[] argStrings, argItemType[] argTypes)
        {
            // Four numbers separated by three dollars make 7 items. Other counts return code 41.
            if (argCount != 7)
            {
                return (41);
            }
            else if ((argTypes[0] != argItemType.ARGDOUBLE) || (argTypes[1] != argItemType.ARGDOLLAR) || 
                 (argTypes[2] != argItemType.ARGDOUBLE) || (argTypes[3] != argItemType.ARGDOLLAR) || 
                 (argTypes[4] != argItemType.ARGDOUBLE) || (argTypes[5] != argItemType.ARGDOLLAR) || 
                 (argTypes[6] != argItemType.ARGDOUBLE))
            {
                return (Error.ERROR_ARGUMENT_EXPECTING_OTHER_ARGUMENT_TYPE);
            }

            // Reached only when all seven items have the expected types, so an earlier failure
            // leaves these fields as they were.
            dx = argDoubles[0];
            dy = argDoubles[2];
            dz = argDoubles[4];
            limit = argDoubles[6];
            return (Error.ERROR_SUCCESS);
        }
    }
}
