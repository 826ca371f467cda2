/*
 * XML-serialisable persistence settings whose defaults are file storage rooted at the
 * DataRepository application setting and no connection string.
 */
using Meltazo.Calibration.Valrevia.Persistence.Properties;

namespace Meltazo.Calibration.Valrevia.Persistence
{
	public class PersistenceSettings
	{
		public PersistenceSettings()
		{
			Type = PersistenceType.Files;
			RootFolderPath = Settings.Default.DataRepository;
		}

		public PersistenceType Type { get; set; }
		public string RootFolderPath { get; set; }
		public string DatabaseConnectionString { get; set; }
	}
}
