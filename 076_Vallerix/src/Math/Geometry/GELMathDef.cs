/*
 * Binds the native sphere best-fit routine in SphereBestFit.dll and holds the message keys that
 * Geometrics uses to describe that routine's numeric failure codes. The class has no access
 * modifier, so only this assembly can reach it. The public GEL_Sphere overload takes a T3DPoints
 * list, turns it into an array and calls the extern declaration of the same name. The GelElement
 * passed by reference receives the fitted values.
 */
using System;
using System.Runtime.InteropServices;
using Vallerix.Diagnostics;

namespace Vallerix.Math.Geometry
{
  class GELMathDef
	{
		#region Public declarations
		/// <summary>
		/// Private integer codes, in groups split by blank comment lines. Each group restarts its
		/// numbering, so the same value recurs across groups: Circle, GelMiddle, GelExternal,
		/// GelPerpendicularity, GelLimited, GelKnown and GelMMC all equal 1. A value alone
		/// therefore does not tell which group it belongs to.
		/// </summary>
		private const int	Point = 0;
		private const int	Circle = 1;
		private const int	Line = 2;
		private	const int	Plane = 3;
		private	const int	Plane3 = 4;
		private const int	Ellipse = 5;
		private	const int	Slot = 6;
		private	const int	Sqslot = 7;
		private const int	Sphere = 8;
		private	const int	Cone = 9;
		private	const int	Cylinder = 10;
		private	const int	Cube = 11;
		private const int	Torus = 12;
		private	const int	Paraboloid = 13;
		private	const int	Thickness = 14;
		private	const int	Arc = 15;
		private	const int	Rectangle = 16;
		//
		private	const int	GelMiddle = 1;
		private	const int	GelProjection = 2;
		private	const int	GelTangent = 3;
		private	const int	GelIntersection = 4;
		private	const int	GelParline = 5;
		private	const int	GelParplane = 6;
		//
		private	const int	GelInternal = 0;
		private	const int	GelExternal = 1;
		//
		private	const int	GelParallelism = 0;
		private	const int	GelPerpendicularity = 1;
		//
		private	const int	GelToleranced = 0;
		private	const int	GelLimited = 1;
		//
		private	const int	GelUnknown = 0;
		private	const int	GelKnown = 1;
		//
		private	const int	GelRFS = 0;
		private	const int	GelMMC = 1;
		private	const int	GelLMC = 2;

		#endregion
		
		#region Error Code declarations
		/// <summary>
		/// Each constant is a lookup key of the form Message.MathematicalError.&lt;name&gt;, not
		/// display text. Geometrics.RaiseCalculationError picks one key per numeric code and places
		/// it in the exception message.
		/// </summary>
		public const string	GEL_WRONGPAR_STR = "Message.MathematicalError.GEL_WRONGPAR_STR";
        public const string GEL_INSPNTNUM_STR = "Message.MathematicalError.GEL_INSPNTNUM_STR";
        public const string GEL_ALGOFAIL_STR = "Message.MathematicalError.GEL_ALGOFAIL_STR";
        public const string GEL_BADPTNDIS_STR = "Message.MathematicalError.GEL_BADPTNDIS_STR";
        public const string GEL_ILLRELAT_STR = "Message.MathematicalError.GEL_ILLRELAT_STR";
        public const string GEL_ILLINTER_STR = "Message.MathematicalError.GEL_ILLINTER_STR";
        public const string GEL_ILLDIST_STR = "Message.MathematicalError.GEL_ILLDIST_STR";
        public const string GEL_ILLPROJ_STR = "Message.MathematicalError.GEL_ILLPROJ_STR";

