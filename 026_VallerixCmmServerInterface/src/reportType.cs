/*
 * Report kind with two members: QEPs is 0 and GeoElem is 1.
 */
namespace Vallerix.Cmm.Server.Interface
{
	public enum reportType 
	{ 
		QEPs, 
		GeoElem 
	};
}
