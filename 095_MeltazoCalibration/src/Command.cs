namespace Meltazo.Calibration
{
	/// <summary>
	/// An abstract command class to support the command design ...
	/// </summary>
	public abstract class Command
	{
		/// <summary>
		/// Derived commands put their action here.
		/// </summary>
		public abstract void Execute();

		protected Command()
		{ }
	}
}
