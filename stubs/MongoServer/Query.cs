// Stand-in for a MongoDB server: the query, update and aggregation operators that the repositories' driver calls
// produce (filters: equality, $eq $ne $gt $gte $lt $lte $exists $not $and $or; updates: $set $addToSet $pull and
// replacement; stages: $match $project $group ($sum) $sort $skip $limit).
using System;
using System.Collections.Generic;
using System.Linq;
using MongoDB.Bson;

namespace MongoServer
{
    public static class Query
    {
        public class CommandException : Exception
        {
            public CommandException(int code, string codeName, string message) : base(message)
            {
                Code = code;
                CodeName = codeName;
            }

            public int Code { get; }

            public string CodeName { get; }
        }

        private static CommandException Bad(string message)
        {
            return new CommandException(2, "BadValue", message);
        }

        #region Values

        /// <summary>The values a dotted path reaches, descending through arrays as MongoDB does.</summary>
        public static List<BsonValue> Resolve(BsonValue value, string path)
        {
            var result = new List<BsonValue>();
            Resolve(value, path.Split('.'), 0, result);
            return result;
        }

        private static void Resolve(BsonValue value, string[] parts, int i, List<BsonValue> result)
        {
            if (i == parts.Length)
            {
                result.Add(value);
                return;
            }
            BsonValue child;
            if (value is BsonDocument d)
            {
                if (d.TryGetValue(parts[i], out child)) Resolve(child, parts, i + 1, result);
            }
            else if (value is BsonArray a)
            {
                int index;
                if (int.TryParse(parts[i], out index) && index < a.Count) Resolve(a[index], parts, i + 1, result);
                foreach (var e in a.OfType<BsonDocument>()) Resolve(e, parts, i, result);
            }
        }

        private static int Bracket(BsonValue v)
        {
            return v.IsNumeric ? 1 : (int)v.BsonType + 100;
        }

        public static bool Same(BsonValue a, BsonValue b)
        {
            return Bracket(a) == Bracket(b) && a.CompareTo(b) == 0;
        }

        #endregion

        #region Filters

        public static bool Matches(BsonDocument doc, BsonDocument filter)
        {
            foreach (var e in filter)
            {
                switch (e.Name)
                {
                    case "$and":
                        if (!e.Value.AsBsonArray.All(f => Matches(doc, f.AsBsonDocument))) return false;
                        break;
                    case "$or":
                        if (!e.Value.AsBsonArray.Any(f => Matches(doc, f.AsBsonDocument))) return false;
                        break;
                    default:
                        // Of the top-level operators only $and and $or are known here; $nor,
                        // $expr, $text and $comment, which a real server accepts, are reported as
                        // unknown.
                        if (e.Name.StartsWith("$")) throw Bad("unknown top level operator: " + e.Name);
                        if (!MatchesCondition(Resolve(doc, e.Name), e.Value)) return false;
                        break;
                }
            }
            return true;
        }

        private static bool IsOperatorDocument(BsonValue v)
        {
            return v is BsonDocument d && d.ElementCount > 0 && d.GetElement(0).Name.StartsWith("$");
        }

        /// <summary>Whether the values found at a path meet a condition (a value or an operator document).</summary>
        public static bool MatchesCondition(List<BsonValue> values, BsonValue condition)
        {
            if (!IsOperatorDocument(condition)) return Equal(values, condition);
            foreach (var op in condition.AsBsonDocument)
            {
                bool ok;
                switch (op.Name)
                {
                    case "$eq": ok = Equal(values, op.Value); break;
                    case "$ne": ok = !Equal(values, op.Value); break;
                    case "$gt": ok = Ordered(values, op.Value, c => c > 0); break;
                    case "$gte": ok = Ordered(values, op.Value, c => c >= 0); break;
                    case "$lt": ok = Ordered(values, op.Value, c => c < 0); break;
                    case "$lte": ok = Ordered(values, op.Value, c => c <= 0); break;
                    case "$exists": ok = values.Count > 0 == op.Value.ToBoolean(); break;
                    // A plain value after $not is taken as equality here, whereas a real server
                    // accepts only an operator document or a regular expression there and
                    // otherwise fails.
                    case "$not": ok = !MatchesCondition(values, op.Value); break;
                    // Operators such as $in, $nin, $regex, $size, $all, $type and $elemMatch are
                    // not implemented and fail as unknown.
                    default: throw Bad("unknown operator: " + op.Name);
                }
                if (!ok) return false;
            }
            return true;
        }

        /// <summary>The values themselves and, for arrays, their elements.</summary>
        private static IEnumerable<BsonValue> Candidates(List<BsonValue> values)
        {
            foreach (var v in values)
            {
                yield return v;
                if (v is BsonArray a)
                    foreach (var e in a) yield return e;
            }
        }

        private static bool Equal(List<BsonValue> values, BsonValue value)
        {
            // null also matches a missing field
            if (value.IsBsonNull && values.Count == 0) return true;
            return Candidates(values).Any(v => Same(v, value));
        }

