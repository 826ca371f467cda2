// Stand-in for a MongoDB server: the database commands that MongoDB.Driver sends on the repositories' calls
// (handshake, CRUD, cursors, aggregate (also CountDocuments), collections and indexes, as GridFS uses them).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using MongoDB.Bson;

namespace MongoServer
{
    public class Commands
    {
        private const int MaxBatchBytes = 16 * 1024 * 1024;
        private readonly Store m_store;
        private readonly Dictionary<long, Cursor> m_cursors = new Dictionary<long, Cursor>();
        private long m_nextCursorId;
        private int m_connections;

        public Commands(Store store)
        {
            m_store = store;
        }

        private class Cursor
        {
            public string Ns;
            public Queue<BsonDocument> Remaining;
        }

        public BsonDocument Run(string db, BsonDocument command)
        {
            try
            {
                BsonDocument result;
                lock (m_store)
                {
                    result = Execute(db, command);
                }
                result["ok"] = 1.0;
                return result;
            }
            catch (Query.CommandException e)
            {
                return Error(e.Code, e.CodeName, e.Message);
            }
            catch (Exception e)
            {
                return Error(1, "InternalError", e.Message);
            }
        }

        private static BsonDocument Error(int code, string codeName, string message)
        {
            return new BsonDocument { { "ok", 0.0 }, { "errmsg", message }, { "code", code }, { "codeName", codeName } };
        }

        private static Query.CommandException NamespaceNotFound(string ns)
        {
            return new Query.CommandException(26, "NamespaceNotFound", "ns does not exist: " + ns);
        }

