namespace Meltazo.IO.ChannelDecorators
{
	/// <summary>
	/// Receives the filtered value that a DRO decorator passes on for display.
	/// </summary>
	public delegate void DroCallback(double value);
}
