/*
 * Region inclusion choice with two members: include is 0 and exclude is 1.
 */
namespace Vallerix.Cmm.Server.Interface
{
	public enum regionInclusionType 
	{ 
		include, 
		exclude 
	};
}
