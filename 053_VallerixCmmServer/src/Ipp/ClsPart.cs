/*
 * Holds a part's temperature and expansion coefficient as two doubles, set together by the
 * constructor and then read or replaced one at a time through get and set methods.
 */
namespace Vallerix.Cmm.Server.Ipp
{
    public class ClsPart
    {
        double P_Temperature;
        double P_XpanCoefficient;

        /// <summary>
        /// Stores both arguments as given, with no range check, so negative, zero or NaN values are
        /// kept.
        /// </summary>
        public ClsPart(double Temp, double XpandCoeff)
        {
            P_Temperature = Temp;
            P_XpanCoefficient = XpandCoeff;
        }

        ~ClsPart()
        {
        }

        public double GetTemp()
        {
            return P_Temperature;
        }

        public double GetXpanCoeff()
        {
            return P_XpanCoefficient;
        }

        public void SetTemp(double val)
        {
            P_Temperature = val;
        }

        public void SetXpanCoeff(double val)
        {
            P_XpanCoefficient = val;
        }

    }
}
