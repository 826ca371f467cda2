/*
 * Defines Tag, which pairs a number with a command-or-event kind and formats it as a tag string,
 * and TargetVector, a three-component direction that records whether it was ever set. Tag's ==,
 * Equals and GetHashCode all compare number and kind, so two tags built separately with the same
 * values match. A command name can pick the kind: five event-style names give an event tag and
 * every other name gives a command tag. getTagString returns null when the number is out of range
 * for its kind, so callers must check for null.
 */
using System;
using System.Globalization;

namespace Vallerix.Cmm.Server.Interface
{
	//////////////////////////////////////////////
	//
	// Class:      Tag
	// Description:
	//       This class contains the tag number and the tag type
	//////////////////////////////////////////////

	[Serializable()]public class Tag : IDisposable
	{
		private int tagNumber;
        public int TagNumber
        {
            get { return tagNumber; }
            set { tagNumber = value; }
        }
        /// <summary>
        /// The reference check covers both-null and same-instance. The casts to object in the next
        /// check keep this operator from calling itself.
        /// </summary>
        public static bool operator==(Tag a, Tag b)
        {
            // If both are null, or both are same instance, return true.
            if (System.Object.ReferenceEquals(a, b))
            {
                return true;
            }
            // If one is null, but not both, return false.
            if (((object)a == null) || ((object)b == null))
            {
                return false;
            }
            // Uses the same field test as both Equals overloads, so all three agree.
            return ((a.getTagNumber() == b.getTagNumber()) && (a.getTagType() == b.getTagType()));
        }
        public static bool operator!=(Tag a, Tag b)
        {
            return !(a == b);
        }
        private tagIdType tagType = tagIdType.EventTag;
        public tagIdType TagType
        {
            get { return tagType; }
            set { tagType = value; }
        }
        public override bool Equals(object obj)
        {
            // If parameter is null return false.
            if (obj == null)
            {
                return false;
            }
            // If parameter cannot be cast to Tag return false.
            Tag p = obj as Tag;
            if ((object)p == null)
            {
                return false;
            }
            // Return true if the fields match:
            return (tagNumber == p.getTagNumber()) && (tagType == p.getTagType());
        }
        /// <summary>
        /// The typed overload skips the cast and applies the same number-and-kind test.
        /// </summary>
        public bool Equals(Tag b)
        {
            // If parameter is null return false:
            if ((object)b == null)
            {
                return false;
            }
            // Return true if the fields match:
            return (tagNumber == b.getTagNumber()) && (tagType == b.getTagType());
        }
        public override int GetHashCode()
        {
            // Each kind is offset by a multiple of 100000; for example, number 42 with a kind
            // value of 1 hashes to 100042.
            return tagNumber + ((int)tagType * 100000);
        }

		// Constructor(s)
		public Tag()
		{
        }
        /// <summary>
        /// The kind comes from the command name through setTagType, not from the caller.
        /// </summary>
        public Tag(int inTagNumber, commandNameType id)
		{
			tagNumber = inTagNumber;
			setTagType(id);
		}
		public Tag(int inTagNumber, tagIdType inTagType)
		{
			tagNumber = inTagNumber;
			tagType = inTagType;
		}

		// Destructor
		~Tag()
		{
		}

		// Public Mutators
		public void setTagNumber(int inTagNumber)
		{
			tagNumber = inTagNumber;
		}
		public void setTagType(tagIdType inTagType)
		{
			tagType = inTagType;
		}
		public void setTagType(commandNameType commandName)
		{
			// Null, AbortE, GetErrStatusE, GetPropE and OnMoveReportE map to an event tag. Every
			// other name, including values outside the enum, maps to a command tag.
			switch(commandName) 
			{
				case commandNameType.Null:
					tagType = tagIdType.EventTag;
					break;
				case commandNameType.AbortE:
					tagType = tagIdType.EventTag;
					break;
				case commandNameType.GetErrStatusE:
					tagType = tagIdType.EventTag;
					break;
				case commandNameType.GetPropE:
					tagType = tagIdType.EventTag;
					break;
				case commandNameType.OnMoveReportE:
					tagType = tagIdType.EventTag;
					break;
				default:
					tagType = tagIdType.CommandTag;
					break;
			}
		}

		// Public Acceessors
		public int getTagNumber()
		{
			return tagNumber;
		}
		public tagIdType getTagType()
		{
			return tagType;
		}
		public string getTagString()
		{
            // r stays null on every rejected case, which is the method's failure result.
            string r = null;

			if (tagType == tagIdType.CommandTag) 
			{
				// Command tags accept 1 to 99999 and are padded to five digits, so 42 becomes
				// "00042". Zero and larger numbers give null.
				if ((tagNumber > 0) && (tagNumber < 100000))
				{
					// r is still null here, and appending to a null string yields only the
					// formatted text.
					r += string.Format(NumberFormatInfo.InvariantInfo, "{0:d5}", tagNumber);
				}
				else
				{
					r = null;
				}
			}
			else if (tagType == tagIdType.EventTag) 
			{
				// Event tags check only the upper bound, so 7 becomes "E0007" and 10000 or more
				// gives null.
				if (tagNumber < 10000)
				{
					r += string.Format(NumberFormatInfo.InvariantInfo, "E{0:d4}", tagNumber);
				}
				else
				{
					r = null;
				}
			}
			else
			{
				// Any other kind has no string form.
				r = null;
			}
			return r;
		}
        //////////////////////////////////////////////
        //
        // Function:    Dispose
        //
        //////////////////////////////////////////////

        public void Dispose()
        {
        }
    }

