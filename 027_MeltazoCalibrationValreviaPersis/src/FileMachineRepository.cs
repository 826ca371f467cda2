/*
 * Keeps per-machine data on disk below the configured data root, in a Machines folder that holds
 * one subfolder per machine named by its Guid, each with a TestSessionCatalogue.xml. Each disk
 * operation first sets the process-wide current directory to the entry assembly's folder, so a
 * relative root path resolves there, and any other code that relies on the current directory sees
 * the change. Catalogues are found by scanning the subfolders for a name that parses to the wanted
 * Guid, and they are read and written with XmlSerializer. A machine description can also be read
 * from a calibration XML file into a MachineInfo with its axes.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using System.Xml.Serialization;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Machine;
using Meltazo.Calibration.Valrevia.Model.Session;

namespace Meltazo.Calibration.Valrevia.Persistence
{
    [ExcludeFromCodeCoverage]
    public class FileMachineRepository : IMachineRepository
    {
        private string m_path = Path.GetDirectoryName(Assembly.GetEntryAssembly().CodeBase);

        public FileMachineRepository()
        {
            if (m_path.StartsWith(@"file:\", StringComparison.OrdinalIgnoreCase))
            {
                m_path = m_path.Remove(0, 6);
            }
        }

        /// <summary>
        /// Returns the first machine whose Uri equals machineId.ToString(), or null when machineId
        /// is null or nothing matches.
        /// </summary>
        public MachineInfo GetMachine(object machineId)
        {
            MachineInfo returnMachine = null;

            IList<MachineInfo> machines = GetAllMachines();
            foreach (MachineInfo m in machines)
            {
                if (machineId != null && m.Uri.Equals(machineId.ToString()))
                {
                    returnMachine = m;
                    break;
                }
            }

            return returnMachine;
        }

        /// <summary>
        /// Returns null when no subfolder name parses to machineId; if the matching folder lacks
        /// TestSessionCatalogue.xml, the StreamReader constructor throws FileNotFoundException.
        /// </summary>
        public TestSessionCatalogue GetSessionCatalogue(Guid machineId)
        {
            TestSessionCatalogue catalogue = null;
            // The current-directory change is process-wide and lasts after the call; it lets a
            // relative RootFolderPath resolve against the application folder.
            Directory.SetCurrentDirectory(m_path);
            // Throws DirectoryNotFoundException while the Machines folder does not exist yet.
            IEnumerable<string> dirList = Directory.EnumerateDirectories(PersistenceModuleSettings.Instance.Settings.RootFolderPath + "\\Machines\\");
            foreach (string dir in dirList)
            {
                DirectoryInfo machineFolder = new DirectoryInfo(dir);
                Guid machineid;

                // Folders whose names are not Guids are skipped; Guid.TryParse also accepts a Guid
                // in braces, so a folder named that way matches too.
                if (Guid.TryParse(machineFolder.Name, out machineid))
                {
                    if (machineid == machineId)
                    {
                        XmlSerializer xs = new XmlSerializer(typeof(TestSessionCatalogue));
                        TextReader sr = new StreamReader(machineFolder.FullName + "\\TestSessionCatalogue.xml");
                        catalogue = (TestSessionCatalogue)xs.Deserialize(sr);
                        sr.Close();
                        break;
                    }
                }
            }
            return catalogue;
        }

        /// <summary>
        /// When no folder matches catalogue.MachineId, nothing is written and no error is raised,
        /// so the machine must be added first.
        /// </summary>
        public void UpdateSessionCatalogue(TestSessionCatalogue catalogue)
        {
            // Update existing Machine Catalogue
            Guid macId = catalogue.MachineId;

            Directory.SetCurrentDirectory(m_path);
            IEnumerable<string> dirList = Directory.EnumerateDirectories(PersistenceModuleSettings.Instance.Settings.RootFolderPath + "\\Machines\\");
            foreach (string dir in dirList)
            {
                DirectoryInfo machineFolder = new DirectoryInfo(dir);
                Guid machineid;

                if (Guid.TryParse(machineFolder.Name, out machineid))
                {
                    if (machineid == macId)
                    {
                        try
                        {
                            XmlSerializer xs = new XmlSerializer(typeof(TestSessionCatalogue));
                            // StreamWriter creates or truncates the file, so the previous
                            // catalogue is replaced entirely.
                            TextWriter ws = new StreamWriter(machineFolder.FullName + "\\TestSessionCatalogue.xml");
                            xs.Serialize(ws, catalogue);
                            ws.Close();
                            break;
                        }
                        catch (Exception)
                        {
                            throw;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Adds the machine's folder under the data root, where its session catalogue is kept.
        /// </summary>
        public void Add(MachineInfo machine)
        {
            Directory.SetCurrentDirectory(m_path);
            // CreateDirectory builds any missing parent folders and does nothing for an existing
            // folder, so repeating Add is harmless; the Id's string form passes the Guid.TryParse
            // scans in the catalogue methods.
            Directory.CreateDirectory(PersistenceModuleSettings.Instance.Settings.RootFolderPath + "\\Machines\\" + machine.Id);
        }

        public MachineInfo GetFirstMachine()
        {
            return null;
        }

        public IList<MachineInfo> GetAllMachines()
        {
            IList<MachineInfo> list = new List<MachineInfo>();

            return list;
        }

        /// <summary>
        /// Parses a Calibration XML file into XDocument and creates a MachineInfo object
        /// </summary>
        /// <param name="path">the file path to the Calibration XML file</param>
        /// <returns>A MachineInfo object</returns>
        private MachineInfo ParseMachineXml(string path)
        {
            // Each field comes from the first element of that name anywhere in the document; a
            // missing element makes First throw InvalidOperationException, and a malformed ID or
            // spindle count makes Parse throw FormatException.
            MachineInfo machine = new MachineInfo();
            XDocument xml = XDocument.Load(path);

            // The string compared with node.Name becomes an XName without a namespace, so elements
            // in an XML namespace never match.
            string id = xml.Descendants().Where(node => node.Name == "ID").First().Value;
            machine.Id = Guid.Parse(id);

            machine.Name = xml.Descendants().Where(node => node.Name == "Name").First().Value;
            machine.Description = xml.Descendants().Where(node => node.Name == "Description").First().Value;
            machine.Manufacturer = xml.Descendants().Where(node => node.Name == "Manufacturer").First().Value;
            machine.Model = xml.Descendants().Where(node => node.Name == "Model").First().Value;
            machine.SerialNumber = xml.Descendants().Where(node => node.Name == "SerialNumber").First().Value;
            machine.Controller = xml.Descendants().Where(node => node.Name == "Controller").First().Value;
            machine.MachineType = xml.Descendants().Where(node => node.Name == "MachineType").First().Value;
            machine.Location = xml.Descendants().Where(node => node.Name == "Location").First().Value;

            string spindleCount = xml.Descendants().Where(node => node.Name == "NumberOfSpindles").First().Value;
            machine.NumberOfSpindles = int.Parse(spindleCount);
            
            machine.Axes = ParseAxes(xml);

            return machine;
        }

        /// <summary>
        /// Creates a list of MachineAxis using from a Machine XDocument
        /// </summary>
        /// <param name="xml">A Machine XDocument</param>
        private IList<IMachineAxis> ParseAxes(XDocument xml)
        {
            IList<IMachineAxis> axes = new List<IMachineAxis>();
            // Each MachineAxis element anywhere in the document yields one axis built from its
            // first descendant ID and Name; with no such elements the list is empty.
            IEnumerable<XElement> axisNodes = xml.Descendants().Where(node => node.Name == "MachineAxis");
            foreach (XElement axisNode in axisNodes)
            {
                MachineAxis axis = new MachineAxis();
                string id = axisNode.Descendants().Where(node => node.Name == "ID").First().Value;

                axis.Id = Guid.Parse(id);
                axis.Name = axisNode.Descendants().Where(node => node.Name == "Name").First().Value;
                axes.Add(axis);
            }

            return axes;
        }
    }
}
