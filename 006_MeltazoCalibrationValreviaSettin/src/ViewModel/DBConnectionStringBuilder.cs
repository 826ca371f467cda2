using System.Linq;
using System.Text;

namespace Meltazo.Calibration.Valrevia.SettingsModule.ViewModel
{
  /// <summary>
  /// Setttings for DBConnectionstring
  /// </summary>
  public class DBConnectionStringBuilder
  {
    /// <summary>
    /// CatalogName
    /// </summary>
    private string m_catalogName = "ReportingDatabase_01";

    /// <summary>
    /// InstanceName
    /// </summary>
    private string m_instanceName = "RENREPORTING";

    /// <summary>
    /// machineName
    /// </summary>
    private string m_machineName = string.Empty;

    /// <summary>
    /// Password
    /// </summary>
    private string m_password = "<password>";

    /// <summary>
    /// User Id
    /// </summary>
    private string m_userId = "<user-id>";

    /// <summary>
    /// Initializes a new instance of the <see cref="DBConnectionStringBuilder" /> class.
    /// </summary>
    /// <param name="machineName">Name of the machine.</param>
    public DBConnectionStringBuilder(string machineName)
    {
      m_machineName = machineName;

      StringBuilder connection = new StringBuilder();
      // With machine name "LAB1" this gives "Data Source=LAB1\RENREPORTING;" followed by the
      // catalog, user and password parts.
      connection.Append("Data Source=" + m_machineName + "\\" + m_instanceName + ";");
      connection.Append("Initial Catalog=" + m_catalogName + ";");
      connection.Append("User Id=" + m_userId + ";");
      connection.Append("Password=" + m_password + ";");
      // The string is built once in the constructor; later changes to the fields have no effect.
      ConnectionString = connection.ToString();
    }

    /// <summary>
    /// Gets the connection string.
    /// </summary>
    public string ConnectionString { get; private set; }
  }
}
