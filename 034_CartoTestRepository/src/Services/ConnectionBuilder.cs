/*
 * Builds the SQL Server connection string used by the data layer. CreateConnectionString is the
 * public entry point and delegates to CartoConnectionString. That method assembles the string with
 * SqlConnectionStringBuilder, which formats and escapes each value.
 */
namespace CartoTestRepository.Services
{
    using System.Data.SqlClient;

    public class ConnectionBuilder
    {
        #region Private Constructors

        /// <summary>
        /// Private, so the class is used only through its static method.
        /// </summary>
        private ConnectionBuilder()
        {
        }

        #endregion Private Constructors

        #region Public Methods

        public static string CreateConnectionString()
        {
            //You may construct the conneciton string here when you migrate to a new 
            //SUT (new folder) or use the designers implementatoin here.
            return CartoConnectionString();
        }

        #endregion Public Methods

        #region Private Methods

        private static string CartoConnectionString()
        {
            var sb = new SqlConnectionStringBuilder();

            string sqlExpressString = @"XCALSQLEXPRESS";
            // The .\ prefix names a SQL Server instance on the local machine.
            sb.DataSource = @".\" + sqlExpressString;
            // This is the same database name that the DataContext's Database attribute declares.
            var catalogName = m_catalogName;
            sb.InitialCatalog = catalogName;
            // Uses SQL Server authentication rather than Windows integrated security.
            sb.UserID = "sa";
            sb.Password = "<PASSWORD>";
            return sb.ConnectionString;
        }

        #endregion Private Methods

        #region Private Fields

        private static string m_catalogName = "Meltazo.Calibration.Carto";

        #endregion Private Fields
    }
}
