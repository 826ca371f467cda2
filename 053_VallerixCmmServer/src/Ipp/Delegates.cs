using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Ipp
{
    /// <summary>
    /// Fills item2 with the property array; a ref delegate because Func cannot take ref parameters.
    /// </summary>
    public delegate RETURN_CODE FuncRefProp(string item1, ref Vallerix.Cmm.Driver.Interface.v400.tProperty[] item2);
    public delegate RETURN_CODE FuncRefStr(string item1, ref string item2);
}
