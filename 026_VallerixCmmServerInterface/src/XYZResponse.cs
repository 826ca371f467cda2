/*
 * The base for replies that report a position: R, X, Y, Z and tool values A, B, C, each paired
 * with a has flag that says whether the value is present. Subclasses format their own prefix and
 * call getResponseStringEnd to append the present fields in a fixed order. Equality checks the
 * Response part first and then every flag and value, while the hash stays the base one.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System;
    using System.Globalization;

    public class XYZResponse : Response
    {
        /// <summary>
        /// Presence flags: a value is written only when its flag is true, and the flags also take
        /// part in equality.
        /// </summary>
        private bool hasR;
        private bool hasToolA;
        private bool hasToolB;
        private bool hasToolC;
        private bool hasX;
        private bool hasY;
        private bool hasZ;
        /// <summary>
        /// Each value is kept even when its flag is false, and equality compares it either way.
        /// </summary>
        private double r;
        private double toolA;
        private double toolB;
        private double toolC;
        private double x;
        private double y;
        private double z;

        /// <summary>
        /// Runs the comparison defined for Response first; if that fails, the result is false
        /// whatever the fields hold. After that, a null on either side counts as equal only when
        /// both are null, which also keeps the getter calls below from running on null.
        /// </summary>
        public static bool operator ==(XYZResponse a, XYZResponse b)
        {
            if (!((Response) a ==(Response) b))
            {
                return false;
            }
            if (((object) a == null) || ((object) b == null))
            {
                return ((object) a == (object) b);
            }
            // Compares every flag and every value, including values whose flag is false. Doubles
            // use exact ==, so 0.1+0.2 and 0.3 differ and NaN never matches itself.
            return (((((((a.getHasR() == b.getHasR()) && (a.getHasToolA() == b.getHasToolA())) && (a.getHasToolB() == b.getHasToolB())) && ((a.getHasToolC() == b.getHasToolC()) && (a.getHasX() == b.getHasX()))) && ((a.getHasY() == b.getHasY()) && (a.getHasZ() == b.getHasZ()))) && (((a.getR() == b.getR()) && (a.getToolA() == b.getToolA())) && ((a.getToolB() == b.getToolB()) && (a.getToolC() == b.getToolC())))) && ((a.getX() == b.getX()) && ((a.getY() == b.getY()) && (a.getZ() == b.getZ()))));
        }

        /// <summary>
        /// Defined as the negation of ==, so the two operators always agree.
        /// </summary>
        public static bool operator !=(XYZResponse a, XYZResponse b)
        {
            return !(a == b);
        }

        /// <summary>
        /// Checks base equality first; the as cast then gives null for anything that is not an
        /// XYZResponse, which counts as not equal.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (!base.Equals(obj))
            {
                return false;
            }
            XYZResponse xr = obj as XYZResponse;
            if ((object) xr == null)
            {
                return false;
            }
            return (((((((this.getHasR() == xr.getHasR()) && (this.getHasToolA() == xr.getHasToolA())) && (this.getHasToolB() == xr.getHasToolB())) && ((this.getHasToolC() == xr.getHasToolC()) && (this.getHasX() == xr.getHasX()))) && ((this.getHasY() == xr.getHasY()) && (this.getHasZ() == xr.getHasZ()))) && (((this.getR() == xr.getR()) && (this.getToolA() == xr.getToolA())) && ((this.getToolB() == xr.getToolB()) && (this.getToolC() == xr.getToolC())))) && ((this.getX() == xr.getX()) && ((this.getY() == xr.getY()) && (this.getZ() == xr.getZ()))));
        }

        /// <summary>
        /// A typed overload with the same field checks as Equals(object), but with no type test
        /// because b is already an XYZResponse.
        /// </summary>
        public bool Equals(XYZResponse b)
        {
            if (!base.Equals((Response) b))
            {
                return false;
            }
            return (((((((this.getHasR() == b.getHasR()) && (this.getHasToolA() == b.getHasToolA())) && (this.getHasToolB() == b.getHasToolB())) && ((this.getHasToolC() == b.getHasToolC()) && (this.getHasX() == b.getHasX()))) && ((this.getHasY() == b.getHasY()) && (this.getHasZ() == b.getHasZ()))) && (((this.getR() == b.getR()) && (this.getToolA() == b.getToolA())) && ((this.getToolB() == b.getToolB()) && (this.getToolC() == b.getToolC())))) && ((this.getX() == b.getX()) && ((this.getY() == b.getY()) && (this.getZ() == b.getZ()))));
        }

        /// <summary>
        /// Reuses the base hash and ignores the position fields, so objects that differ only in
        /// those fields hash alike.
        /// </summary>
        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        /// <summary>
        /// Leaves every flag false and every value 0.0, so getResponseStringEnd returns null until
        /// the setters mark fields present.
        /// </summary>
        public XYZResponse(int inTagNumber, tagIdType inTagType, responseNameType inResponseName) : base(inTagNumber, inTagType, inResponseName)
        {
        }

        /// <summary>
        /// Flags and values arrive as two separate lists; each flag decides whether the value in
        /// the same position of the second list is written.
        /// </summary>
        public XYZResponse(int inTagNumber, tagIdType inTagType, responseNameType inResponseName, bool inHasR, bool inHasToolA, bool inHasToolB, bool inHasToolC, bool inHasX, bool inHasY, bool inHasZ, double inR, double inToolA, double inToolB, double inToolC, double inX, double inY, double inZ) : base(inTagNumber, inTagType, inResponseName)
        {
            this.hasR = inHasR;
            this.hasToolA = inHasToolA;
            this.hasToolB = inHasToolB;
            this.hasToolC = inHasToolC;
            this.hasX = inHasX;
            this.hasY = inHasY;
            this.hasZ = inHasZ;
            this.r = inR;
            this.toolA = inToolA;
            this.toolB = inToolB;
            this.toolC = inToolC;
            this.x = inX;
            this.y = inY;
            this.z = inZ;
        }

         ~XYZResponse()
        {
        }

        public void setHasR(bool inHasR)
        {
            this.hasR = inHasR;
        }

        public void setHasToolA(bool inHasToolA)
        {
            this.hasToolA = inHasToolA;
        }

        public void setHasToolB(bool inHasToolB)
        {
            this.hasToolB = inHasToolB;
        }

        public void setHasToolC(bool inHasToolC)
        {
            this.hasToolC = inHasToolC;
        }

        public void setHasX(bool inHasX)
        {
            this.hasX = inHasX;
        }

        public void setHasY(bool inHasY)
        {
            this.hasY = inHasY;
        }

        public void setHasZ(bool inHasZ)
        {
            this.hasZ = inHasZ;
        }

        public void setR(double inR)
        {
            this.r = inR;
        }

        public void setToolA(double inToolA)
        {
            this.toolA = inToolA;
        }

        public void setToolB(double inToolB)
        {
            this.toolB = inToolB;
        }

        public void setToolC(double inToolC)
        {
            this.toolC = inToolC;
        }

        public void setX(double inX)
        {
            this.x = inX;
        }

        public void setY(double inY)
        {
            this.y = inY;
        }

        public void setZ(double inZ)
        {
            this.z = inZ;
        }

        public bool getHasR()
        {
            return this.hasR;
        }

        public bool getHasToolA()
        {
            return this.hasToolA;
        }

        public bool getHasToolB()
        {
            return this.hasToolB;
        }

        public bool getHasToolC()
        {
            return this.hasToolC;
        }

        public bool getHasX()
        {
            return this.hasX;
        }

        public bool getHasY()
        {
            return this.hasY;
        }

        public bool getHasZ()
        {
            return this.hasZ;
        }

        public double getR()
        {
            return this.r;
        }

        public double getToolA()
        {
            return this.toolA;
        }

        public double getToolB()
        {
            return this.toolB;
        }

        public double getToolC()
        {
            return this.toolC;
        }

        public double getX()
        {
            return this.x;
        }

        public double getY()
        {
            return this.y;
        }

        public double getZ()
        {
            return this.z;
        }

        /// <summary>
        /// Builds the list in the order R, X, Y, Z, Tool.A, Tool.B, Tool.C, however the fields were
        /// set. retStr starts null so the first present field gets no leading comma; C# treats a
        /// null operand of + as empty text. Returns null when no flag is set.
        /// </summary>
        public string getResponseStringEnd(bool closeParen)
        {
            string retStr = null;
            if (this.hasR)
            {
                // Each block adds the separator only when something comes before it, so the list
                // never starts or ends with a comma.
                if (retStr != null)
                {
                    retStr = retStr + ", ";
                }
                // R and the coordinates get six decimals with the invariant '.', so r=2 gives
                // R(2.000000).
                retStr = retStr + string.Format(NumberFormatInfo.InvariantInfo, "R({0:f6})", new object[] { this.r });
            }
            if (this.hasX)
            {
                if (retStr != null)
                {
                    retStr = retStr + ", ";
                }
                retStr = retStr + string.Format(NumberFormatInfo.InvariantInfo, "X({0:f6})", new object[] { this.x });
            }
            if (this.hasY)
            {
                if (retStr != null)
                {
                    retStr = retStr + ", ";
                }
                retStr = retStr + string.Format(NumberFormatInfo.InvariantInfo, "Y({0:f6})", new object[] { this.y });
            }
            if (this.hasZ)
            {
                if (retStr != null)
                {
                    retStr = retStr + ", ";
                }
                retStr = retStr + string.Format(NumberFormatInfo.InvariantInfo, "Z({0:f6})", new object[] { this.z });
            }
            if (this.hasToolA)
            {
                if (retStr != null)
                {
                    retStr = retStr + ", ";
                }
                // The tool values get two decimals, so 45 gives Tool.A(45.00).
                retStr = retStr + string.Format(NumberFormatInfo.InvariantInfo, "Tool.A({0:f2})", new object[] { this.toolA });
            }
            if (this.hasToolB)
            {
                if (retStr != null)
                {
                    retStr = retStr + ", ";
                }
                retStr = retStr + string.Format(NumberFormatInfo.InvariantInfo, "Tool.B({0:f2})", new object[] { this.toolB });
            }
            if (this.hasToolC)
            {
                if (retStr != null)
                {
                    retStr = retStr + ", ";
                }
                retStr = retStr + string.Format(NumberFormatInfo.InvariantInfo, "Tool.C({0:f2})", new object[] { this.toolC });
            }
            // The parenthesis is added only when something was written, so with no fields the
            // result stays null even if closeParen is true. With hasX and hasZ set, x=1 and z=-2.5
            // give X(1.000000), Z(-2.500000)).
            if ((retStr != null) && closeParen)
            {
                retStr = retStr + ")";
            }
            return retStr;
        }
    }
}
