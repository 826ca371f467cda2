/*
 * Loads one setting, the test repository name, from an XML file next to the executing assembly.
 * When no such file exists, it writes a default file with an empty name.
 * ApiTestRepositoryConfigManager exposes a single lazily created instance whose constructor does
 * the load, so the file is read or written only on the first access to Instance.
 */
using System.Linq;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Reflection;

namespace Meltazo.Calibration.Valrevia.Api
{
  public class ApiTestRepositoryConfig
  {
    public string TestRepositoryName { get; set; }
  }

  public class ApiTestRepositoryConfigManager
  {
    private static readonly string SettingsPath = @"ApiTestRepositoryConfig.xml";

    private static ApiTestRepositoryConfigManager m_instance;

    private ApiTestRepositoryConfigManager()
    {
      LoadSettingsFromXml();
    }

    public static ApiTestRepositoryConfigManager Instance
    {
      get
      {
        if (m_instance == null)
        {
          m_instance = new ApiTestRepositoryConfigManager();
        }
        return m_instance;
      }
    }

    public ApiTestRepositoryConfig Configuration { get; private set; }

    /// <summary>
    /// Loads the settings from the xml.
    /// </summary>
    private void LoadSettingsFromXml()
    {
      string settingsFullPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
          + "\\" + SettingsPath;
      // If the file exists but CanDeserialize rejects its root element, Configuration stays null
      // and the file is left untouched.
      if (new FileInfo(settingsFullPath).Exists)
      {
        // deserialize
        XmlSerializer xmlSerializer = new XmlSerializer(typeof(ApiTestRepositoryConfig));
        XmlReader xmlReader = XmlReader.Create(settingsFullPath);
        if (xmlSerializer.CanDeserialize(xmlReader))
        {
          Configuration = (ApiTestRepositoryConfig)xmlSerializer.Deserialize(xmlReader);
        }
        xmlReader.Close();
      }
      else
      {
        // create default config
        Configuration = new ApiTestRepositoryConfig();
        // Created and saved only when the file is absent; later runs read this empty name back
        // from the file.
        Configuration.TestRepositoryName = string.Empty;

        // serialize
        XmlSerializer xmlSerializer = new XmlSerializer(typeof(ApiTestRepositoryConfig));
        XmlWriter xmlWriter = XmlWriter.Create(settingsFullPath);
        xmlSerializer.Serialize(xmlWriter, Configuration);
        xmlWriter.Close();
      }
    }
  }
}
