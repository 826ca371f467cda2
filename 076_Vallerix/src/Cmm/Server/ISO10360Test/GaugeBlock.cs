/*
 * Holds dimensions of gauge artefacts: a rail's length, and a gauge block set's length, width, gap
 * and count.
 */
namespace Vallerix.Cmm.Server.ISO10360Test
{
    public struct GaugeRail
    {
        public double Length;
    }

    public struct GaugeBlocks
    {
        public double Length;
        public double Width;
        public double Gap;
        public int Count;
    }
}
