/*
 * Writes two XML files rooted at TangramConfiguration, and reads the second one back.
 * CreateMachineFile streams a fixed machine layout with XmlWriter; the caller supplies only the
 * simulation flag, the two folder and file paths, and the controller's serial port and IP address.
 * CreateToolsFile turns one calibration result into a tip, attaches that tip to four probe objects
 * and serializes them with XmlSerializer inside hand-written Head and probes elements. GetProbe
 * and GetTool go the other way: they deserialize the first probe element and copy its first tip
 * onto a tTool. The nested serializable classes fix the element names, so renaming a property or
 * class changes the file layout that GetProbe expects.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller;
using System.Xml;
using Vallerix.Cmm.Server.Interface.Properties.Base.Ethernet;
using Vallerix.Cmm.Server.Interface.Properties.Base.Rs232;
using Vallerix.Cmm.Server.Devices.Interface;
using System.Xml.Serialization;


namespace Dalnerel.Tangram
{
    public class TConfigFileFactory
    {
        /// <summary>
        /// Create the xml settings so that we can use the indents
        /// </summary>
        private static XmlWriterSettings CreateTangramXmlSettings()
        {
            // Both writers share these settings. With OmitXmlDeclaration set, WriteStartDocument
            // emits no XML declaration line, and Indent gives one element per line.
            return new XmlWriterSettings { OmitXmlDeclaration = true, Indent = true };
        }

        public static void CreateMachineFile(string path, string wpdat, string eaglesocketFolder, Controller communication)
        {
            // This is written as its ToString text into connection/type, apart from the simulation
            // flag computed below.
            string connection_type = communication.Connection.Type.ToString();

            // SIMULACIÓN
            // 0 -> La máquina está conectada al controlador
            // 1 -> La máquina no está conectada al controlador -> Las CMM funcionan en modo simulación
            int connection_type_number = communication.Connection.Type == (int)Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Types.Rs232 ? 1 : 0;
            // Se coge del interface de comunicación la dirección IP
            string ip_controller = communication.Connection.Ethernet.IP;
            // Se coge del interface de comunicación el puerto de comunicación 
            string port_controller = communication.Connection.Rs232.Port.Replace("COM", "");
            // Tipo de cabezal
            string type_head_connection = "0";
            // Controlador del cabezal
            string phead_type = "0";
            // El puerto del protocolo de comunicación es siempre -> 1031
            string port_phead_type = "1031";


            // Each WriteStartElement below is matched by a WriteEndElement. The extra indentation
            // of the arm block only mirrors that nesting, so adding an element means keeping the
            // start and end pairs balanced.
            XmlWriter writer = XmlWriter.Create(path, CreateTangramXmlSettings());

            writer.WriteStartDocument();
            writer.WriteStartElement("TangramConfiguration");

            writer.WriteStartElement("CMM");
            writer.WriteAttributeString("version", "0.1");
            // The version and name attributes are fixed text and do not depend on the controller.
            writer.WriteAttributeString("name", "CODRD_VALLERIX");

            // Indicamos si la máquina está en modo simulación o no, es decir si la máquina está conectada o no.
            writer.WriteStartElement("simulation");
            writer.WriteValue(connection_type_number);
            writer.WriteEndElement();

            // A single arm with index 0 is written. It holds the controller type, both file and
            // folder paths, the head type, the ph block, the connection block and the ovcmm block.
            writer.WriteStartElement("arms");
                writer.WriteStartElement("arm");
                writer.WriteAttributeString("index", "0");

                // Tipo de controlador que se usara Tangram
                writer.WriteStartElement("controllerType");
                writer.WriteValue("VALLERIX");
                writer.WriteEndElement();

                // Fichero de configuración de la máquina (WP.dat)
                writer.WriteStartElement("configurationFile");
                writer.WriteValue(wpdat);
                writer.WriteEndElement();

                writer.WriteStartElement("eagleSocketFolder");
                writer.WriteValue(eaglesocketFolder);
                writer.WriteEndElement();

                writer.WriteStartElement("headType");
                writer.WriteValue(type_head_connection);
                writer.WriteEndElement();

                // The ph block carries the controller and port values fixed above, so the head
                // settings never come from the caller.
                writer.WriteStartElement("ph");

                writer.WriteStartElement("controller");
                writer.WriteValue(phead_type);
                writer.WriteEndElement();

                writer.WriteStartElement("port");
                writer.WriteValue(port_phead_type);
                writer.WriteEndElement();

                writer.WriteEndElement();

                // Both the rs232 port and the socket address are written whatever the connection
                // type, so the file always carries both the port number and the IP.
                writer.WriteStartElement("connection");
                
                writer.WriteStartElement("type");
                writer.WriteValue(connection_type);
                writer.WriteEndElement();
                
                writer.WriteStartElement("rs232");
                writer.WriteStartElement("port");
                writer.WriteValue(port_controller);
                writer.WriteEndElement();
                writer.WriteEndElement();
                
                writer.WriteStartElement("socket");
                writer.WriteStartElement("address");
                writer.WriteValue(ip_controller);
                writer.WriteEndElement();
                writer.WriteEndElement();

                writer.WriteEndElement();

                // The ovcmm block holds an empty configurationFile element and nothing else.
                writer.WriteStartElement("ovcmm");
                writer.WriteStartElement("configurationFile");
                writer.WriteEndElement();
                writer.WriteEndElement();
                

                // This closes arm, and the next line closes arms.
                writer.WriteEndElement();
            writer.WriteEndElement();

            // Every compensation block is written with fixed values: geometric, thermal and
            // uncertainty are disabled, and thermal keeps an askAtRuntimeInterval of 20.
            writer.WriteStartElement("compensations");
            writer.WriteStartElement("geometric");
            writer.WriteStartElement("enabled"); writer.WriteValue("0"); writer.WriteEndElement();
            writer.WriteStartElement("type"); writer.WriteValue("0"); writer.WriteEndElement();
            writer.WriteStartElement("configurationFile"); writer.WriteEndElement();
            writer.WriteEndElement();
            writer.WriteStartElement("thermal");
            writer.WriteStartElement("enabled"); writer.WriteValue("0"); writer.WriteEndElement();
            writer.WriteStartElement("type"); writer.WriteValue("0"); writer.WriteEndElement();
            writer.WriteStartElement("port"); writer.WriteValue("0"); writer.WriteEndElement();
            writer.WriteStartElement("askAtRuntime"); writer.WriteValue("0"); writer.WriteEndElement();
            writer.WriteStartElement("askAtRuntimeInterval"); writer.WriteValue("20"); writer.WriteEndElement();
            writer.WriteEndElement();
            writer.WriteStartElement("uncertainty");
            writer.WriteStartElement("enabled"); writer.WriteValue("0"); writer.WriteEndElement(); 
            writer.WriteStartElement("type"); writer.WriteValue("2"); writer.WriteEndElement(); 
            writer.WriteEndElement();
            writer.WriteEndElement();

            // The input and output ranges are fixed at min 0 and max -1 and are not taken from the
            // controller.
            writer.WriteStartElement("io");
            writer.WriteStartElement("in"); writer.WriteStartElement("min"); writer.WriteValue("0"); writer.WriteEndElement();
                                             writer.WriteStartElement("max"); writer.WriteValue("-1"); writer.WriteEndElement(); writer.WriteEndElement();
            writer.WriteStartElement("out"); writer.WriteStartElement("min"); writer.WriteValue("0"); writer.WriteEndElement();
                                             writer.WriteStartElement("max"); writer.WriteValue("-1"); writer.WriteEndElement(); writer.WriteEndElement();
            writer.WriteEndElement();


            // All three volume axes are written with min and max of 0.
            writer.WriteStartElement("volume");
            writer.WriteStartElement("x"); writer.WriteStartElement("min"); writer.WriteValue("0"); writer.WriteEndElement(); writer.WriteStartElement("max"); writer.WriteValue("0"); writer.WriteEndElement(); writer.WriteEndElement();
            writer.WriteStartElement("y"); writer.WriteStartElement("min"); writer.WriteValue("0"); writer.WriteEndElement(); writer.WriteStartElement("max"); writer.WriteValue("0"); writer.WriteEndElement(); writer.WriteEndElement();
            writer.WriteStartElement("z"); writer.WriteStartElement("min"); writer.WriteValue("0"); writer.WriteEndElement(); writer.WriteStartElement("max"); writer.WriteValue("0"); writer.WriteEndElement(); writer.WriteEndElement();
            writer.WriteEndElement();

            // All four settings flags are written as "1".
            writer.WriteStartElement("settings");
            writer.WriteStartElement("createPreApproach"); writer.WriteValue("1"); writer.WriteEndElement();
            writer.WriteStartElement("allowMultipleHome"); writer.WriteValue("1"); writer.WriteEndElement();
            writer.WriteStartElement("allowProgramRestoreAfterError"); writer.WriteValue("1"); writer.WriteEndElement();
            writer.WriteStartElement("goToCNCConfirmation"); writer.WriteValue("1"); writer.WriteEndElement();
            writer.WriteEndElement();


            writer.WriteEndElement(); // CMM
            writer.WriteEndElement(); // TangramConfiguration

            // WriteEndDocument closes any elements still open, and Close flushes the output and
            // releases the file at path.
            writer.WriteEndDocument();
            writer.Close();
        }
        public enum TController
        {
            NotDefined = 0,
            PHC10_2 = 1,
            VallerixInternalInterface = 2
        }
        public enum THead 
        {
            Fixed = 0,
            Index = 1,
        }
        /// <summary>
        /// The constructors of these classes create their child objects, so CreateToolsFile can set
        /// nested members such as mount.tip.i without null checks. The property names become the
        /// XML element names.
        /// </summary>
        [Serializable]
        public class TMount
        {
            public TDirection tip { get; set; }
            public TDirection led { get; set; }
            public TMount()
            {
                tip = new TDirection();
                led = new TDirection();
            }
        }
        /// <summary>
        /// The components are integers, so every direction stored here has been truncated from its
        /// double source by the casts in CreateToolsFile.
        /// </summary>
        [Serializable]
        public class TDirection
        {
            public int i {get; set;}
            public int j { get; set; }
            public int k { get; set; }
        }
        [Serializable]
        public class TVector
        {
            public double x { get; set; }
            public double y{ get; set; }
            public double z{ get; set; }
        }
        [Serializable]
        public class TToolChanger
        {
            public string name { get; set; }
            public int position { get; set; }
        }
        [Serializable]
        public class TTips
        {
            /// <summary>
            /// XmlElement on a list writes each item as a repeated tip element directly inside
            /// tips, with no extra wrapper element.
            /// </summary>
            [XmlElement("tip")]
            public List<TTip> tip { get; set; }

            public TTips()
            {
                tip = new List<TTip>();
            }
        }
        /// <summary>
        /// The values are distinct powers of two. CreateToolsFile writes only Center, as the
        /// integer 1.
        /// </summary>
        public enum TStarTip
        {
            Undefined = 0,
            Center = 1,
            BackLed = 2,
            RightLed = 4,
            LeftLed = 8,
            FrontLed = 16,
            Custom = 32
        }
        [Serializable]
        public class TAngles
        {
            public double a { get; set; }
            public double b { get; set; } 
        }
        [Serializable]
        public class TAlignment
        {
            public TDirection primary { get; set; }
            public TAlignment()
            {
                primary = new TDirection();
            }
        }
        [Serializable]
        public class TOvCmm
        {
            public string probeType { get; set; }
            public TOvCmm()
            {
            }
        }
        /// <summary>
        /// XmlSerializer needs a public parameterless constructor to deserialize. The
        /// three-argument constructor is used when the result matrices are filled.
        /// </summary>
        [Serializable]
        public class TCalibrationPQRRow
        {
            public double p { get; set; }
            public double q { get; set; }
            public double r { get; set; }
            public TCalibrationPQRRow()
            {
            }
            public TCalibrationPQRRow(double pp, double qq, double rr)
            {
                p = pp;
                q = qq;
                r = rr;
            }
        }
        [Serializable]
        public class TCalibrationMatrix
        {
            /// <summary>
            /// Each row is written as a repeated row element directly inside the matrix element, in
            /// list order.
            /// </summary>
            [XmlElement("row")]
            public List< TCalibrationPQRRow > rows { get; set; }
            public TCalibrationMatrix()
            {
                rows = new List<TCalibrationPQRRow>();
            }
        }
        [Serializable]
        public class TScanning
        {
            public TVector home { get; set; }
            public TCalibrationMatrix matrix { get; set; }
            public TCalibrationMatrix machineMatrix { get; set; }
            public TScanning()
            {
                home = new TVector();
                matrix = new TCalibrationMatrix();
                machineMatrix = new TCalibrationMatrix();
            }
        }
        [Serializable]
        public class TTip
        {
            public string suffix { get; set; }
            public int star {get; set;}
            public TAngles angles { get; set; }
            public TAngles tipAngles { get; set; }
            public TAlignment alignment { get; set; }
            public TOvCmm ovcmm { get; set; }
            public int calibrated { get; set; }
            public string lastCalibrationDate { get; set; }
            public double avoidAngle { get; set; }
            public double bounding { get; set; }
            public TVector offset { get; set; }
            public double tipRadius { get; set; }
            public double formError { get; set; }
            public double sigma { get; set; }
            public TScanning scanning { get; set; }
            public TTip()
            {
                angles = new TAngles();
                tipAngles = new TAngles();
                alignment = new TAlignment();
                ovcmm = new TOvCmm();
                offset = new TVector();
                scanning = new TScanning();
            }
        }

        /// <summary>
        /// The class name becomes the serialized root element name, which is the "probe" element
        /// that GetProbe searches for.
        /// </summary>
        [Serializable]
        public class probe
        {
            public string name { get; set; }
            public string moduleType { get; set; }
            public TMount mount { get; set; }
            public TToolChanger toolChanger { get; set; }
            public TTips tips { get; set; }
            public probe()
            {
                mount = new TMount();
                toolChanger = new TToolChanger();
                tips = new TTips();
            }
        }

        /// <summary>
        /// Copies the tool type, head angles, primary direction and calibration results into one
        /// tip. It then builds four probes that differ only in name, and writes them after a
        /// hand-written header.
        /// </summary>
        public static void CreateToolsFile(string path, tProbeMount probeMount, tTool tool, tAlignment phPosition, tSphere sphereCalibre, tCalibrationResult calibrationResult)
        {
            string version = "0.3";
            string name = "VallerixTools";
            string headType="1";

            // ModuleType 
            string module_type_number = "";
            // A type not listed here leaves module_type_number as the empty string. GetTool's
            // switch maps the same codes back, and code 5 is not used in either direction.
            switch (tool.ModuleType)
            {
                case CMM_PROBE_TYPE.Ball: module_type_number = "0"; break;
                case CMM_PROBE_TYPE.Disk: module_type_number = "1"; break;
                case CMM_PROBE_TYPE.Scanning: module_type_number = "2"; break;
                case CMM_PROBE_TYPE.Star: module_type_number = "3"; break;
                case CMM_PROBE_TYPE.Touch: module_type_number = "4"; break;
                case CMM_PROBE_TYPE.TreeTip: module_type_number = "6"; break;
                case CMM_PROBE_TYPE.Cylinder: module_type_number = "7"; break;
            } 

            TTip tip = new TTip();
            // This string will not be used in the calibration simple
            tip.suffix = "";
            // Center tip
            tip.star = (int)TStarTip.Center;
            // Angles of the probe head position
            tip.angles.a = phPosition.A;
            tip.angles.b = phPosition.B;
            // 0,0 in tip angles default values
            tip.tipAngles.a = 0;
            tip.tipAngles.b = 0;
            // Alignment taken from the tool primary direction
            tip.alignment.primary.i = (int)tool.PrimaryDirection.I;
            tip.alignment.primary.j = (int)tool.PrimaryDirection.J;
            tip.alignment.primary.k = (int)tool.PrimaryDirection.K;


            tip.ovcmm.probeType = "";
            // Tool is calibrated
            tip.calibrated = 1;
            // The calibration results are pushed back to the tool properties
            DateTime now = DateTime.Now;
            // The "s" format gives the sortable local time pattern yyyy-MM-ddTHH:mm:ss, with no
            // time zone.
            tip.lastCalibrationDate = string.Format("{0:s}", now);
            // Value of AV in degrees read from the calibration sphere
            tip.avoidAngle = sphereCalibre.AvoidanceZone;
            // Value of Bounding read from the calibration sphere
            tip.bounding = sphereCalibre.Bounding;
            // Tool offset from the calibration result
            tip.offset.x = calibrationResult.ToolOffset.I;
            tip.offset.y = calibrationResult.ToolOffset.J;
            tip.offset.z = calibrationResult.ToolOffset.K;
            // Radius of ball measured
            tip.tipRadius = calibrationResult.TipRadius;
            // Form error from the calibration result
            tip.formError = calibrationResult.FormError;
            // We put the sigma value as a value
            tip.sigma = calibrationResult.SigmaValue;
            // Home deflection from the calibration result
            tip.scanning.home.x = calibrationResult.HomeDeflection.I;
            tip.scanning.home.y = calibrationResult.HomeDeflection.J;
            tip.scanning.home.z = calibrationResult.HomeDeflection.K;
            // The polynomial Compensation values, PQR are exported to to configuration file
            for (int i = 0; i < 20; i++)
            {
                tip.scanning.matrix.rows.Add(new TCalibrationPQRRow(calibrationResult.PolynomialCoefficients[i, 0], calibrationResult.PolynomialCoefficients[i, 1], calibrationResult.PolynomialCoefficients[i, 2]));
            }
            for (int i = 0; i < 4; i++)
            {
                tip.scanning.machineMatrix.rows.Add(new TCalibrationPQRRow(calibrationResult.MachineCoefficients[i, 0], calibrationResult.MachineCoefficients[i, 1], calibrationResult.MachineCoefficients[i, 2]));
            }

            // All four probes get the same module type and mount directions, and the mount
            // directions are truncated to integers like the tip's alignment.
            probe p = new probe();
            p.name = "Tool_ISO";
            p.moduleType = module_type_number;
            p.mount.tip.i = (int)probeMount.PrimaryDirection.I; p.mount.tip.j = (int)probeMount.PrimaryDirection.J; p.mount.tip.k = (int)probeMount.PrimaryDirection.K;
            p.mount.led.i = (int)probeMount.SecondaryDirection.I; p.mount.led.j = (int)probeMount.SecondaryDirection.J; p.mount.led.k = (int)probeMount.SecondaryDirection.K;
            /* Estos son opcionales y lo escribe Tangram solo en el caso que nuestros cabezales sean motorizados */
            p.toolChanger.name = "";
            p.toolChanger.position = 0;

            // The same TTip instance is added to all four probes, so each serialized probe carries
            // identical tip data.
            p.tips.tip.Add(tip);

            probe p2 = new probe();
            p2.name = "Tool_ISO2";
            p2.moduleType = module_type_number;
            p2.mount.tip.i = (int)probeMount.PrimaryDirection.I; p2.mount.tip.j = (int)probeMount.PrimaryDirection.J; p2.mount.tip.k = (int)probeMount.PrimaryDirection.K;
            p2.mount.led.i = (int)probeMount.SecondaryDirection.I; p2.mount.led.j = (int)probeMount.SecondaryDirection.J; p2.mount.led.k = (int)probeMount.SecondaryDirection.K;
            /* Estos son opcionales y lo escribe Tangram solo en el caso que nuestros cabezales sean motorizados */
            p2.toolChanger.name = "";
            p2.toolChanger.position = 0;

            p2.tips.tip.Add(tip);

            probe p3 = new probe();
            p3.name = "Tool_ISO4";
            p3.moduleType = module_type_number;
            p3.mount.tip.i = (int)probeMount.PrimaryDirection.I; p3.mount.tip.j = (int)probeMount.PrimaryDirection.J; p3.mount.tip.k = (int)probeMount.PrimaryDirection.K;
            p3.mount.led.i = (int)probeMount.SecondaryDirection.I; p3.mount.led.j = (int)probeMount.SecondaryDirection.J; p3.mount.led.k = (int)probeMount.SecondaryDirection.K;
            /* Estos son opcionales y lo escribe Tangram solo en el caso que nuestros cabezales sean motorizados */
            p3.toolChanger.name = "";
            p3.toolChanger.position = 0;

            p3.tips.tip.Add(tip);

            probe p4 = new probe();
            p4.name = "Tool_ISO5";
            p4.moduleType = module_type_number;
            p4.mount.tip.i = (int)probeMount.PrimaryDirection.I; p4.mount.tip.j = (int)probeMount.PrimaryDirection.J; p4.mount.tip.k = (int)probeMount.PrimaryDirection.K;
            p4.mount.led.i = (int)probeMount.SecondaryDirection.I; p4.mount.led.j = (int)probeMount.SecondaryDirection.J; p4.mount.led.k = (int)probeMount.SecondaryDirection.K;
            /* Estos son opcionales y lo escribe Tangram solo en el caso que nuestros cabezales sean motorizados */
            p4.toolChanger.name = "";
            p4.toolChanger.position = 0;

            p4.tips.tip.Add(tip);

            // The single empty prefix mapping stops XmlSerializer from adding xsi and xsd
            // namespace declarations to each probe element.
            XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
            ns.Add("", "");
            XmlWriter writer = XmlWriter.Create(path, CreateTangramXmlSettings());

            // The serializer writes each probe into the probes element that is open at this point.
            // The probes, Head and TangramConfiguration elements are closed by hand afterwards.
            writer.WriteStartDocument();
            writer.WriteStartElement("TangramConfiguration");
            writer.WriteStartElement("Head");
            writer.WriteAttributeString("version", version);
            writer.WriteAttributeString("name", name);
            writer.WriteAttributeString("headType", headType);
            writer.WriteStartElement("probes");

            // Any exception from serialization is discarded. The three closing elements and Close
            // still run afterwards.
            try
            {
                XmlSerializer serializer = new XmlSerializer(typeof(probe));
                /* probe */
                serializer.Serialize(writer, p, ns);
                serializer.Serialize(writer, p2, ns);
                serializer.Serialize(writer, p3, ns);
                serializer.Serialize(writer, p4, ns);
            }
            catch (Exception)
            {
            }

            /* probes */
            writer.WriteEndElement();
            /* Head */
            writer.WriteEndElement();
            /* TangramConfiguration */
            writer.WriteEndElement();

            writer.WriteEndDocument();
            writer.Close();
            
        }

        /// <summary>
        /// Returns the first probe element in the file, or null when the file is missing or reading
        /// it throws. elementName does not take part in the lookup.
        /// </summary>
        public static probe GetProbe(string path, string elementName)
        {
            probe retVal = null;
            XmlSerializer serializer = new XmlSerializer(typeof(probe));
            if (!File.Exists(path))
            {
                return null;
            }

            using (XmlReader reader = XmlReader.Create(path))
            {
                try
                {
                    // ReadToDescendant moves to the first probe element at any depth. ReadSubtree
                    // limits the deserializer to that element, so only the first of the four
                    // written probes is returned.
                    reader.ReadToDescendant("probe");
                    retVal = (probe)serializer.Deserialize(reader.ReadSubtree());
                    reader.Close();
                }
                catch (Exception)
                {
                    return null;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Maps the first probe and its first tip back to a tool; a file that GetProbe can't read
        /// gives the empty tool.
        /// </summary>
        public static tTool GetTool(string path, string elementName)
        {
            tTool tool = new tTool();
            probe p = GetProbe(path, elementName);
            if (p == null)
                return tool;

            // TYPE
            switch (p.moduleType)
            {
                case "0": tool.ModuleType = CMM_PROBE_TYPE.Ball; break;
                case "1": tool.ModuleType = CMM_PROBE_TYPE.Disk; break;
                case "2": tool.ModuleType = CMM_PROBE_TYPE.Scanning; break;
                case "3": tool.ModuleType = CMM_PROBE_TYPE.Star; break;
                case "4": tool.ModuleType = CMM_PROBE_TYPE.Touch; break;
                case "6": tool.ModuleType = CMM_PROBE_TYPE.TreeTip; break;
                case "7": tool.ModuleType = CMM_PROBE_TYPE.Cylinder; break;
            }

            // Only the first tip is read. An empty tip list leaves direction, offsets and radius
            // at their defaults.
            if (p.tips.tip.Count > 0)
            {
                // ALIGNMENT
                tool.PrimaryDirection.I = p.tips.tip[0].alignment.primary.i;
                tool.PrimaryDirection.J = p.tips.tip[0].alignment.primary.j;
                tool.PrimaryDirection.K = p.tips.tip[0].alignment.primary.k;

                // VIRTUAL CENTER
                tool.HomeOffset.I = p.tips.tip[0].scanning.home.x;
                tool.HomeOffset.J = p.tips.tip[0].scanning.home.y;
                tool.HomeOffset.K = p.tips.tip[0].scanning.home.z;

                // RADIUS
                tool.TipRadius = p.tips.tip[0].tipRadius;

                // The offset returns as written, while the primary direction above returns only as
                // the truncated integers that were stored.
                tool.Offset.I = p.tips.tip[0].offset.x;
                tool.Offset.J = p.tips.tip[0].offset.y;
                tool.Offset.K = p.tips.tip[0].offset.z;
            }

            return tool;
        }
    }
}