        private static bool Ordered(List<BsonValue> values, BsonValue value, Func<int, bool> test)
        {
            return Candidates(values).Any(v => Bracket(v) == Bracket(value) && test(v.CompareTo(value)));
        }

        #endregion

        #region Updates

        public static bool IsUpdateDocument(BsonDocument update)
        {
            return IsOperatorDocument(update);
        }

        /// <summary>Applies an update document (operators, or a replacement) to a stored document in place.</summary>
        public static void Apply(BsonDocument doc, BsonDocument update)
        {
            if (!IsUpdateDocument(update))
            {
                var id = doc["_id"];
                doc.Clear();
                doc.Add("_id", id);
                foreach (var e in update)
                    if (e.Name != "_id") doc.Add(e);
                return;
            }
            foreach (var op in update)
            {
                foreach (var field in op.Value.AsBsonDocument)
                {
                    switch (op.Name)
                    {
                        case "$set":
                            Parent(doc, field.Name, true, (parent, name) => Set(parent, name, field.Value));
                            break;
                        case "$addToSet":
                            var array = ArrayAt(doc, field.Name);
                            // A {$each: [...]} value is added as one document element rather than
                            // expanded as a real server does; other modifiers, such as $inc,
                            // $unset or $push, fail below.
                            if (!array.Any(a => Same(a, field.Value))) array.Add(field.Value);
                            break;
                        case "$pull":
                            var list = ArrayAt(doc, field.Name);
                            var condition = field.Value;
                            var removed = list.Where(a => condition is BsonDocument c && !IsOperatorDocument(c) && a is BsonDocument ad
                                ? Matches(ad, c)
                                : MatchesCondition(new List<BsonValue> { a }, condition)).ToList();
                            foreach (var r in removed) list.Remove(r);
                            break;
                        default:
                            throw new CommandException(9, "FailedToParse", "Unknown modifier: " + op.Name);
                    }
                }
            }
        }

        private static void Set(BsonValue parent, string name, BsonValue value)
        {
            int index;
            if (parent is BsonArray a && int.TryParse(name, out index))
            {
                while (a.Count <= index) a.Add(BsonNull.Value);
                a[index] = value;
            }
            else
            {
                parent.AsBsonDocument[name] = value;
            }
        }

        /// <summary>Finds (or makes, with create) the container of the last part of a dotted path.</summary>
        private static void Parent(BsonDocument doc, string path, bool create, Action<BsonValue, string> action)
        {
            var parts = path.Split('.');
            BsonValue current = doc;
            for (var i = 0; i < parts.Length - 1; i++)
            {
                BsonValue next = null;
                int index;
                if (current is BsonDocument d)
                {
                    if (!d.TryGetValue(parts[i], out next) && create) d[parts[i]] = next = new BsonDocument();
                }
                else if (current is BsonArray a && int.TryParse(parts[i], out index) && index < a.Count)
                {
                    next = a[index];
                }
                if (next == null || !(next is BsonDocument || next is BsonArray))
                {
                    if (create) throw new CommandException(28, "PathNotViable", "Cannot create field in element of " + path);
                    return;
                }
                current = next;
            }
            action(current, parts[parts.Length - 1]);
        }

        private static BsonArray ArrayAt(BsonDocument doc, string path)
        {
            BsonArray result = null;
            Parent(doc, path, true, (parent, name) =>
            {
                var d = parent.AsBsonDocument;
                BsonValue v;
                if (!d.TryGetValue(name, out v)) d[name] = v = new BsonArray();
                if (!v.IsBsonArray) throw Bad("The field '" + path + "' must be an array");
                result = v.AsBsonArray;
            });
            return result;
        }

        #endregion

        #region Projection and aggregation

        /// <summary>Evaluates an aggregation expression: "$path", a document of expressions, or a constant.</summary>
        public static BsonValue Evaluate(BsonDocument doc, BsonValue expression)
        {
            if (expression.IsString && expression.AsString.StartsWith("$"))
                return Path(doc, expression.AsString.Substring(1).Split('.'), 0);
            if (expression is BsonDocument d && !IsOperatorDocument(d))
            {
                var result = new BsonDocument();
                foreach (var e in d)
                {
                    var v = Evaluate(doc, e.Value);
                    if (v != null) result.Add(e.Name, v);
                }
                return result;
            }
            // Expression operators such as $concat, $add or $cond are not supported.
            if (IsOperatorDocument(expression)) throw Bad("unsupported expression: " + expression);
            return expression;
        }

        /// <summary>A field path in an expression; through arrays it gives the array of the values. Null when missing.</summary>
        private static BsonValue Path(BsonValue value, string[] parts, int i)
        {
            if (i == parts.Length) return value;
            if (value is BsonDocument d)
            {
                BsonValue child;
                return d.TryGetValue(parts[i], out child) ? Path(child, parts, i + 1) : null;
            }
            if (value is BsonArray a)
                return new BsonArray(a.Select(e => Path(e, parts, i)).Where(e => e != null));
            return null;
        }

