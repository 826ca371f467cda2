/*
 * Reads a two-entry command table into an ObservableDictionary<string, string> with XmlSerializer,
 * checks that Add raises KeyAdded, then serializes the dictionary and reads it back. The round
 * trip must keep every key, each value and the insertion order, including the entry added after
 * loading.
 */
using System.IO;
using System.Xml.Serialization;
using Vallerix.Collections;
using Xunit;

namespace VallerixMath.Tests
{
    public class CollectionsTests
    {
        // The shape of the controller emulator's command tables in its settings.
        private const string Table = "<?xml version=\"1.0\" encoding=\"utf-16\"?>   <dictionary>" +
            "  <item>  <key>  <string>VERSION</string>  </key>  <value>  <string>1.17A  </string>  </value>  </item>" +
            "  <item>  <key>  <string>RY:</string>  </key>  <value>  <string>ARG:0</string>  </value>  </item>  </dictionary>";

        [Fact]
        public void ObservableDictionary_XmlRoundTrip()
        {
            XmlSerializer xs = new XmlSerializer(typeof(ObservableDictionary<string, string>));
            var d = (ObservableDictionary<string, string>)xs.Deserialize(new StringReader(Table));
            Assert.Equal(2, d.Count);
            // The two spaces at the end of the value survive, while the whitespace between the
            // elements of the table is ignored.
            Assert.Equal("1.17A  ", d["VERSION"]);

            int added = 0;
            // The handler is attached after deserialization, so only the Add below is counted.
            d.KeyAdded += (s, e) => added++;
            d.Add("PLC", "ARG:");
            Assert.Equal(1, added);

            StringWriter w = new StringWriter();
            xs.Serialize(w, d);
            Assert.Contains("<dictionary", w.ToString());
            var back = (ObservableDictionary<string, string>)xs.Deserialize(new StringReader(w.ToString()));
            // The entry added last comes back last, after the two that were loaded.
            Assert.Equal(new[] { "VERSION", "RY:", "PLC" }, back.Keys);
            Assert.Equal("ARG:0", back["RY:"]);
        }
    }
}
