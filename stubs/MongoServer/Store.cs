// Stand-in for a MongoDB server: the documents and indexes of each collection ("db.collection"), kept in memory
// and, when a data folder is given, written to <folder>/<db.collection>.bson after each change.
using System.Collections.Generic;
using System.IO;
using System.Linq;
using MongoDB.Bson;
using MongoDB.Bson.IO;
using MongoDB.Bson.Serialization;

namespace MongoServer
{
    public class Collection
    {
        public readonly List<BsonDocument> Documents = new List<BsonDocument>();

        public readonly List<BsonDocument> Indexes = new List<BsonDocument>
        {
            new BsonDocument { { "v", 2 }, { "key", new BsonDocument("_id", 1) }, { "name", "_id_" } }
        };
    }

    public class Store
    {
        private readonly string m_folder;

        public Store(string dataFolder = null)
        {
            m_folder = dataFolder;
            if (m_folder == null) return;
            Directory.CreateDirectory(m_folder);
            foreach (var file in Directory.GetFiles(m_folder, "*.bson"))
            {
                // Only documents are read back, so a reloaded collection has just the default _id
                // index, while a real server keeps created indexes across restarts.
                var collection = new Collection();
                using (var reader = new BsonBinaryReader(File.OpenRead(file)))
                {
                    while (!reader.IsAtEndOfFile())
                        collection.Documents.Add(BsonSerializer.Deserialize<BsonDocument>(reader));
                }
                Collections[Path.GetFileNameWithoutExtension(file)] = collection;
            }
        }

        /// <summary>Collections by namespace "db.collection". Lock the store while using it.</summary>
        public Dictionary<string, Collection> Collections { get; } = new Dictionary<string, Collection>();

        public Collection Get(string ns, bool create)
        {
            Collection c;
            if (!Collections.TryGetValue(ns, out c) && create) Collections[ns] = c = new Collection();
            return c;
        }

        public IEnumerable<string> Names(string db)
        {
            return Collections.Keys.Where(k => k.StartsWith(db + ".")).Select(k => k.Substring(db.Length + 1)).ToList();
        }

        public void Drop(string ns)
        {
            Collections.Remove(ns);
            if (m_folder != null) File.Delete(Path.Combine(m_folder, ns + ".bson"));
        }

        /// <summary>
        /// Rewrites the whole collection file from memory on each call, unlike a real server's
        /// storage engine.
        /// </summary>
        public void Save(string ns)
        {
            Collection c;
            if (m_folder == null || !Collections.TryGetValue(ns, out c)) return;
            using (var file = File.Create(Path.Combine(m_folder, ns + ".bson")))
            {
                foreach (var d in c.Documents)
                {
                    var bytes = d.ToBson();
                    file.Write(bytes, 0, bytes.Length);
                }
            }
        }
    }
}
