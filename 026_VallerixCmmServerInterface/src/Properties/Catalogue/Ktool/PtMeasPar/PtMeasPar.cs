/*
 * Bundles Speed, Accel and Retract parameters, created with the object and exposed without
 * setters, plus a settable DebounceTime double that starts at zero.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.PtMeasPar
{
	public class PtMeasPar : Property
	{
		private Speed.Speed _speed = new Speed.Speed();
		private Accel.Accel _accel = new Accel.Accel();
		private Retract.Retract _retract = new Retract.Retract();
		private double _debouncetime;

		public PtMeasPar()
		{
		}

		public Speed.Speed Speed
		{
			get { return _speed; }
		}

		public Accel.Accel Accel
		{
			get {	return _accel; }
		}

		public Retract.Retract Retract
		{
			get { return _retract; }
		}

		public double DebounceTime {
			get { return _debouncetime; }
			set { _debouncetime = value; }
		}
	}
}
