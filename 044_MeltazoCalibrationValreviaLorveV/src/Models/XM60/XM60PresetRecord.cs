namespace Meltazo.Calibration.Valrevia.LorveVik.Models.XM60
{
    /// <summary>Class XM60PresetRecord.</summary>
    /// <seealso cref="Meltazo.Calibration.Valrevia.LorveVik.Models.Identifiable" />
    public class XM60PresetRecord : Identifiable
    {
        /// <summary>XM-60 battery charge</summary>
        public int Battery { get; set; }

        /// <summary>XM-60 distance indicator</summary>
        public double Distance { get; set; }

        /// <summary>XM-60 laser signal lock</summary>
        public int LaserSignal { get; set; }

        /// <summary>The XM-60 head orientation</summary>
        public string OrientationRecord { get; set; }

        /// <summary>XM-60 angle presets</summary>
        public double PresetOffset { get; set; }

        /// <summary>XM-60 target window centring</summary>
        public double RollSignal { get; set; }

        /// <summary>XM-60 Rx angle</summary>
        public double Rx { get; set; }

        /// <summary>XM-60 Ry angle</summary>
        public double Ry { get; set; }

        /// <summary>XM-60 Rz angle</summary>
        public double Rz { get; set; }

        /// <summary>XM-60 Tx</summary>
        public double Tx { get; set; }

        /// <summary>XM-60 Ty</summary>
        public double Ty { get; set; }

        /// <summary>XM-60 Tz</summary>
        public double Tz { get; set; }
    }
}
