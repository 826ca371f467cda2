using System;
using Vallerix.Cmm.Support.Services;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    /// <summary>
    /// Clone uses MemberwiseClone. Every member is a value type, so the copy shares no state with
    /// the original.
    /// </summary>
    public class HAPoint3D: ICloneable 
    {
        #region Properties
        ///
        ///<summary>
        /// Koordinate in der ersten Achse 
        ///</summary>
        public double PrimaryCoord { get; set; }

        ///
        ///<summary>
        /// Koordinate in der zweiten Achse 
        ///</summary>
        public double SecondaryCoord { get; set; }

        ///
        ///<summary>
        /// Koordinate der Fehlerachse 
        ///</summary>
        /// 
        public double TertiaryCoord { get; set; }

        ///
        /// <summary>
        /// Index des Punktes in der Hysteresehinfahrt, falls Hysteresewert verwendet wird
        /// </summary>
        public int LevelID { get; set; }

        ///
        /// <summary>
        /// Wert des Fehlers
        /// </summary>
        public double Value { get; set; }
        #endregion


        /// <summary>
        /// Arguments map in order: primary, secondary and tertiary coordinates, then ll to LevelID
        /// and vv to Value.
        /// </summary>
        public HAPoint3D(
        double primary,
        double secondary,
        double tertiary,
        int ll,
        double vv)
            {
                PrimaryCoord = primary;
                SecondaryCoord = secondary;
                TertiaryCoord = tertiary;
                LevelID = ll;
                Value = vv;
            }

        
     
        /// <summary>
        /// The level coordinate is always the secondary coordinate.
        /// </summary>
        public double GetCoordForLevel() 
        {
            return SecondaryCoord;
        }

        #region ICloneable Members

        public object Clone()
        {
            return this.MemberwiseClone();
        }

        #endregion
    }
}
