using System.CodeDom.Compiler;

namespace Meltazo.Tamhini.Remoting.Data
{
	/// <summary>
	/// Specifies the sequences available to the user when generating program specifications.
	/// </summary>
	public enum WcfTargetSequenceKind
	{
		/// <summary>
		/// Linear target sequence.
		/// </summary>
		Linear,

		/// <summary>
		/// Pilgrim target sequence.
		/// </summary>
		Pilgrim,

		/// <summary>
		/// Pendulum target sequence.
		/// </summary>
		Pendulum,

		/// <summary>
		/// ISO 10360 target sequence.
		/// </summary>
		Iso10360
	}
}
