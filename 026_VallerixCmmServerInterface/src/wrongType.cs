/*
 * Error kind list with a single member, InvalidKeyword, equal to 0.
 */
namespace Vallerix.Cmm.Server.Interface
{
	public enum wrongType
	{
		InvalidKeyword
	}
}
