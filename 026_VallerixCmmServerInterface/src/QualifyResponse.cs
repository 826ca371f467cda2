/*
 * Holds the result of a tool qualification and renders it as one response line made of an optional
 * sigma, an optional three-value tool offset and two optional coefficient lists. Each part is
 * printed only when it has been set, so the one-argument constructor plus the setters can build a
 * partial response, while the full constructor sets every part. The coefficient arrays are kept by
 * reference, not copied.
 */
using System.Xml;	// Need to add reference to Xml object

namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;
	/// <summary>
	/// response object for the qualify command
	/// </summary>
	public class QualifyResponse : Response
	{
		/// <summary>
		/// Tells whether sigma is printed; unlike the other parts, absence cannot be read from the
		/// value, since 0.0 is a valid sigma.
		/// </summary>
		bool hasSigma;
        double sigma;
        /// <summary>
        /// Null until a tool offset is set; once set it always holds exactly three values in I, J,
        /// K order.
        /// </summary>
        double[] offset;
        double[] machineCoefficients;
        double[] compensationCoefficients;

		public QualifyResponse(int tgNum) : base(tgNum, tagIdType.CommandTag, responseNameType.DataQualify) {}

		public QualifyResponse(int tgNum, double inSigma, 
			double inToolOffsetI, double inToolOffsetJ, double inToolOffsetK,
			double[] inMachineCoefficients, double[] inCompensationCoefficients) : this(tgNum)
		{
            hasSigma = true;
            sigma = inSigma;
            offset = new double[3];
            offset[0] = inToolOffsetI;
            offset[1] = inToolOffsetJ;
            offset[2] = inToolOffsetK;

            // Stores the caller's arrays themselves, so any later change the caller makes to them
            // shows up in the response text.
            machineCoefficients = inMachineCoefficients;
            compensationCoefficients = inCompensationCoefficients;
        }
		~QualifyResponse()
		{}

		public void setSigma(double inSigma)
		{
            hasSigma = true;
            sigma = inSigma;
		}

		public void setToolOffset(double inToolOffsetI, double inToolOffsetJ, double inToolOffsetK)
		{
            offset = new double[3];
            offset[0] = inToolOffsetI;
            offset[1] = inToolOffsetJ;
            offset[2] = inToolOffsetK;
		}

		public void setToolMachineCoefficients(double[] inMachineCoefficients)
		{
            machineCoefficients = inMachineCoefficients;
		}

		public void setToolCompensationCoefficients(double[] inCompensationCoefficients)
		{
            compensationCoefficients = inCompensationCoefficients;
		}

		public bool getHasSigma() { return hasSigma; }

		public double getSigma() { return sigma; }

		public double getToolOffsetI()
		{
            // Returns 0.0 when no offset has been set, which looks the same as a real zero offset.
            if (offset != null)
                return offset[0];
            return 0.0;
		}

		public double getToolOffsetJ()
		{
            if (offset != null)
                return offset[1];
            return 0.0;
		}

		public double getToolOffsetK()
		{
            if (offset != null)
                return offset[2];
            return 0.0;
		}

		public double[] getToolMachineCoefficients() { return machineCoefficients; }

		public double[] getToolCompensationCoefficients() { return compensationCoefficients; }

	
		/// <summary>
		/// gets the reponse string for the qualify response
		/// </summary>
		protected override string getResponseStringT(string tagString)
		{
			NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
            string retString = string.Format(nfi, "{0} # ", tagString);
            if (hasSigma)
            {
                retString += string.Format(nfi, "Sigma({0:f6})", sigma);
            }
			
			// Each optional part after sigma starts with its own ", " separator, so parts are
			// appended in a fixed order: sigma, offset, machine coefficients, compensation
			// coefficients.
			if (offset != null)
			{
                 retString += string.Format(nfi, ", Tool.Qualification.Offset({0:f6}, {1:f6}, {2:f6})", offset[0], offset[1], offset[2]);
			}
			

			if (machineCoefficients != null)
			{
				// Regular maching coefficients
				bool fFirst = false;
				// fFirst starts false and turns true after the first value, so a comma goes before
				// every value except the first; for example {1.5, 2} prints
				// MachineCoefficients(1.500000, 2.000000), and an empty array prints
				// MachineCoefficients().
				retString += ", Tool.Qualification.MachineCoefficients(";
				foreach (double d in machineCoefficients){
				  double value = d;
                  if (fFirst)  retString += ", ";
                  fFirst = true;
                  retString += string.Format(nfi, "{0:f6}", value);
                }
				retString +=")";
			}
			if (compensationCoefficients != null)
			{
				// Compensation coefficients
				bool fFirst = false;
				// Same comma handling as the machine list; each value uses six decimals with the
				// invariant culture, so the decimal mark is always a dot.
				retString += ", Tool.Qualification.CompensationCoefficients(";
				foreach (double d in compensationCoefficients)
				{
				   double value = d;
                   if (fFirst)  retString += ", ";
                   fFirst = true;
                   retString += string.Format(nfi, "{0:f6}", value);
				}
				retString +=")";
			}

			return retString;
		}
	}
}
