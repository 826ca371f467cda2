/*
 * Pairs a run index with a list of integer indices.
 */
using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.Model.Test
{
    internal struct MissingData
    {
        public List<int>Indices;
        public int RunIndex;
    }
}
