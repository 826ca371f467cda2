using System;
using System.Xml;	// Need to add reference to Xml object

namespace Vallerix.Cmm.Server.Interface
{
    using System;
    using System.Globalization;

    /// <summary>
    /// Reply carrying scan results as a flat list of doubles, sent under a command tag.
    /// </summary>
    public class ScanResponse : Response
    {
        /// <summary>
        /// Printing and comparing use dataSize, not data.Length.
        /// </summary>
        private int dataSize;
        private double[] data;

        /// <summary>
        /// Different sizes are unequal. With equal sizes every value is compared exactly, with no
        /// tolerance.
        /// </summary>
        public static bool operator ==(ScanResponse a, ScanResponse b)	// equal is defined if all the variables are the same
        {
            if (((Response)a) != ((Response)b))
                return false;
            if ((object)a == null || (object)b == null)
                return (object)a == (object)b;
            if (a.getDataSize() == b.getDataSize())
            {
                double[] datA = a.getData();
                double[] datB = b.getData();

                for (int i = 0; i < a.getDataSize(); i++)
                {
                    if (datA[i] != datB[i])
                        return false;
                }
            }
            else
                return false;
            return true;
        }

        // abstract differences to operator !=
        public static bool operator !=(ScanResponse a, ScanResponse b)
        {
            return !(a == b);
        }

        // For an object to compare to
        public override bool Equals(Object obj)
        {	// if base does not think the parameter pair up then reject
            if (!base.Equals(obj))
                return false;

            ScanResponse b = obj as ScanResponse;
            if ((object)b == null)
                return false;

            if (getDataSize() == b.getDataSize())
            {
                double[] datA = getData();
                double[] datB = b.getData();

                for (int i = 0; i < getDataSize(); i++)
                {
                    if (datA[i] != datB[i])
                        return false;
                }
            }
            else
                return false;
            return true;
        }

        // Compare one to another
        public bool Equals(ScanResponse b)
        {
            if (!base.Equals((Response)b))
                return false;

            if (getDataSize() == b.getDataSize())
            {
                double[] datA = getData();
                double[] datB = b.getData();

                for (int i = 0; i < getDataSize(); i++)
                {
                    if (datA[i] != datB[i])
                        return false;
                }
            }
            else
                return false;
            return true;
        }

        // allows use in hash table and dictionaries
        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        /// <summary>
        /// constructor - to set the base object, and inititalize members
        /// </summary>
        /// <param name="inTagNumber">tag to identify the command</param>
        public ScanResponse(int inTagNumber) : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataScan)
        {
            dataSize = 0;	// initialize
            data = null;
        }
        /// <summary>
        /// constructor - to set the base object, as well as any response class members
        /// </summary>
        /// <param name="inTagNumber">tag to identify the command</param>
        /// <param name="inDataSize">size of the supplied data list</param>
        /// <param name="inData">the data members being returned for the scan</param>
        public ScanResponse(int inTagNumber, int inDataSize, double[] inData) : base (inTagNumber, tagIdType.CommandTag, responseNameType.DataScan)
        {
            // The values are copied into a new array, so later changes to the caller's array do
            // not reach the reply. A null array or a size of zero or less leaves the scan empty.
            // inDataSize must not exceed inData.Length, or the copy throws
            // IndexOutOfRangeException.
            if ((inData != null) && (inDataSize > 0))
            {
                dataSize = inDataSize;
                data = new double[inDataSize];
                for (int i = 0; i < inDataSize; i++)
                    data[i] = inData[i];
            }
            else
            {
                dataSize = 0;
                data = null;
            }

        }
        ~ScanResponse() 
        { }
        /// <summary>
        /// Changes only the count, not the array. Printing reads that many entries, so the count
        /// must stay within the array length.
        /// </summary>
        public void setDataSize(int inDataSize) { dataSize = inDataSize; }
        public void setData(int inDataSize, double[] inData)
        {	// add a set of values to the scan results data
            data = null;    // clear out existing list

            if ((inData != null) && (inDataSize > 0))
            {
                dataSize = inDataSize;
                data = new double[inDataSize];
                for (int i = 0; i < inDataSize; i++)
                    data[i] = inData[i];
            }
            else
            {
                dataSize = 0;
                data = null;
            }
        }
        private int getDataSize() { return dataSize;}
        public double[] getData() { return data;}

        /// <summary>
        /// gets the response string for the scan response
        /// </summary>
        protected override string getResponseStringT(string tagString)
        {
            NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
            string inString = string.Format(nfi, "{0} # ", tagString);
            int i;
            // Values are separated by commas with no spaces, 5 decimals each. For example, 1.5 and
            // 2 give "1.50000,2.00000". An empty scan prints only the tag and " # ".
            for (i = 0; i < dataSize; i++)
            {
                if (i > 0)
                    inString += ",";
                inString += string.Format(nfi, "{0:f5}", data[i]);
            }
            return inString;
        }

    }
}
