/*
 * Builds connection strings for the SQL Server database and the MongoDB server from the configured
 * network address and the application database mode. CreateConnectionString chooses a local
 * SQLEXPRESS catalog with Windows authentication when the mode is "test", otherwise a named
 * XCALSQLEXPRESS instance, local or at the configured address, using an SQL login and a catalog
 * name suffixed by the mode. The static ForceUsingCommandLine flag is shared by all instances and
 * forces local servers for both databases whatever address is configured.
 */
using System.Data.SqlClient;
using Microsoft.Practices.Unity.Utility;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Services
{
    public class ConnectionBuilder
    {
        /// <summary>
        /// Base catalog name used by both SQL connection strings and returned by CatalogName.
        /// </summary>
        private static string m_catalogName = "Meltazo.Calibration.Carto";
        private readonly IDatabaseConfigurationService m_databaseConfigurationService;
        public ConnectionBuilder(IDatabaseConfigurationService databaseConfigurationService)
        {
            // Guard rejects a null service with an exception, so a constructed instance always
            // holds one.
            Guard.ArgumentNotNull(databaseConfigurationService, "databaseConfigurationService");
            m_databaseConfigurationService = databaseConfigurationService;
        }
        public static bool ForceUsingCommandLine { get; set; }
        public string CreateConnectionString()
        {
            // The comparison ignores case, so "Test" or "TEST" also selects the test string; any
            // other non-blank mode goes to CartoConnectionString and becomes a catalog suffix
            // there.
            if (!string.IsNullOrWhiteSpace(SettingsManager.Instance.ApplicationDatabaseMode)
                && SettingsManager.Instance.ApplicationDatabaseMode.Equals("test", System.StringComparison.InvariantCultureIgnoreCase))
            {
                return TestConnectionString();
            }

            return CartoConnectionString();
        }
        public string CreateMongoDbConnectionString()
        {
            var connectionString = "";

            if (ForceUsingCommandLine)
            {
                // Every branch uses port 27016; only the host part varies.
                connectionString = "mongodb://127.0.0.1:27016";

                return connectionString;
            }

            if (m_databaseConfigurationService != null)
            {
                if (string.IsNullOrWhiteSpace(m_databaseConfigurationService.Current.NetworkAddress) || m_databaseConfigurationService.Current.NetworkAddress.Trim().Equals("."))
                {
                    // Localhost
                    connectionString = "mongodb://127.0.0.1:27016";
                }
                else
                {
                    // If a network address was provided then use this for the connection string
                    connectionString = $"mongodb://{m_databaseConfigurationService.Current.NetworkAddress}:27016";
                }
            }
            else
            {
                connectionString = "mongodb://127.0.0.1:27016";
            }
            return connectionString;
        }
        public static string CatalogName
        {
            get
            {
                return m_catalogName;
            }
        }

        #region Private Methods

        /// <summary>
        /// Ignores the configured address, ForceUsingCommandLine and the mode suffix: it always
        /// targets the local SQLEXPRESS instance with the bare catalog name and no connection
        /// pooling.
        /// </summary>
        private static string TestConnectionString()
        {
            SqlConnectionStringBuilder sqlConnection = new SqlConnectionStringBuilder();
            sqlConnection.DataSource = ".\\SQLEXPRESS";
            sqlConnection.Pooling = false;
            sqlConnection.InitialCatalog = m_catalogName;
            sqlConnection.IntegratedSecurity = true;
            return sqlConnection.ConnectionString;
        }

        private string CartoConnectionString()
        {
            SqlConnectionStringBuilder sqlConnection = new SqlConnectionStringBuilder();
            var instanceName = "XCALSQLEXPRESS";

            if (ForceUsingCommandLine || m_databaseConfigurationService == null)
            {
                sqlConnection.DataSource = ".\\" + instanceName;
            }
            else
            {
                if (string.IsNullOrWhiteSpace(m_databaseConfigurationService.Current.NetworkAddress))
                {
                    sqlConnection.DataSource = ".\\" + instanceName;
                }
                else
                {
                    // If a network address was provided then use this for the connection string
                    sqlConnection["Server"] = m_databaseConfigurationService.Current.NetworkAddress + "\\" + instanceName;

                }
            }

            var catalogName = m_catalogName;
            if (!string.IsNullOrWhiteSpace(SettingsManager.Instance.ApplicationDatabaseMode))
            {
                // Example: mode "dev" gives the catalog "Meltazo.Calibration.Carto.dev".
                catalogName = catalogName + "." + SettingsManager.Instance.ApplicationDatabaseMode;
            }

            sqlConnection.InitialCatalog = catalogName;
            sqlConnection.UserID = "sa";
            sqlConnection.Password = "<DATABASE_PASSWORD>";

            return sqlConnection.ConnectionString;

        }
        #endregion
    }
}
