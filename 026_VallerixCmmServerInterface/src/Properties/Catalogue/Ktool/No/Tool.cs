/*
 * Tool that adds go-to operation parameters to the base tool. Its tTool conversion is the base
 * conversion unchanged, and the GoToPar object is created with the tool and exposed only through a
 * getter.
 */
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Base;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.GoToPar;
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.No
{
    public class Tool : Base.Tool, IKtool
    {
        #region Conversion
        public static implicit operator tTool(Tool tool)
        {
            // Casting to Base.Tool selects the base operator, because a conversion defined in this
            // class would recurse into itself.
            tTool t = (Base.Tool)tool;
            return t;
        }
        #endregion

        public Tool() : this(null, null)
        {

        }

        GoToPar.GoToPar _gotopar = new GoToPar.GoToPar();
        public Tool(string name, string parent, params string[] modules)
            : base(name, parent, modules)
        {
        }

        public override tTool getWpcTool()
        {
            return this;
        }

        /// <summary>
        /// Go to operation parameters
        /// </summary>
        public GoToPar.GoToPar GoToPar
        {
            get
            {
                return _gotopar;
            }
        }
    }
}
