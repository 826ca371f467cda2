/*
 * One query condition: a field name, a comparison operator and an untyped value.
 */
namespace Meltazo.Calibration.Valrevia.Infrastructure.DataAccess
{
    public class QueryParam
    {
        public string Name { get; set; }

        public Crieteria Criterion { get; set; }

        public object Value { get; set; }
    }
}
