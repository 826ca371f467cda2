/*
 * Holds one 3D point as three doubles packed without padding for interop.
 */
using System.Runtime.InteropServices;

namespace Vallerix.LaserScanner.Client
{
   [StructLayout(LayoutKind.Sequential, Pack=1)]
   public struct Cmm3dPointWRP
   {
      public double x;
      public double y; 		 
      public double z;
	};

}
