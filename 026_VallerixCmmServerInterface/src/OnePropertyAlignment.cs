/*
 * Represents a tool alignment property as one direction vector plus an optional second one, each
 * held as three doubles. The has2 flag decides whether the second vector is written when the
 * property is turned back into command text.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

namespace Vallerix.Cmm.Server.Interface
{
    public class OnePropertyAlignment : OneProperty
    {
        /// <summary>
        /// Components of the first vector. They start at 0 when only the name constructor is used.
        /// </summary>
        private double i1;
        private double j1;
        private double k1;
        private double i2;
        private double j2;
        private double k2;
        /// <summary>
        /// When false, ToString leaves out i2, j2 and k2 even if they were set.
        /// </summary>
        private bool has2;

        public OnePropertyAlignment(List<String> inName)
            : base(inName)
        {
        }

        public OnePropertyAlignment(List<String> inName, double inI1, double inJ1, double inK1,
                                    double inI2, double inJ2, double inK2, bool inHas2)
            : this(inName)
        {
            i1 = inI1;
            j1 = inJ1;
            k1 = inK1;
            i2 = inI2;
            j2 = inJ2;
            k2 = inK2;
            has2 = inHas2;
        }
        
        ~OnePropertyAlignment()
        {
        }

        public void setI1(double inI1) { i1 = inI1; }
        public void setJ1(double inJ1) { j1 = inJ1; }
        public void setK1(double inK1) { k1 = inK1; }
        public void setI2(double inI2) { i2 = inI2; }
        public void setJ2(double inJ2) { j2 = inJ2; }
        public void setK2(double inK2) { k2 = inK2; }
        public void setHas2(bool inHas2) { has2 = inHas2; }

        public double getI1() { return i1; }
        public double getJ1() { return j1; }
        public double getK1() { return k1; }
        public double getI2() { return i2; }
        public double getJ2() { return j2; }
        public double getK2() { return k2; }
        public bool getHas2() { return has2; }

        /// <summary>
        /// Ignores the base class's keys and data and always writes the fixed "Tool.Alignment"
        /// prefix, with five decimals in invariant culture. Example: i1=0, j1=0, k1=1 with has2
        /// false gives "Tool.Alignment(0.00000, 0.00000, 1.00000)".
        /// </summary>
        public override String ToString()
        {
            String s = "";
            s = String.Format(CultureInfo.InvariantCulture, "Tool.Alignment({0:f5}, {1:f5}, {2:f5}", i1, j1, k1);
            if (has2)
            {
                s += String.Format(CultureInfo.InvariantCulture, ", {0:f5}, {1:f5}, {2:f5}", i2, j2, k2 );
            }
            s += ")";

            return s;
        }       
    }
}
