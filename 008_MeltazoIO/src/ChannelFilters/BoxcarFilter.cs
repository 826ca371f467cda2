namespace Meltazo.IO.ChannelFilters
{
	/// <summary>
	/// Averages a fixed number of sequential samples; the boxcar of BoxcarDecorator and of the
	/// instrument filter chains.
	/// </summary>
	public class BoxcarFilter : Boxcar2Filter
	{
		public BoxcarFilter(int size)
			: base(size)
		{
		}
	}
}
