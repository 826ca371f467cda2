using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Ipp
{
    /// <summary>
    /// Fills props with the property array; a ref delegate because Func cannot take ref parameters.
    /// </summary>
    public delegate RETURN_CODE FuncRefProp(string name, ref Vallerix.Cmm.Driver.Interface.v400.tProperty[] props);
    public delegate RETURN_CODE FuncRefStr(string request, ref string response);
}
