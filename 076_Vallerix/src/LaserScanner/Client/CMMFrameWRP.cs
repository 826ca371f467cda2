/*
 * Holds four doubles, packed in field order without padding for native interop. Invalidate puts a
 * sentinel in every component, and IsValid accepts a frame only when all four components exceed
 * the threshold.
 */
using System.Runtime.InteropServices;

namespace Vallerix.LaserScanner.Client
{
   [StructLayout(LayoutKind.Sequential, Pack=1)]
   public struct CMMFrameWRP
   {
      const float MAX_NEGATIVE = -3.0E28f;
      /// <summary>
      /// Lies below MAX_NEGATIVE, so a frame after Invalidate fails IsValid.
      /// </summary>
      const float BAD_FLOAT = -3.697314E28f;

      public double Component0;
      public double Component1;
      public double Component2;
      public double Component3;

      public void Invalidate()
      {
            Component0 = BAD_FLOAT;
            Component1 = BAD_FLOAT;
            Component2 = BAD_FLOAT;
            Component3 = BAD_FLOAT;
         }

      public bool IsValid()
      {
         return ((Component0 > MAX_NEGATIVE) 
                 && (Component1 > MAX_NEGATIVE) 
                 && (Component2 > MAX_NEGATIVE) 
                 && (Component3 > MAX_NEGATIVE));
      }
   }
}