        private BsonDocument Execute(string db, BsonDocument cmd)
        {
            var name = cmd.GetElement(0).Name;
            var ns = cmd[0].IsString ? db + "." + cmd[0].AsString : null;
            var collection = ns == null ? null : m_store.Get(ns, false);
            var documents = collection?.Documents ?? new List<BsonDocument>();
            switch (name.ToLowerInvariant())
            {
                case "hello":
                case "ismaster":
                    // The handshake reply is fixed: every call reports a writable primary with the
                    // same limits and wire versions and no replica-set fields, whereas a real
                    // server reports its own state.
                    return new BsonDocument
                    {
                        { "helloOk", true }, { "ismaster", true }, { "isWritablePrimary", true },
                        { "maxBsonObjectSize", 16 * 1024 * 1024 }, { "maxMessageSizeBytes", 48000000 }, { "maxWriteBatchSize", 100000 },
                        { "localTime", DateTime.UtcNow }, { "connectionId", Interlocked.Increment(ref m_connections) },
                        { "minWireVersion", 0 }, { "maxWireVersion", 13 }, { "readOnly", false }
                    };
                case "buildinfo":
                    return new BsonDocument { { "version", "5.0.0" }, { "versionArray", new BsonArray { 5, 0, 0, 0 } }, { "maxBsonObjectSize", 16 * 1024 * 1024 } };
                case "ping":
                case "endsessions":
                    // endSessions is only acknowledged: no session is kept, and session or
                    // transaction fields sent with other commands are never read, so commands
                    // never run inside a transaction.
                    return new BsonDocument();
                case "find":
                {
                    IEnumerable<BsonDocument> found = documents.Where(d => Query.Matches(d, cmd.GetValue("filter", new BsonDocument()).AsBsonDocument));
                    if (cmd.Contains("sort")) found = Query.Sort(found, cmd["sort"].AsBsonDocument);
                    found = found.Skip(cmd.GetValue("skip", 0).ToInt32());
                    var limit = cmd.GetValue("limit", 0).ToInt32();
                    if (limit != 0) found = found.Take(Math.Abs(limit));
                    if (cmd.Contains("projection")) found = found.Select(d => Query.Project(d, cmd["projection"].AsBsonDocument));
                    return FirstBatch(ns, found, cmd.GetValue("batchSize", 101).ToInt32(), limit < 0 || cmd.GetValue("singleBatch", false).ToBoolean());
                }
                case "aggregate":
                {
                    var result = Query.Aggregate(documents, cmd["pipeline"].AsBsonArray);
                    return FirstBatch(ns, result, cmd.GetValue("cursor", new BsonDocument()).AsBsonDocument.GetValue("batchSize", 101).ToInt32(), false);
                }
                case "getmore":
                {
                    var id = cmd[0].ToInt64();
                    Cursor cursor;
                    if (!m_cursors.TryGetValue(id, out cursor)) throw new Query.CommandException(43, "CursorNotFound", "cursor id " + id + " not found");
                    var batch = Batch(cursor.Remaining, cmd.GetValue("batchSize", int.MaxValue).ToInt32());
                    if (cursor.Remaining.Count == 0)
                    {
                        m_cursors.Remove(id);
                        id = 0;
                    }
                    return new BsonDocument("cursor", new BsonDocument { { "nextBatch", batch }, { "id", id }, { "ns", cursor.Ns } });
                }
                case "killcursors":
                {
                    var ids = cmd["cursors"].AsBsonArray;
                    var killed = new BsonArray(ids.Where(id => m_cursors.Remove(id.ToInt64())));
                    return new BsonDocument
                    {
                        { "cursorsKilled", killed }, { "cursorsNotFound", new BsonArray(ids.Except(killed)) },
                        { "cursorsAlive", new BsonArray() }, { "cursorsUnknown", new BsonArray() }
                    };
                }
                case "insert":
                    return Insert(ns, cmd);
                case "update":
                    return Update(ns, documents, cmd);
                case "delete":
                {
                    var n = 0;
                    foreach (var delete in cmd["deletes"].AsBsonArray.Select(d => d.AsBsonDocument))
                    {
                        var matched = documents.Where(d => Query.Matches(d, delete["q"].AsBsonDocument)).ToList();
                        if (delete.GetValue("limit", 0).ToInt32() == 1) matched = matched.Take(1).ToList();
                        foreach (var d in matched) documents.Remove(d);
                        n += matched.Count;
                    }
                    m_store.Save(ns);
                    return new BsonDocument("n", n);
                }
                case "drop":
                    if (collection == null) throw NamespaceNotFound(ns);
                    m_store.Drop(ns);
                    return new BsonDocument { { "ns", ns }, { "nIndexesWas", collection.Indexes.Count } };
                case "dropdatabase":
                    foreach (var c in m_store.Names(db)) m_store.Drop(db + "." + c);
                    return new BsonDocument("dropped", db);
                case "listcollections":
                {
                    var filter = cmd.GetValue("filter", new BsonDocument()).AsBsonDocument;
                    var infos = m_store.Names(db).Select(c => new BsonDocument
                    {
                        { "name", c }, { "type", "collection" }, { "options", new BsonDocument() },
                        { "info", new BsonDocument("readOnly", false) }, { "idIndex", m_store.Get(db + "." + c, false).Indexes[0] }
                    }).Where(c => Query.Matches(c, filter));
                    return FirstBatch(db + ".$cmd.listCollections", infos, int.MaxValue, true);
                }
                case "listindexes":
                    if (collection == null) throw NamespaceNotFound(ns);
                    return FirstBatch(ns, collection.Indexes, int.MaxValue, true);
                case "createindexes":
                {
                    var created = collection == null;
                    collection = m_store.Get(ns, true);
                    var before = collection.Indexes.Count;
                    foreach (var index in cmd["indexes"].AsBsonArray.Select(i => i.AsBsonDocument))
                    {
                        // A name already present is skipped whatever its keys or options; a real
                        // server returns a conflict error when the same name comes with a
                        // different specification.
                        if (collection.Indexes.All(i => i["name"] != index["name"]))
                        {
                            var spec = new BsonDocument("v", 2);
                            spec.AddRange(index);
                            collection.Indexes.Add(spec);
                        }
                    }
                    m_store.Save(ns);
                    return new BsonDocument
                    {
                        { "createdCollectionAutomatically", created }, { "numIndexesBefore", before }, { "numIndexesAfter", collection.Indexes.Count }
                    };
                }
                default:
                    // Commands that a real server accepts but this switch lacks, such as count,
                    // distinct or findAndModify, end here as CommandNotFound.
                    throw new Query.CommandException(59, "CommandNotFound", "no such command: '" + name + "'");
            }
        }

