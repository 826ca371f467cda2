/*
 * ParamNumber subclass with no members of its own, used by GoToPar.
 */
using Vallerix.Cmm.Server.Interface.Properties;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.GoToPar.Speed
{
	public class Speed : ParamNumber
	{
		public Speed() : base()
		{
		}
	}
}
