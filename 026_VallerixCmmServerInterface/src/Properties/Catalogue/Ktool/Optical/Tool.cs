/*
 * Optical probe tool built on Ref.Tool that adds scanner settings, a qualification record and a
 * compensation coefficient array. Calculate fills that array from the kinematic model. The
 * implicit conversion to tTool uses either the qualification data or the tool's own offset and
 * coefficients, depending on Qualification.IsQualified.
 */
using System;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.OpticalPar;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Optical.Qualification;
using Vallerix.Math;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Optical
{
	public class Tool : Ref.Tool, IKtool
	{
		private OpticalPar.OpticalPar _opticalpar = new OpticalPar.OpticalPar();
		private double[] _compensationcoefficients = new double[60];
		private Qualification.Qualification _qualification = new Qualification.Qualification();
				
		/// <summary>
		/// Starts from the Ref.Tool conversion, then overrides the offset and both matrices.
		/// MachineMatrix is always reset to empty. CompensationMatrix takes the qualified
		/// coefficients when the tool is qualified, otherwise the tool's own
		/// CompensationCoefficients, which come from Calculate or the setter.
		/// </summary>
		public static implicit operator tTool(Tool tool) {
			
			tTool t = (Ref.Tool)tool;
							
			if (tool.Qualification.IsQualified) {
				t.Offset.I = tool.Qualification.Offset[0];
				t.Offset.J = tool.Qualification.Offset[1];
				t.Offset.K = tool.Qualification.Offset[2];
				t.MachineMatrix = tPolynomialCoefficients.Empty();
				t.CompensationMatrix = tPolynomialCoefficients.Empty();
				t.CompensationMatrix.Array	= tool.Qualification.CompensationCoefficients;
			} else {
				t.Offset.I = tool.Offset[0];
				t.Offset.J = tool.Offset[1];
				t.Offset.K = tool.Offset[2];
				t.MachineMatrix = tPolynomialCoefficients.Empty();
				t.CompensationMatrix = tPolynomialCoefficients.Empty();
				t.CompensationMatrix.Array =  tool.CompensationCoefficients;
			}
			
			return t;
		}

		/// <summary>
		/// The default constructor passes a null name and a null parent, with no modules.
		/// </summary>
		public Tool() : this(null, null) {
		}

		public Tool(string name, string parent, params string[] modules) : base(name, parent, modules) {
		  // Both type fields store enum member names as strings, not as numeric values.
		  this.tooltype = Enum.GetName(typeof(ToolTypes), ToolTypes.TOOL_OPTICAL);
		  moduletype = Enum.GetName(typeof(CMM_PROBE_TYPE), CMM_PROBE_TYPE.OPTICL);
		}

    /// <summary>
    /// Returns this through the implicit tTool conversion above.
    /// </summary>
    public override tTool getWpcTool()
    {
      return this;
    }

		public OpticalPar.OpticalPar OpticalPar
		{
			get { return _opticalpar; }
		}

		public double[] CompensationCoefficients {
			get { return _compensationcoefficients; }
			set { _compensationcoefficients = value; }
		}

		public Qualification.Qualification Qualification
		{
			get { return _qualification; }
		}

		public override void Calculate() {
			
			base.Calculate();
			Math.Kinematics.Model model = Compute();
			Matrix4x4 matrix = model.Transform;
      Matrix3x3 rotation = new Matrix3x3{V00 = 0,
                                         V10 = -1,
                                         V20 = 0,
                                         V01 = 0,
                                         V11 = 0,
                                         V21 = -1,
                                         V02 = 1,
                                         V12 = 0,
                                         V22 = 0 };

			Matrix4x4 matrix_with_reference_frame = Matrix4x4.Multiply(matrix, Matrix4x4.CreateFromRotation(rotation));

			tPolynomialCoefficients polynomialcoefficients = tPolynomialCoefficients.Empty();
								
			// Copies the top three rows of the 4x4 result, transposed, into a 4-by-3 table. For
			// example, polynomialcoefficients[3,0] takes matrix_with_reference_frame[0,3]; the
			// fourth row of the 4x4 is not used.
			for (int i = 0; i<4; i++) {
				for (int j = 0; j<3; j++) {
					polynomialcoefficients[i,j] = matrix_with_reference_frame[j,i];
				}	
			}
					
			// Only the tool's own coefficients are replaced; the Qualification coefficients, used
			// when the tool is qualified, stay untouched.
			_compensationcoefficients = polynomialcoefficients.Array;

		}		

	}
}
