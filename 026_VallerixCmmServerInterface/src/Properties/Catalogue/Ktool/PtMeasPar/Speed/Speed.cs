/*
 * ParamNumber subclass with no members of its own, used by PtMeasPar.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.PtMeasPar.Speed
{
	public class Speed : ParamNumber
	{
		public Speed()
		{
		}
	}
}
