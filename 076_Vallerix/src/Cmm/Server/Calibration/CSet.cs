/*
 * Keeps a set of flags as bits in one int, converting each T value to an integer through
 * IConvertible. Only Include changes the stored bits. Or, And, Xor and In just compute from them.
 */
using System;
using System.Globalization;
using System.Xml.Schema;
namespace Vallerix.Cmm.Server.Calibration
{
	public class CSet<T>
	{
        int value;
		public void Include(T value)
		{
            this.value = Or(value);
		}

        protected int Convert(T obj)
        { 
            if (!typeof(IConvertible).IsAssignableFrom(obj.GetType()))     
            {
                throw new Exception(String.Format("Can not convert Type {0:s} to integer in CSet<T> class", obj.GetType().Name));
            }
            int result = ((IConvertible)obj).ToInt32(CultureInfo.CurrentCulture.NumberFormat);
            return result;

        }

        public int Or(T obj)
        {
            return value | Convert(obj);
        }

        public int And(T obj)
        {
            return value & Convert(obj);
        }

        public int Xor(T obj)
        {
            // Clears obj's bits from the stored value. With value 0b0110 and obj 0b0100, the
            // result is 0b0110 ^ 0b0100 = 0b0010.
            return (value | Convert(obj))^Convert(obj);
        }

        public Boolean In(T obj)
        {
           int value = Convert(obj);
           // True only when every bit of obj is stored, so an obj that converts to 0 is always
           // counted as in.
           return (this.value & value) == value;
        }
	}
    public class TCalibrationStates : CSet<TCalibrationState>
    {
    }
}
