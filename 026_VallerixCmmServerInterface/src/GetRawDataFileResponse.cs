using System;
using System.Xml;	// Need to add reference to Xml object

namespace Vallerix.Cmm.Server.Interface
{
    using System;
    using System.Globalization;


    /// <summary>
	/// response object for the GetRawDataFile command
	/// </summary>
	public class GetRawDataFileResponse : Response
	{
		string acqUrl;

		#region operator overloading - deals with comparing the value of members
		/// <summary>
		/// The casts select Response's operator first. String == then compares by value, so a null
		/// path and an empty path are unequal.
		/// </summary>
		public static bool operator ==(GetRawDataFileResponse a, GetRawDataFileResponse b)	// equal is defined if all the variables are the same
		{
			if (((Response)a) != ((Response)b))
				return false;
			if ((object)a == null || (object)b == null)
				return (object)a == (object)b;
			return (a.getAcqUrl() == b.getAcqUrl());
		}

		// abstract differences to operator !=
		public static bool operator !=(GetRawDataFileResponse a, GetRawDataFileResponse b) 
		{
			return !(a == b);
		}

		// For an object to compare to
		public override bool Equals(Object obj)
		{	// if base does not think the parameter pair up then reject
			if (!base.Equals(obj))
				return false;

			GetRawDataFileResponse b = obj as GetRawDataFileResponse;
			if ((object)b == null) 
				return false;

			return (getAcqUrl() == b.getAcqUrl());
		}

		// Compare one to another
		public bool Equals(GetRawDataFileResponse b)
		{
			if (!base.Equals((Response)b))
				return false;

			return (getAcqUrl() == b.getAcqUrl());
		}

		// allows use in hash table and dictionaries
		public override int GetHashCode()
		{
			// Only the base part feeds the hash. Objects equal here are also equal at the base.
			return base.GetHashCode();
		}
		#endregion operator




		/// <summary>
		/// constructor - to set the base object, and inititalize members
		/// </summary>
		/// <param name="inTagNumber">tag to identify the command</param>
		public GetRawDataFileResponse(int inTagNumber) 
            : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataGetRawDataFile)
		{
			acqUrl = "";	// initialize

		}

		/// <summary>
		/// constructor - to set the base object, as well as any response class members
		/// </summary>
		/// <param name="inTagNumber">tag to identify the command</param>
		/// <param name="inacqUrl">acq file path</param>
		public GetRawDataFileResponse(int inTagNumber, string inacqUrl) 
            : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataGetRawDataFile)
		{
            acqUrl = inacqUrl;
		}
		~GetRawDataFileResponse()
		{}

		//////////////////////////////////////////
		// member functions
		/// <summary>
		/// set acq file path
		/// </summary>
		/// <param name="inacqUrl">acq file path</param>
		public void setAcqUrl (string inacqUrl)
		{
			acqUrl = inacqUrl;
		}

		/// <summary>
		/// retrieve acq file path
		/// </summary>
		/// <returns>acq file path</returns>
		public string getAcqUrl ()
		{
            return acqUrl;
		}


		/// <summary>
		/// gets the response string for the raw data file response
		/// </summary>
		protected override string getResponseStringT(string tagString)
		{
			// Do acq url
			NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
			
            return string.Format(nfi, "{0} # file:///{1}", tagString, acqUrl);
		}
	}
}
