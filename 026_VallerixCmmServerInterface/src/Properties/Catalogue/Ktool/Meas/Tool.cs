/*
 * Tactile measuring tool that adds a tip radius and a qualification record to the reference tool.
 * Converting to tTool first runs the Ref.Tool conversion. If the qualification is marked
 * qualified, tip radius and offset then come from it. Otherwise they come from the tool's own
 * TipRadius and its calculated offset.
 */
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Ref;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Meas.Qualification;
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Meas
{
    public class Tool : Ref.Tool, IKtool
    {
        #region Conversion
        public static implicit operator tTool(Tool tool)
        {
            // The cast selects Ref.Tool's operator, which chains through No.Tool down to
            // Base.Tool, so module type and alignment are already filled in.
            tTool t = (Ref.Tool)tool;
            if (tool.Qualification.IsQualified)
            {
                t.TipRadius = tool.Qualification.TipRadius;
                t.Offset.I = tool.Qualification.Offset[0];
                t.Offset.J = tool.Qualification.Offset[1];
                t.Offset.K = tool.Qualification.Offset[2];
            }
            else
            {
                t.Offset.I = tool.Offset[0];
                t.Offset.J = tool.Offset[1];
                t.Offset.K = tool.Offset[2];
                t.TipRadius = tool.TipRadius;
            }
            return t;
        }
        #endregion

        public Tool() : this(null, null)
        {

        }
        /// <summary>
        /// Tool type
        /// </summary>
        /// <param name="name"></param>
        /// <param name="parent"></param>
        /// <param name="modules"></param>
        public Tool(string name, string parent, params string[] modules)
            : base(name, parent, modules)
        {
            // Replaces the TOOL_UNKNOWN that Base.Tool sets.
            tooltype = System.Enum.GetName(typeof(ToolTypes), ToolTypes.TOOL_TACTILE);
        }

        private double _tipradius;
        public double TipRadius
        {
            get { return _tipradius; }
            set { _tipradius = value; }
        }

        /// <summary>
        /// Created with the tool and never replaced, since Qualification has no setter; callers
        /// change it in place.
        /// </summary>
        private Qualification.Qualification _qualification = new Qualification.Qualification();

        /// <summary>
        /// Calibration object
        /// </summary>
        public Qualification.Qualification Qualification
        {
            get
            {
                return _qualification;
            }
        }
        public override tTool getWpcTool()
        {
            // Uses this class's conversion, so qualification data is applied.
            return this;
        }
    }
}
