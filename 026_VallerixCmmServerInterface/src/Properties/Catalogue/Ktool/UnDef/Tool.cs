/*
 * Undefined tool type: a plain base tool with no extra parameters. Its conversion and getWpcTool
 * return the base tTool, and its tooltype stays TOOL_UNKNOWN as set in Base.Tool.
 */
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Base;
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.UnDef
{
    public class Tool : Base.Tool, IKtool
    {
        #region Conversion
        public static implicit operator tTool(Tool tool)
        {
            tTool t = (Base.Tool)tool;
            return t;
        }
        #endregion

        public Tool() : this(null, null)
        {

        }

        public Tool(string name, string parent, params string[] modules)
            : base(name, parent, modules)
        {
        }

        public override tTool getWpcTool()
        {
            return this;
        }
    }
}
