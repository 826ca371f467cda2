namespace Meltazo.Calibration
{
	/// <summary>
	/// Represents a status of storability
	/// </summary>
	public interface IPersistStatus
	{
		/// <summary>
		/// Gets a value that is typically read during a save
		/// and is supposed to be modified before saving.
		/// </summary>
		/// <value>True if data has been modified and needs saving</value>
		bool IsDirty { get; }

		/// <summary>
		/// Clears the dirty bit after saving the data into the file
		/// </summary>
		void Clean();
	}
}