        public const string GEL_LINEVERR_STR = "Message.MathematicalError.GEL_LINEVERR_STR";
        public const string GEL_PLAEVERR_STR = "Message.MathematicalError.GEL_PLAEVERR_STR";
        public const string GEL_PARALIN_STR = "Message.MathematicalError.GEL_PARALIN_STR";
        public const string GEL_COINPNT_STR = "Message.MathematicalError.GEL_COINPNT_STR";
        public const string GEL_PNTONLIN_STR = "Message.MathematicalError.GEL_PNTONLIN_STR";
        public const string GEL_PNTONPLA_STR = "Message.MathematicalError.GEL_PNTONPLA_STR";
        public const string GEL_NORMEL_STR = "Message.MathematicalError.GEL_NORMEL_STR";
        public const string GEL_TANCIRC_STR = "Message.MathematicalError.GEL_TANCIRC_STR";
        public const string GEL_COINCIRC_STR = "Message.MathematicalError.GEL_COINCIRC_STR";
        public const string GEL_NOINTER_STR = "Message.MathematicalError.GEL_NOINTER_STR";
        public const string GEL_TANGEL_STR = "Message.MathematicalError.GEL_TANGEL_STR";
        public const string GEL_INTERIMP_STR = "Message.MathematicalError.GEL_INTERIMP_STR";
        public const string GEL_PARAEL_STR = "Message.MathematicalError.GEL_PARAEL_STR";
        public const string GEL_COINSPHE_STR = "Message.MathematicalError.GEL_COINSPHE_STR";
        public const string GEL_PNTLINPLA_STR = "Message.MathematicalError.GEL_PNTLINPLA_STR";
        public const string GEL_ELUNKNOWN_STR = "Message.MathematicalError.GEL_ELUNKNOWN_STR";
        public const string GEL_MIDNOTDEF_STR = "Message.MathematicalError.GEL_MIDNOTDEF_STR";

        public const string GEL_ILLPRIMAX_STR = "Message.MathematicalError.GEL_ILLPRIMAX_STR";
		public const string	GEL_ILLELTYPE_STR = "Message.MathematicalError.GEL_ILLELTYPE_STR";
		public const string	GEL_UNDEFNOM_STR = "Message.MathematicalError.GEL_UNDEFNOM_STR";
		public const string	GEL_NOELDEF_STR = "Message.MathematicalError.GEL_NOELDEF_STR";
        public const string	GEL_ILLREF_STR = "Message.MathematicalError.GEL_ILLREF_STR";

		public const string GEL_NOELLIPSE_STR = "Message.MathematicalError.GEL_NOELLIPSE_STR";
		public const string GEL_NOPARAEL_STR = "Message.MathematicalError.GEL_NOPARAEL_STR";
		public const string GEL_ILLANGCONE_STR = "Message.MathematicalError.GEL_ILLANGCONE_STR";

		public const string	GEL_FORMERROR_STR = "Message.MathematicalError.GEL_FORMERROR_STR";
		public const string	GEL_ILL2DPLANE_STR = "Message.MathematicalError.GEL_ILL2DPLANE_STR";
		public const string	GEL_NONORMEL_STR = "Message.MathematicalError.GEL_NONORMEL_STR";
		public const string	GEL_WRONGANG_STR = "Message.MathematicalError.GEL_WRONGANG_STR";

		public const string	COMPENS_PROJ_ERROR =  "Message.MathematicalError.COMPENS_PROJ_ERROR";
		public const string	INVALID_NOMINAL_RADIUS = "Message.MathematicalError.INVALID_NOMINAL_RADIUS";
        public const string NORESULT = "Message.MathematicalError.NORESULT";
        public const string NO2DELEMENTS = "Message.MathematicalError.NO2DELEMENTS";
		#endregion

		#region Sphere functions
		/// <summary>
		/// ptnr gives the point count separately because the marshalled array carries no length.
		/// [In, Out] lets the native call write back into the array, and element receives the
		/// fitted values.
		/// </summary>
		[DllImport("SphereBestFit.dll")]  
		static extern int GEL_Sphere(int ptnr,
			[In, Out]
			T3DPoint[] pbuffer,
			double compwidth,
			int mode,
			ref GelElement	element);

		/// <summary>
		/// pbuffer.ToArray() creates a new array, so anything the native call writes back into the
		/// points lands in that temporary copy, not in the caller's list. ptnr is passed through as
		/// given; Geometrics passes points.Count, so the count and the array always agree there.
		/// </summary>
		public static int GEL_Sphere(int ptnr,
			T3DPoints pbuffer,
			double compwidth,
			int mode,
			ref GelElement	element)
		{
			return GEL_Sphere(ptnr, pbuffer.ToArray(), compwidth, mode, ref element);
		}
		#endregion
    }
}
