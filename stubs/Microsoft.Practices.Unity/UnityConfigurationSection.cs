// Stand-in for Unity 3's Microsoft.Practices.Unity.Configuration: reads the <unity> section of a .config
// (alias, assembly, namespace, container, register with mapTo/name and lifetime) into a container.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using System.Xml;
using System.Xml.Linq;

namespace Microsoft.Practices.Unity.Configuration
{
    public class UnityConfigurationSection : ConfigurationSection
    {
        private XElement m_section;

        protected override void DeserializeSection(XmlReader reader)
        {
            m_section = XElement.Load(reader);
        }

        /// <summary>Applies the registrations of the named container element (the unnamed one for null or "").</summary>
        public IUnityContainer Configure(IUnityContainer container, string configuredContainerName)
        {
            if (m_section == null)
                throw new ConfigurationErrorsException("The unity section holds no configuration.");

            var aliases = new Dictionary<string, string>(StringComparer.Ordinal);
            foreach (var alias in Children(m_section, "alias"))
                aliases[(string)alias.Attribute("alias")] = (string)alias.Attribute("type");
            var assemblies = Children(m_section, "assembly").Select(a => (string)a.Attribute("name")).ToList();
            var namespaces = Children(m_section, "namespace").Select(a => (string)a.Attribute("name")).ToList();

            string wanted = configuredContainerName ?? string.Empty;
            var containerElement = Children(m_section, "container").FirstOrDefault(c => ((string)c.Attribute("name") ?? string.Empty) == wanted);
            if (containerElement == null)
                throw new ArgumentException("No container named \"" + configuredContainerName + "\" in the unity section.", "configuredContainerName");

            Func<string, Type> resolve = name => ResolveType(name, aliases, assemblies, namespaces);
            foreach (var register in Children(containerElement, "register"))
            {
                Type from = resolve((string)register.Attribute("type"));
                string mapTo = (string)register.Attribute("mapTo");
                Type to = mapTo == null ? null : resolve(mapTo);
                var lifetime = Children(register, "lifetime").FirstOrDefault();
                // Child elements of register other than lifetime, such as constructor, property or
                // method, are ignored here, whereas Unity's configuration applies them as
                // injection members.
                container.RegisterType(from, to, (string)register.Attribute("name"),
                    lifetime == null ? null : CreateLifetime((string)lifetime.Attribute("type"), resolve));
            }

            return container;
        }

        private static IEnumerable<XElement> Children(XElement parent, string localName)
        {
            return parent.Elements().Where(e => e.Name.LocalName == localName);
        }

        /// <summary>
        /// Only the singleton, transient and external aliases are built in here; Unity's other
        /// lifetime aliases, such as perthread and hierarchical, fall to the default branch and
        /// must resolve as type names.
        /// </summary>
        private static LifetimeManager CreateLifetime(string name, Func<string, Type> resolve)
        {
            switch (name)
            {
                case "singleton":
                    return new ContainerControlledLifetimeManager();
                case "transient":
                    return new TransientLifetimeManager();
                case "external":
                    return new ExternallyControlledLifetimeManager();
                default:
                    return (LifetimeManager)Activator.CreateInstance(resolve(name));
            }
        }

        private static Type ResolveType(string name, IDictionary<string, string> aliases, IList<string> assemblies, IList<string> namespaces)
        {
            string typeName;
            if (aliases.TryGetValue(name, out typeName))
                name = typeName;

            Type type = Type.GetType(name, false);
            if (type != null)
                return type;

            foreach (var assembly in assemblies.Concat(new[] { typeof(IUnityContainer).Assembly.FullName }))
            {
                foreach (var ns in new[] { string.Empty }.Concat(namespaces))
                {
                    type = Type.GetType((ns.Length == 0 ? name : ns + "." + name) + ", " + assembly, false);
                    if (type != null)
                        return type;
                }
            }

            throw new ConfigurationErrorsException("The type name or alias " + name + " could not be resolved.");
        }
    }
}
