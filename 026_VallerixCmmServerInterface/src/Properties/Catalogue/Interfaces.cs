/*
 * Contracts for catalogue objects: IKbase gives each one an ID, Name, Type and Parent, a settable
 * Position, Offset and Alignment, and operations to clone, remove, calculate and attach child
 * objects. The module, head, joint and stylus interfaces build on it, and heads and styli are also
 * modules that hold a joint list. Tool contracts stack in nested namespaces: Base adds tool and
 * module types, a module list and a head lookup; No adds GoToPar; Ref adds PtMeasPar. Meas,
 * Optical and Scan each extend Ref with a qualification and their own parameters.
 */
using System;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kbase.Alignment;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue
{
	#region IKbase
	public interface IKbase : IProperty
	{
		string ID
		{
			get;
		}
		string Name
		{
			get;
		}
		string Type
		{
			get;
		}
		string Parent
		{
			get;
		}
		double[] Position
		{
			get; set;
		}
		double[] Offset
		{
			get;set;
		}
		Kbase.Alignment.Alignment Alignment
		{
			get; set;
		}
		/// <summary>
		/// Clone takes the name and parent to give the copy it returns.
		/// </summary>
		IKbase Clone(string name, string parent);
		void Remove();
		void Calculate();
		void AddSubObject(IKbase k);
	}
	#endregion

	#region IKhead
	public interface IKhead : IKmodule, IKbase, IProperty
	{
		Khead.Head Head
		{
			get;
		}
	}
	#endregion

	#region IKjoint
	public interface IKjoint : IKbase, IProperty
	{
		Kjoint.Parameters.Parameters Parameters
		{
			get;
		}

		Kjoint.Mounting.Mounting Mounting
		{
			get;
		}
	}
	#endregion

	#region IKmodule
	public interface IKmodule : IKbase, IProperty
	{
		ListSerializable<Kjoint.Joint> Joint
		{
			get;
		}
		void UpdateJoints();
	}
	#endregion

	#region IKstylus
	public interface IKstylus : IKmodule, IKbase, IProperty
	{
		Kstylus.Stylus.Stylus Stylus
		{
			get;
		}
	}
	#endregion

	#region IKtool
	namespace Ktool {
		namespace Meas {
			public interface IKtool : Ref.IKtool, No.IKtool, Base.IKtool, IKbase, IProperty
			{
				double TipRadius
				{
					get;
					set;
				}

				Qualification.Qualification Qualification
				{
					get;
				}
			}
		}

		namespace Optical {
			public interface IKtool : Ref.IKtool, No.IKtool, Base.IKtool, IKbase, IProperty
			{
				Qualification.Qualification Qualification
				{
					get;
				}

				double[] CompensationCoefficients
				{
					get;
					set;
				}

				OpticalPar.OpticalPar OpticalPar
				{
					get;
				}
			}
		}

		namespace Scan {
			public interface IKtool : Ref.IKtool, No.IKtool, Base.IKtool, IKbase, IProperty
			{
				double TipRadius
				{
					get;
					set;
				}

				double[] HomeOffset
				{
					get;
					set;
				}

				double[] MachineCoefficients
				{
					get;
					set;
				}

				double[] CompensationCoefficients
				{
					get;
					set;
				}

				Qualification.Qualification Qualification
				{
					get;
				}

				/// <summary>
				/// The new modifier hides any same-named member inherited through the base
				/// interfaces, so access through this interface gets ScanPar.ScanPar.
				/// </summary>
				new ScanPar.ScanPar ScanPar
				{
					get;
				}
			}
		}

		namespace No {
			public interface IKtool : Base.IKtool, IKbase, IProperty
			{
				GoToPar.GoToPar GoToPar
				{
					get;
				}
			}
		}

		namespace Ref {
			public interface IKtool : No.IKtool, Base.IKtool, IKbase, IProperty
			{
				/// <summary>
				/// As with Scan, new hides any inherited PtMeasPar, so access through this
				/// interface resolves to this typed one.
				/// </summary>
				new PtMeasPar.PtMeasPar PtMeasPar
				{
					get;
				}
			}
		}

		namespace Base {
			public interface IKtool : IKbase, IProperty
			{
				Devices.Interface.tTool getWpcTool();
				string ToolType
				{
					get;
				}
				string ModuleType
				{
					get;
				}
				ListSerializable<Kmodule.Module> Module
				{
					get;
				}
				Kmodule.Module getHead();
			}
		}
	}
	#endregion


}
