/*
 * ParamNumber subclass with no members of its own, used by ScanPar.
 */
using Vallerix.Cmm.Server.Interface.Properties;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.ScanPar.Speed
{
	public class Speed : ParamNumber
	{
		public Speed() : base()
		{
		}
	}
}
