using System;

namespace Vallerix.Cmm.Server.Ipp
{
    public class Helix
    {
        public Helix()
        {
        }

        /// <summary>
        /// Even with an empty body, this finalizer sends every instance through the finalization
        /// queue before its memory is freed.
        /// </summary>
        ~Helix()
        {
        }

        /// <summary>
        /// Callers must assign beta and d before the call because they are ref parameters; this
        /// body leaves both unchanged and always returns 0.
        /// </summary>
        public int findHelixParameters(Double Cx, Double Cy, Double Cz,
                                       Double Dx, Double Dy, Double Dz,
                                       Double Ex, Double Ey, Double Ez,
                                       Double Sx, Double Sy, Double Sz,
                                       Double Ci, Double Cj, Double Ck,
                                       ref Double beta, ref Double d)
        {
            return 0;
        }

        public int isHelixCounterclockwise(Double Cx, Double Cy, Double Cz,
                                           Double Dx, Double Dy, Double Dz,
                                           Double Sx, Double Sy, Double Sz,
                                           Double Ci, Double Cj, Double Ck)
        {
            return 0;
        }
    }
}
