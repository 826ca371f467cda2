/*
 * Numeric parameter with minimum, maximum, actual and default values. The setters store raw
 * numbers and the getters clamp on read, so the fields may hold values outside the range.
 */
namespace Vallerix.Cmm.Server.Interface
{
    public abstract class ParamNumber : Property
    {
        protected double min;
        protected double max;
        protected double act;
        protected double def;

        public virtual double Min
        {
            get 
            {
                // If min and max were set crossed, say min 10 and max 5, Min reads 5 and Max reads
                // 10.
                double min = this.min;
                if (min > this.max)
                    min = this.max;
                return min; 
            }
            set { min = value; }
        }

        public virtual double Max
        {
            get 
            {
                double max = this.max;
                if (max < this.min)
                    max = this.min;
                return max; 
            }
            set { max = value; }
        }

        public virtual double Act
        {
            get 
            {
                // Clamped against the raw fields: with min 0 and max 10, a stored 12 reads 10 and
                // -3 reads 0, while the field keeps what was set.
                double act = this.act;
                if (act >= this.max)
                    act = this.max;
                else if (act <= this.min)
                    act = this.min;
                return act; 
            }
            set { act = value; }
        }

        public virtual double Def
        {
            get 
            {
                double def = this.def;
                if (def >= this.max)
                    def = this.max;
                else if (def <= this.min)
                    def = this.min;
                return def; 
            }
            set { def = value; }
        }
    }
}
