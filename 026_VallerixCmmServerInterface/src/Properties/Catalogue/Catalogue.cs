/*
 * Groups three catalogues, for joints, modules and tools, into one property object. Each catalogue
 * is created with the object and has only a getter, so it cannot be swapped out. Callers change
 * entries through the catalogue itself, whose Remove and Clear also remove the matching object
 * found by key.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kjoint;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kmodule;
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Base;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue
{
    public class Catalogue : Property
    {
        private DictionarySerializableCatalogue<Joint> joints = new DictionarySerializableCatalogue<Joint>();
        private DictionarySerializableCatalogue<Module> modules = new DictionarySerializableCatalogue<Module>();
        private DictionarySerializableCatalogue<Tool> tools = new DictionarySerializableCatalogue<Tool>();

        public DictionarySerializableCatalogue<Joint> Joints
        {
            get { return joints; }
        }
        public DictionarySerializableCatalogue<Module> Modules
        {
            get { return modules; }
        }
        public DictionarySerializableCatalogue<Tool> Tools
        {
            get { return tools; }
        }
    }
}