    public class TargetVector
    {
        // Private Members
        private bool isSet;
        /// <summary>
        /// There are always three slots, and the constructors and setters fill all of them at once.
        /// </summary>
        private double[] value = new double[3];

        // Constructor(s)
        public TargetVector()
        {
            // The slots stay zero, so the getters and length still work, but hasData reports
            // false.
            isSet = false;
        }
        public TargetVector(double i, double j, double k)
        {
            value[0] = i;
            value[1] = j;
            value[2] = k;
            isSet = true;
        }
        public TargetVector(double[] ijk)
        {
            // The input is read at the vectorIJKType positions, so an array too short for those
            // indices throws.
            value[0] = ijk[(int)vectorIJKType.I];
            value[1] = ijk[(int)vectorIJKType.J];
            value[2] = ijk[(int)vectorIJKType.K];
            isSet = true;
        }

        // Destructor
        ~TargetVector()
        {
        }

        // Public Mutators
        public void setValues(double i, double j, double k)
        {
            value[0] = i;
            value[1] = j;
            value[2] = k;
            isSet = true;
        }
        public void setValues(double[] ijk)
        {
            value[0] = ijk[(int)vectorIJKType.I];
            value[1] = ijk[(int)vectorIJKType.J];
            value[2] = ijk[(int)vectorIJKType.K];
            isSet = true;
        }

        // Public Acceessors
        public double getI()
        {
            return (value[(int)vectorIJKType.I]);
        }
        public double getJ()
        {
            return (value[(int)vectorIJKType.J]);
        }
        public double getK()
        {
            return (value[(int)vectorIJKType.K]);
        }
        public double length()
        {
            // This is the Euclidean norm; for example, components 3, 4 and 0 give 5. It is
            // computed whether or not the vector was set.
            return (System.Math.Sqrt((value[0] * value[0]) + (value[1] * value[1]) + (value[2] * value[2])));
        }
        public bool hasData()
        {
            return (isSet);
        }
        public string getVectorString()
        {
            if (isSet == true)
            {
                // Nine decimals with invariant culture, so 0.5 always prints as "0.500000000"
                // whatever the local decimal mark.
                return (string.Format(NumberFormatInfo.InvariantInfo, "{0:f9},{1:f9},{2:f9}", value[(int)vectorIJKType.I], value[(int)vectorIJKType.J], value[(int)vectorIJKType.K]));
            }
            else
            {
                // An unset vector gives null rather than zeros, so callers can tell "no vector"
                // from a zero vector.
                return (null);
            }
        }
    }
}
