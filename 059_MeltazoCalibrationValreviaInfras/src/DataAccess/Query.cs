/*
 * A Query pairs a QueryType value with a list of parameter conditions. The constructor creates the
 * list empty, so callers can add conditions straight away without a null check.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Valrevia.Infrastructure.DataAccess
{
    /// <summary>
    /// Helper class to construct query parameters
    /// </summary>
    [ExcludeFromCodeCoverage]
    public class Query
    {
        public Query()
        {
            this.Constructs = new List<QueryParam>();
        }

        public QueryType Type { get; set; }

        public List<QueryParam> Constructs { get; set; }
    }
}
