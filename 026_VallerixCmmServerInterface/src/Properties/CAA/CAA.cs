/*
 * Groups a read-only status value with a nested ToolOffset that is created with the object and has
 * no setter.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.CAA
{	
	public class CAA : Property
	{
		private int status;
		private ToolOffset.ToolOffset tooloffset = new ToolOffset.ToolOffset();

		public CAA()
		{
		}

		public int Status {
			get { return status; }
		}
		
		public ToolOffset.ToolOffset ToolOffset	{
			get { return tooloffset; }
		}
	}
}
