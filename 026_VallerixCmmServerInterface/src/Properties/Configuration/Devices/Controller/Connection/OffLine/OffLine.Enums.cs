/*
 * Offline controller models and option levels; members count up from 0, so CONDOR is 5 and PRO is
 * 1.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.OffLine
{
    public enum Controller_Types
    {
        WPC2000 = 0,
        WPC2010,
        WPC2020,
        WPC2030,
        WPC2040,
        CONDOR,
        WPC2050
    };

    public enum Controller_Opts
    {
        BASIC = 0,
        PRO
    };
}
