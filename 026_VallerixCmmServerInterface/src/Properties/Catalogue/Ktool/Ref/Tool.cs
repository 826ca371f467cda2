/*
 * Reference tool extending No.Tool with point-measurement parameters. Its conversion delegates to
 * No.Tool's, and the PtMeasPar object is created with the tool and exposed only through a getter.
 */
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.No;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.PtMeasPar;
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Ref
{
    public class Tool : No.Tool, IKtool
    {
        #region Conversion
        public static implicit operator tTool(Tool tool)
        {
            // Goes through No.Tool's operator and on to Base.Tool, adding nothing of its own.
            tTool t = (No.Tool)tool;
            return t;
        }
        #endregion

        public Tool() : this(null, null)
        {

        }

        PtMeasPar.PtMeasPar _ptmeaspar = new PtMeasPar.PtMeasPar();
        public Tool(string name, string parent, params string[] modules)
            : base(name, parent, modules)
        {
        }

        public override tTool getWpcTool()
        {
            return this;
        }

        /// <summary>
        /// PtMeas operation parameters
        /// </summary>
        public PtMeasPar.PtMeasPar PtMeasPar
        {
            get
            {
                return _ptmeaspar;
            }
        }
    }
}