        public static BsonDocument Project(BsonDocument doc, BsonDocument spec)
        {
            var excludeId = spec.Contains("_id") && IsFalse(spec["_id"]);
            var fields = spec.Where(e => e.Name != "_id" || !IsFalse(e.Value)).ToList();
            var inclusion = fields.Any(e => !IsFalse(e.Value));
            BsonDocument result;
            if (inclusion)
            {
                result = new BsonDocument();
                if (!excludeId && doc.Contains("_id")) result.Add("_id", doc["_id"]);
                foreach (var e in fields)
                {
                    var value = e.Value.IsBoolean || e.Value.IsNumeric ? Path(doc, e.Name.Split('.'), 0) : Evaluate(doc, e.Value);
                    if (value != null) result[e.Name] = value;
                }
            }
            else
            {
                // Exclusion drops only top-level fields whose names equal a spec key, so a dotted
                // key such as a.b removes nothing, where a real server removes the nested field.
                result = new BsonDocument(doc.Where(e => !spec.Contains(e.Name)));
            }
            return result;
        }

        private static bool IsFalse(BsonValue v)
        {
            return (v.IsBoolean || v.IsNumeric) && !v.ToBoolean();
        }

        public static IEnumerable<BsonDocument> Sort(IEnumerable<BsonDocument> docs, BsonDocument spec)
        {
            IOrderedEnumerable<BsonDocument> sorted = null;
            foreach (var e in spec)
            {
                var name = e.Name.Split('.');
                var descending = e.Value.ToInt32() < 0;
                // An array field's key is the whole array compared as one value, whereas a real
                // server sorts by its smallest element ascending and its largest descending.
                Func<BsonDocument, BsonValue> key = d => Path(d, name, 0) ?? BsonNull.Value;
                var comparer = Comparer<BsonValue>.Create((a, b) => a.CompareTo(b));
                sorted = sorted == null
                    ? (descending ? docs.OrderByDescending(key, comparer) : docs.OrderBy(key, comparer))
                    : (descending ? sorted.ThenByDescending(key, comparer) : sorted.ThenBy(key, comparer));
            }
            return sorted ?? docs;
        }

        public static IEnumerable<BsonDocument> Aggregate(IEnumerable<BsonDocument> docs, BsonArray pipeline)
        {
            foreach (var stageValue in pipeline)
            {
                // Only the first field of a stage document is read; a real server rejects a stage
                // with more than one field.
                var stage = stageValue.AsBsonDocument.GetElement(0);
                var arg = stage.Value;
                switch (stage.Name)
                {
                    case "$match": docs = docs.Where(d => Matches(d, arg.AsBsonDocument)).ToList(); break;
                    case "$project": docs = docs.Select(d => Project(d, arg.AsBsonDocument)).ToList(); break;
                    case "$sort": docs = Sort(docs, arg.AsBsonDocument).ToList(); break;
                    case "$skip": docs = docs.Skip(arg.ToInt32()).ToList(); break;
                    case "$limit": docs = docs.Take(arg.ToInt32()).ToList(); break;
                    case "$group": docs = Group(docs, arg.AsBsonDocument); break;
                    default: throw new CommandException(40324, "Location40324", "Unrecognized pipeline stage name: '" + stage.Name + "'");
                }
            }
            return docs;
        }

        private static List<BsonDocument> Group(IEnumerable<BsonDocument> docs, BsonDocument spec)
        {
            var groups = new List<KeyValuePair<BsonValue, List<BsonDocument>>>();
            foreach (var d in docs)
            {
                var key = Evaluate(d, spec["_id"]) ?? BsonNull.Value;
                var group = groups.FirstOrDefault(g => Same(g.Key, key));
                if (group.Value == null) groups.Add(group = new KeyValuePair<BsonValue, List<BsonDocument>>(key, new List<BsonDocument>()));
                group.Value.Add(d);
            }
            var result = new List<BsonDocument>();
            foreach (var g in groups)
            {
                var doc = new BsonDocument("_id", g.Key);
                foreach (var field in spec.Where(e => e.Name != "_id"))
                {
                    var acc = field.Value.AsBsonDocument.GetElement(0);
                    // Accumulators other than $sum, such as $avg, $min, $max, $first or $push, are
                    // not supported.
                    if (acc.Name != "$sum") throw Bad("unknown group operator '" + acc.Name + "'");
                    doc.Add(field.Name, Sum(g.Value.Select(d => Evaluate(d, acc.Value)).Where(v => v != null && v.IsNumeric).ToList()));
                }
                result.Add(doc);
            }
            return result;
        }

        private static BsonValue Sum(List<BsonValue> numbers)
        {
            // Decimal128 values are summed as doubles here, where a real server keeps a decimal
            // result.
            if (!numbers.All(v => v.IsInt32 || v.IsInt64)) return numbers.Sum(v => v.ToDouble());
            // A total beyond the Int64 range makes LINQ's checked Sum throw, which Run reports as
            // InternalError, where a real server returns a double.
            var sum = numbers.Sum(v => v.ToInt64());
            return numbers.All(v => v.IsInt32) && sum >= int.MinValue && sum <= int.MaxValue ? (BsonValue)(int)sum : sum;
        }

        #endregion
    }
}
