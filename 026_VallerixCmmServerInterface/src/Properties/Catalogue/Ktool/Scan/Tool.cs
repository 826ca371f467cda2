/*
 * Scanning tool built on the reference tool. It carries scan parameters, a home offset, its own
 * tip radius, machine and compensation coefficient arrays and a scanning qualification. The tTool
 * conversion runs Ref.Tool's conversion and copies the home offset. It then takes tip radius,
 * offset and both coefficient arrays from the qualification when that is marked qualified, or from
 * the tool's own values otherwise.
 */
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Ref;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.ScanPar;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Scan.Qualification;
namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Scan
{
    public class Tool : Ref.Tool, IKtool
    {
        #region Conversion
        public static implicit operator tTool(Tool tool)
        {
            // Ref.Tool's chain already set offset and alignment, and the branches below overwrite
            // the offset.
            tTool t = (Ref.Tool)tool;
            // HomeOffset is read at indexes 0 to 2, so an array shorter than three throws here.
            t.HomeOffset.I = tool.HomeOffset[0];
            t.HomeOffset.J = tool.HomeOffset[1];
            t.HomeOffset.K = tool.HomeOffset[2];
            if (tool.Qualification.IsQualified)
            {
                t.TipRadius = tool.Qualification.TipRadius;
                t.Offset.I = tool.Qualification.Offset[0];
                t.Offset.J = tool.Qualification.Offset[1];
                t.Offset.K = tool.Qualification.Offset[2];
                // Each matrix starts from tPolynomialCoefficients.Empty() and then has its Array
                // set to the qualification's coefficients.
                t.MachineMatrix = tPolynomialCoefficients.Empty();
                t.MachineMatrix.Array = tool.Qualification.MachineCoefficients;
                t.CompensationMatrix = tPolynomialCoefficients.Empty();
                t.CompensationMatrix.Array = tool.Qualification.CompensationCoefficients;
            }
            else
            {
                // Unqualified tools use their own tip radius, calculated offset and coefficient
                // arrays.
                t.TipRadius = tool.TipRadius;
                t.Offset.I = tool.Offset[0];
                t.Offset.J = tool.Offset[1];
                t.Offset.K = tool.Offset[2];
                t.MachineMatrix = tPolynomialCoefficients.Empty();
                t.MachineMatrix.Array = tool.MachineCoefficients;
                t.CompensationMatrix = tPolynomialCoefficients.Empty();
                t.CompensationMatrix.Array = tool.CompensationCoefficients;
            }

            return t;
        }

        #endregion

        public Tool() : this(null, null)
        {

        }

        ScanPar.ScanPar _scanpar = new ScanPar.ScanPar();
        /// <summary>
        /// Default sizes are three for the home offset and sixty per coefficient matrix. The
        /// setters below can swap in arrays of any length.
        /// </summary>
        double[] _homeoffset = new double[3];
        double[] _machinecoefficients = new double[60];
        double[] _compensationcoefficients = new double[60];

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

        public override tTool getWpcTool()
        {
            return this;
        }

        /// <summary>
        /// Analog scan parameters
        /// </summary>
        public ScanPar.ScanPar ScanPar
        {
            get { return _scanpar; }
        }

        private double _tipradius;
        public double TipRadius
        {
            get { return _tipradius; }
            set { _tipradius = value; }
        }


        /// <summary>
        /// Ltt length
        /// </summary>
        public double[] HomeOffset
        {
            get { return _homeoffset; }
            set { _homeoffset = value; }
        }

        public double[] MachineCoefficients
        {
            get { return _machinecoefficients; }
            set { _machinecoefficients = value; }
        }

        public double[] CompensationCoefficients
        {
            get { return _compensationcoefficients; }
            set { _compensationcoefficients = value; }
        }

        /// <summary>
        /// Scan-specific qualification, which holds the tip radius, offset and coefficient arrays
        /// used when IsQualified is true.
        /// </summary>
        private Qualification.Qualification _qualification = new Qualification.Qualification();

        /// <summary>
        /// Qualification object
        /// </summary>
        public Qualification.Qualification Qualification
        {
            get
            {
                return _qualification;
            }
        }

    }
}
