using System;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Library
{
    public class ChannelInfo : ICloneable
    {
        /// <summary>
        /// The data sets of a channel by approach direction (the values of <see cref="ApproachDirectionKind"/>).
        /// </summary>
        public enum DataSets
        {
            FWData = ApproachDirectionKind.Forward,
            BWData = ApproachDirectionKind.Reverse
        }

        /// <summary>
        /// A channel created through this overload is never dynamic.
        /// </summary>
        public ChannelInfo(string name, string kind, IUnit unit)
            : this(name, kind, unit, false)
        { }

        public ChannelInfo(string name, string kind, IUnit unit, bool isDynamic)
        {
            // A new channel starts with no trend and is not detrended. ContainsTrend is left
            // false, and it is not kept in step with Trend.
            Trend = null;
            Detrended = false;

            Name = name;
            Kind = kind;
            Unit = unit;
            this.IsDynamic = isDynamic;
        }

        public bool ContainsTrend { get; set; }

        /// <summary>
        /// Gets or sets the detrended flag.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this a detrended channel; otherwise, <c>false</c>.
        /// </value>
        public bool Detrended { get; set; }
        public string DisplayName { get; set; }
        public string EquipmentItemName { get; set; }
        public bool IsDynamic { get; set; }
        public string Kind { get; set; }
        public string Name { get; set; }
        public Measurement? Trend { get; set; }
        public IUnit Unit { get; set; }
        public string VolumetricName { get; set; }

        public object Clone()
        {
            // This is a shallow copy: the Unit reference is shared with the source. Trend is a
            // nullable value, so it is copied.
            var obj = this.MemberwiseClone();

            return obj;
        }
    }
}