        private BsonDocument Insert(string ns, BsonDocument cmd)
        {
            var collection = m_store.Get(ns, true);
            var ordered = cmd.GetValue("ordered", true).ToBoolean();
            var errors = new BsonArray();
            var n = 0;
            var docs = cmd["documents"].AsBsonArray;
            for (var i = 0; i < docs.Count; i++)
            {
                var doc = docs[i].AsBsonDocument;
                if (!doc.Contains("_id")) doc.InsertAt(0, new BsonElement("_id", ObjectId.GenerateNewId()));
                // Only _id is checked for duplicates; the unique option of indexes made by
                // createIndexes is never enforced here, while a real server rejects such documents
                // with error 11000.
                if (collection.Documents.Any(d => Query.Same(d["_id"], doc["_id"])))
                {
                    errors.Add(new BsonDocument
                    {
                        { "index", i }, { "code", 11000 },
                        { "errmsg", "E11000 duplicate key error collection: " + ns + " index: _id_ dup key: { _id: " + doc["_id"] + " }" }
                    });
                    if (ordered) break;
                    continue;
                }
                collection.Documents.Add(doc);
                n++;
            }
            m_store.Save(ns);
            var result = new BsonDocument("n", n);
            if (errors.Count > 0) result.Add("writeErrors", errors);
            return result;
        }

        private BsonDocument Update(string ns, List<BsonDocument> documents, BsonDocument cmd)
        {
            var ordered = cmd.GetValue("ordered", true).ToBoolean();
            var errors = new BsonArray();
            int n = 0, modified = 0;
            var updates = cmd["updates"].AsBsonArray;
            for (var i = 0; i < updates.Count; i++)
            {
                var update = updates[i].AsBsonDocument;
                try
                {
                    var matched = documents.Where(d => Query.Matches(d, update["q"].AsBsonDocument)).ToList();
                    // The upsert flag is never read: an update matching nothing changes nothing
                    // and reports no upserted id, where a real server given upsert would insert a
                    // document.
                    if (!update.GetValue("multi", false).ToBoolean()) matched = matched.Take(1).ToList();
                    foreach (var doc in matched)
                    {
                        var copy = doc.DeepClone().AsBsonDocument;
                        Query.Apply(copy, update["u"].AsBsonDocument);
                        n++;
                        if (copy.Equals(doc)) continue;
                        doc.Clear();
                        doc.AddRange(copy);
                        modified++;
                    }
                }
                catch (Query.CommandException e)
                {
                    errors.Add(new BsonDocument { { "index", i }, { "code", e.Code }, { "errmsg", e.Message } });
                    if (ordered) break;
                }
            }
            m_store.Save(ns);
            var result = new BsonDocument { { "n", n }, { "nModified", modified } };
            if (errors.Count > 0) result.Add("writeErrors", errors);
            return result;
        }

        private BsonDocument FirstBatch(string ns, IEnumerable<BsonDocument> results, int batchSize, bool singleBatch)
        {
            // copies, so that later writes don't change what a cursor hands out
            var remaining = new Queue<BsonDocument>(results.Select(d => d.DeepClone().AsBsonDocument));
            var batch = Batch(remaining, batchSize);
            long id = 0;
            if (remaining.Count > 0 && !singleBatch)
            {
                id = ++m_nextCursorId;
                m_cursors[id] = new Cursor { Ns = ns, Remaining = remaining };
            }
            return new BsonDocument("cursor", new BsonDocument { { "firstBatch", batch }, { "id", id }, { "ns", ns } });
        }

        private static BsonArray Batch(Queue<BsonDocument> remaining, int batchSize)
        {
            var batch = new BsonArray();
            long size = 0;
            while (remaining.Count > 0 && batch.Count < batchSize && (batch.Count == 0 || size + remaining.Peek().ToBson().Length < MaxBatchBytes))
            {
                var doc = remaining.Dequeue();
                size += doc.ToBson().Length;
                batch.Add(doc);
            }
            return batch;
        }
    }
}
