/*
 * Holds one preset reading as plain settable values. Battery and laser signal are integers, and
 * orientation is a string. Distance, preset offset, roll signal and the Rx, Ry, Rz, Tx, Ty and Tz
 * components are doubles, and the record has no validation or logic.
 */
namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models.XM60
{
    public class XM60PresetRecord
    {
        public int Battery { get; set; }

        public double Distance { get; set; }

        public int LaserSignal { get; set; }

        public string OrientationRecord { get; set; }

        public double PresetOffset { get; set; }

        public double RollSignal { get; set;}

        public double Rx { get; set; }

        public double Ry { get; set; }
        
        public double Rz { get; set; }

        public double Tx { get; set; }

        public double Ty { get; set; }

        public double Tz { get; set; }
    }
}
