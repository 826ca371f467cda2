/*
 * Checks that the server's property trees survive XML serialization, and that the path-based
 * GetProp and SetProp read and write the right nodes. RoundTrip serializes a tree with
 * XmlSerializer under a given root name and reads it straight back. Each test sets values,
 * round-trips the tree, and reads the values through fields or property paths. The array test also
 * shows that text written by GetProp under a comma-decimal culture is accepted again by SetProp.
 */
using System.Globalization;
using System.IO;
using System.Threading;
using System.Xml.Serialization;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kbase.Alignment;
using Vallerix.Cmm.Server.Interface.Properties.Configuration;
using Vallerix.Cmm.Server.Interface.Properties.Server.TCPServer;
using Xunit;

namespace CmmInterface.Tests
{
    public class PropertyTreeTests
    {
        // The server keeps each tree as XML under a root name of its own ("config", "tcp").
        static T RoundTrip<T>(T tree, string root)
        {
            // The root-name override applies to both writing and reading, so the same serializer
            // instance is used for both halves.
            var ser = new XmlSerializer(typeof(T), new XmlRootAttribute(root));
            var w = new StringWriter();
            ser.Serialize(w, tree);
            return (T)ser.Deserialize(new StringReader(w.ToString()));
        }

        [Fact]
        public void ConfigurationSurvivesXmlWithChangedValues()
        {
            var config = new Configuration();
            // SetProp takes the value as text and converts it to the node's type. Type becomes 3
            // here, which is checked again after the round trip.
            Assert.Equal(RETURN_CODES.RC_OK, config.SetProp(null, "Configuration.Devices.Controller.Connection.Type", "3").Code);
            config.Devices.Controller.Connection.Ethernet.IP = "127.0.0.1";
            config.Devices.Controller.Connection.Ethernet.Port = 5001;
            config.Devices.ProbeHead.IsConfigured = true;
            config.Devices.ProbeHead.Connection.Ethernet.IP = "127.0.0.1";

            var back = RoundTrip(config, "config");

            Assert.Equal(3, back.Devices.Controller.Connection.Type);
            Assert.Equal(5001, back.Devices.Controller.Connection.Ethernet.Port);
            Assert.True(back.Devices.ProbeHead.IsConfigured);
            string ip = null;
            // GetProp writes the value as text into the ref argument and reports success in Code.
            Assert.Equal(RETURN_CODES.RC_OK, back.GetProp(null, "Configuration.Devices.ProbeHead.Connection.Ethernet.IP", ref ip).Code);
            Assert.Equal("127.0.0.1", ip);
            string ht = null;
            // HandTerminal is never set in this test, yet its path still resolves after the round
            // trip.
            Assert.Equal(RETURN_CODES.RC_OK, back.GetProp(null, "Configuration.Devices.HandTerminal.IsConfigured", ref ht).Code);
        }

        [Fact]
        public void TcpPortSurvivesXml()
        {
            var tcp = new TCPServer();
            // A new TCPServer starts with port 1294. The port is changed so the round trip has a
            // value that differs from the default.
            Assert.Equal(1294, tcp.TCP.Port);
            tcp.TCP.Port = 1300;
            string port = null;
            RoundTrip(tcp, "tcp").GetProp(null, "TCPServer.TCP.Port", ref port);
            Assert.Equal("1300", port);
        }

        public class Holder { public TCPServer Tcp; }

        [Fact]
        public void TreeBelowTheDocumentRootSurvivesXml()
        {
            var holder = new Holder { Tcp = new TCPServer() };
            holder.Tcp.TCP.Port = 1300;
            // Here the tree is a field of another object, so it is serialized as a nested element
            // rather than as the document root.
            Assert.Equal(1300, RoundTrip(holder, "holder").Tcp.TCP.Port);
        }

        [Fact]
        public void ArrayPropertyTakesBackTheTextGetPropWrites()
        {
            var alignment = new Alignment();
            alignment.Primary = new[] { 1.5, -2.25, 3 };
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            // Under de-DE the decimal separator is a comma, so the text GetProp writes must be
            // accepted by SetProp under the same culture. The finally block restores the previous
            // culture so the rest of the thread is unaffected.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                string text = null;
                Assert.Equal(RETURN_CODES.RC_OK, alignment.GetProp(null, "Alignment.Primary", ref text).Code);
                Assert.Equal(RETURN_CODES.RC_OK, alignment.SetProp(null, "Alignment.Primary", text).Code);
                Assert.Equal(new[] { 1.5, -2.25, 3 }, alignment.Primary);
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
            // an emptied array can be set again
            Assert.Equal(RETURN_CODES.RC_OK, alignment.SetProp(null, "Alignment.Primary", "").Code);
            // The array is set from comma-separated text after the culture has been restored,
            // giving three values.
            Assert.Equal(RETURN_CODES.RC_OK, alignment.SetProp(null, "Alignment.Primary", "0, 0, -1").Code);
            Assert.Equal(new[] { 0.0, 0, -1 }, alignment.Primary);
        }

        [Theory]
        [InlineData("Configuration.Devices.Controller.Nothing", "1")]
        [InlineData("Configuration.Devices.Controller.Connection.Type", "ethernet")]
        public void BadPathOrValueIsRefused(string path, string value)
        {
            var config = new Configuration();
            // Both an unknown path and a value that is not a number give RC_ERROR. Type keeps its
            // default of 1, so a refused SetProp changes nothing.
            Assert.Equal(RETURN_CODES.RC_ERROR, config.SetProp(null, path, value).Code);
            Assert.Equal(1, config.Devices.Controller.Connection.Type);
        }
    }
}
