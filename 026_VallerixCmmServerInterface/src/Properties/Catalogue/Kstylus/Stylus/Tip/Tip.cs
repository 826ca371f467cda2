/*
 * Stylus tip whose diameter is fixed at 0.1 mm, with no setter to change it.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kstylus.Stylus.Tip
{
    public class Tip : Property
    {

        public Tip()
        {

        }

        private double diameter = 0.1;
        /// <summary>
        /// [mm]
        /// </summary>
        public double Diameter { get { return diameter; } }

 
    }
}
