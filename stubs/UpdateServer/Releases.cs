// Stand-in for the software-update web service: the published releases it compares a client's version with.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.Script.Serialization;
using System.Xml.Linq;

namespace UpdateServer
{
    public class Release
    {
        public Guid Product;
        public string Name;
        public Version Version;
        public string Url;
        public bool Required;
        public string Description;
        public List<string> Highlights = new List<string>();
    }

    public class Releases
    {
        private readonly List<Release> m_releases;

        public Releases(IEnumerable<Release> releases)
        {
            m_releases = releases.ToList();
        }

        public static Releases Load(string file)
        {
            return new Releases(XDocument.Load(file).Root.Elements("release").Select(r => new Release
            {
                Product = new Guid((string)r.Attribute("product")),
                Name = (string)r.Attribute("name"),
                Version = new Version((string)r.Attribute("version")),
                Url = (string)r.Attribute("url"),
                Required = (bool?)r.Attribute("required") ?? false,
                Description = (string)r.Element("description"),
                Highlights = r.Elements("highlight").Select(h => h.Value).ToList()
            }));
        }

        /// <summary>The newest release of the product, or null when it is unknown.</summary>
        public Release Latest(Guid product)
        {
            return m_releases.Where(r => r.Product == product).OrderByDescending(r => r.Version).FirstOrDefault();
        }

        /// <summary>
        /// What the service answers for a client at the given version: an update only when a newer
        /// release exists; its Description is the release as JSON for the client to read.
        /// </summary>
        public (bool available, string description, string url, bool required) Check(Guid product, Version current)
        {
            var latest = Latest(product);
            if (latest == null || latest.Version <= current)
                return (false, null, null, false);
            var json = new JavaScriptSerializer().Serialize(new Dictionary<string, object>
            {
                { "ProductName", latest.Name },
                { "ProductVersion", latest.Version.ToString() },
                { "Description", latest.Description },
                { "Highlights", latest.Highlights }
            });
            return (true, json, latest.Url, latest.Required);
        }
    }
}
