/*
 * ParamNumber subclass with no members of its own, used by PtMeasPar.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.PtMeasPar.Retract
{
	public class Retract : ParamNumber
	{
		public Retract()
		{
		}
	}
}
