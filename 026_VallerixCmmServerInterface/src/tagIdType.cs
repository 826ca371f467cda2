/*
 * Tag kinds: CommandTag is set to 1, so EventTag is 2.
 */
namespace Vallerix.Cmm.Server.Interface
{
	public enum tagIdType
	{
		CommandTag = 1,
		EventTag 
	};
}
