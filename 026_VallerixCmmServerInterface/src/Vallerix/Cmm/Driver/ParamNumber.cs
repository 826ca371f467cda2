/*
 * An abstract numeric Property whose getters clamp. Min and Max return the smaller and larger
 * stored bound, while Act and Def clamp to the raw min and max fields. For example, act 12 with
 * min 0 and max 10 reads as 10.
 */
namespace Vallerix.Cmm.Driver
{
	public abstract class ParamNumber : Property
	{
		protected double min;
		protected double max;
		protected double act;
		protected double def;

		public virtual double Min { get { return (this.min > this.max) ? this.max : this.min; } set { this.min = value; } }
		public virtual double Max { get { return (this.max < this.min) ? this.min : this.max ; } set { this.max = value; } }
		public virtual double Act
		{
			get
			{
				double rval = this.act;
				if (rval >= max)
					rval = max;
				else if (rval <= min)
					rval = min;
				return rval;
			}
			set { this.act = value; }
		}
		public virtual double Def
		{
			get
			{
				double rval = this.def;
				if (rval >= max)
					rval = max;
				else if (rval <= min)
					rval = min;
				return rval;
			}
			set { this.def = value; }
		}
	}
}
