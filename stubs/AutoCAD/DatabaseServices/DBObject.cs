// Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices): the base database object,
// its XData and extension dictionary, and the named field lists that every object writes and reads
// for files, cloning and transaction undo. Not Autodesk's code.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>An object's state as ordered name=value text fields.</summary>
    internal sealed class FieldWriter
    {
        internal readonly List<KeyValuePair<string, string>> Items = new List<KeyValuePair<string, string>>();
        internal static string Num(double d) => d.ToString("R", CultureInfo.InvariantCulture);
        internal static string Hex(ObjectId id) => id.IsNull ? "0" : id.Handle.ToString();
        internal void Add(string key, string value) { if (value != null) Items.Add(new KeyValuePair<string, string>(key, value)); }
        internal void Add(string key, double value) => Add(key, Num(value));
        internal void Add(string key, bool value) => Add(key, value ? "1" : "0");
        internal void Add(string key, Point3d p) => Add(key, Num(p.X) + "," + Num(p.Y) + "," + Num(p.Z));
        internal void Id(string key, ObjectId id) => Add(key, Hex(id));
        internal void Owned(string key, IEnumerable<ObjectId> ids) =>
            Add(key, string.Join(" ", ids.Where(i => i.IsValid && !i.IsErased).Select(Hex)));
    }

    internal sealed class FieldReader
    {
        private readonly Dictionary<string, string> values = new Dictionary<string, string>();
        private readonly Func<long, ObjectId> pointer, owned;
        internal FieldReader(FieldWriter w, Func<long, ObjectId> pointer, Func<long, ObjectId> owned)
        {
            foreach (var kv in w.Items) values[kv.Key] = kv.Value;
            this.pointer = pointer; this.owned = owned;
        }
        internal string Str(string key, string fallback = null) => values.TryGetValue(key, out var v) ? v : fallback;
        internal double Dbl(string key, double fallback = 0) => values.TryGetValue(key, out var v) ? double.Parse(v, CultureInfo.InvariantCulture) : fallback;
        internal bool Bool(string key) => Str(key) == "1";
        internal Point3d Pt(string key)
        {
            if (!values.TryGetValue(key, out var v)) return Point3d.Origin;
            var p = v.Split(',').Select(s => double.Parse(s, CultureInfo.InvariantCulture)).ToArray();
            return new Point3d(p[0], p[1], p[2]);
        }
        internal static long ParseHex(string s) => long.Parse(s, NumberStyles.HexNumber);
        internal ObjectId Id(string key) { var s = Str(key, "0"); return s == "0" ? ObjectId.Null : pointer(ParseHex(s)); }
        internal List<ObjectId> Owned(string key) =>
            (Str(key, "")).Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Select(s => owned(ParseHex(s))).Where(i => !i.IsNull).ToList();
    }

    public abstract partial class DBObject : GraphicsInterface.Drawable, IDisposable
    {
        public ObjectId ObjectId { get; internal set; }
        public ObjectId OwnerId { get; internal set; }
        public Handle Handle => ObjectId.Handle;
        public Database Database => ObjectId.Database;
        public bool IsErased { get; private set; }
        public bool IsWriteEnabled { get; internal set; } = true;
        public bool IsReadEnabled => true;
        public ObjectId ExtensionDictionary { get; private set; }
        private List<TypedValue> xdata = new List<TypedValue>();

        public void Erase() => Erase(true);
        public virtual void Erase(bool erasing)
        {
            Modifying();
            IsErased = erasing;
            Database?.RaiseErased(this, erasing);
        }
        /// <summary>Throws, as AutoCAD does, for an entity on a locked layer.</summary>
        public void UpgradeOpen()
        {
            if (this is Entity e && e.LayerId.Target is LayerTableRecord layer && layer.IsLocked) throw new Runtime.Exception(ErrorStatus.OnLockedLayer);
            Database?.TransactionManager.Touch(this); IsWriteEnabled = true;
        }
        public void DowngradeOpen() => IsWriteEnabled = false;
        public bool IsDisposed { get; private set; }
        /// <summary>
        /// Dispose only sets IsDisposed and releases nothing, whereas in AutoCAD disposing an
        /// object that was never added to a database deletes its native object.
        /// </summary>
        public void Dispose() { IsDisposed = true; }

        /// <summary>Lets the top transaction keep the state to restore on abort.</summary>
        internal void Modifying() => Database?.TransactionManager.Touch(this);

        public void CreateExtensionDictionary()
        {
            if (!ExtensionDictionary.IsNull) return;
            if (Database == null) throw new Runtime.Exception(ErrorStatus.NullObjectId, "Object is not in a database.");
            Modifying();
            ExtensionDictionary = Database.AddObject(new DBDictionary(), ObjectId);
        }

        /// <summary>Whole XData, or on read only the application named by the first value.</summary>
        public ResultBuffer XData
        {
            get => xdata.Count == 0 ? null : new ResultBuffer(xdata.ToArray());
            // XData set here does not check given application names against the database's
            // registered applications, whereas AutoCAD throws eRegappIdNotFound when XData names
            // an application that is not in the RegAppTable.
            set
            {
                Modifying();
                var given = value?.AsArray() ?? new TypedValue[0];
                // Each application section given replaces that application's section; a name with
                // no values after it removes the application's XData.
                for (int i = 0; i < given.Length; i++)
                {
                    if (given[i].TypeCode != (short)DxfCode.ExtendedDataRegAppName) continue;
                    var section = given.Skip(i).Take(1).Concat(given.Skip(i + 1).TakeWhile(t => t.TypeCode != (short)DxfCode.ExtendedDataRegAppName)).ToList();
                    xdata = Without(xdata, (string)given[i].Value);
                    if (section.Count > 1) xdata.AddRange(section);
                }
            }
        }

        public ResultBuffer GetXDataForApplication(string applicationName)
        {
            var section = xdata.SkipWhile(t => !IsApp(t, applicationName)).ToList();
            if (section.Count == 0) return null;
            return new ResultBuffer(section.Take(1).Concat(section.Skip(1).TakeWhile(t => t.TypeCode != (short)DxfCode.ExtendedDataRegAppName)).ToArray());
        }

        private static bool IsApp(TypedValue t, string app) =>
            t.TypeCode == (short)DxfCode.ExtendedDataRegAppName && string.Equals((string)t.Value, app, StringComparison.OrdinalIgnoreCase);

        private static List<TypedValue> Without(List<TypedValue> list, string app)
        {
            var result = new List<TypedValue>();
            bool skip = false;
            foreach (var t in list)
            {
                if (t.TypeCode == (short)DxfCode.ExtendedDataRegAppName) skip = IsApp(t, app);
                if (!skip) result.Add(t);
            }
            return result;
        }

        internal virtual FieldWriter WriteFields()
        {
            var w = new FieldWriter();
            if (IsErased) w.Add("Erased", true);
            if (xdata.Count > 0) w.Add("XData", ResultBuffer.Encode(xdata));
            if (!ExtensionDictionary.IsNull && ExtensionDictionary.IsValid) w.Owned("ExtDict", new[] { ExtensionDictionary });
            return w;
        }

        internal virtual void ReadFields(FieldReader r)
        {
            IsErased = r.Bool("Erased");
            xdata = ResultBuffer.Decode(r.Str("XData", "")).ToList();
            ExtensionDictionary = r.Owned("ExtDict").FirstOrDefault();
        }
    }

    /// <summary>
    /// Only a few DxfCode members are defined in this stub, whereas AutoCAD's enum lists many more
    /// group codes.
    /// </summary>
    public enum DxfCode
    {
        Operator = -4, Start = 0, Text = 1, BlockName = 2, ControlString = 102, BinaryChunk = 310, BinaryData = 310,
        ExtendedDataAsciiString = 1000, ExtendedDataRegAppName = 1001, ExtendedDataControlString = 1002,
        ExtendedDataLayerName = 1003, ExtendedDataBinaryChunk = 1004, ExtendedDataHandle = 1005,
        ExtendedDataXCoordinate = 1010, ExtendedDataReal = 1040, ExtendedDataDist = 1041,
        ExtendedDataScale = 1042, ExtendedDataInteger16 = 1070, ExtendedDataInteger32 = 1071,
    }

    public struct TypedValue
    {
        public short TypeCode { get; }
        public object Value { get; }
        public TypedValue(int typeCode, object value) { TypeCode = (short)typeCode; Value = value; }
        public TypedValue(int typeCode) : this(typeCode, null) { }
        public override string ToString() => "(" + TypeCode + "," + Value + ")";
    }

    public partial class ResultBuffer : IDisposable, System.Collections.IEnumerable
    {
        private readonly List<TypedValue> values = new List<TypedValue>();
        public ResultBuffer() { }
        public ResultBuffer(params TypedValue[] values) { this.values.AddRange(values); }
        /// <summary>Binary data is copied, as AutoCAD copies each value into its own chain.</summary>
        public void Add(TypedValue value) => values.Add(value.Value is byte[] b ? new TypedValue(value.TypeCode, (byte[])b.Clone()) : value);
        public TypedValue[] AsArray() => values.ToArray();
        public ResultBufferEnumerator GetEnumerator() => new ResultBufferEnumerator(values);
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
        /// <summary>
        /// Dispose has an empty body in this stub, whereas AutoCAD's ResultBuffer releases its
        /// unmanaged resbuf chain.
        /// </summary>
        public void Dispose() { }

        /// <summary>Each value as code:kind:text, joined by '|' (text escaped).</summary>
        internal static string Encode(IEnumerable<TypedValue> list) => string.Join("|", list.Select(t =>
        {
            string kind, text;
            switch (t.Value)
            {
                case null: kind = "n"; text = ""; break;
                case byte[] b: kind = "b"; text = Convert.ToBase64String(b); break;
                case double d: kind = "d"; text = FieldWriter.Num(d); break;
                case short s: kind = "s"; text = s.ToString(CultureInfo.InvariantCulture); break;
                case int i: kind = "i"; text = i.ToString(CultureInfo.InvariantCulture); break;
                case Point3d p: kind = "p"; text = FieldWriter.Num(p.X) + "," + FieldWriter.Num(p.Y) + "," + FieldWriter.Num(p.Z); break;
                default: kind = "t"; text = Convert.ToString(t.Value, CultureInfo.InvariantCulture); break;
            }
            return t.TypeCode + ":" + kind + ":" + text.Replace("%", "%25").Replace("|", "%7C");
        }));

        internal static IEnumerable<TypedValue> Decode(string s)
        {
            if (s == "") yield break;
            foreach (var part in s.Split('|'))
            {
                var bits = part.Split(new[] { ':' }, 3);
                var text = bits[2].Replace("%7C", "|").Replace("%25", "%");
                object value;
                switch (bits[1])
                {
                    case "n": value = null; break;
                    case "b": value = Convert.FromBase64String(text); break;
                    case "d": value = double.Parse(text, CultureInfo.InvariantCulture); break;
                    case "s": value = short.Parse(text, CultureInfo.InvariantCulture); break;
                    case "i": value = int.Parse(text, CultureInfo.InvariantCulture); break;
                    case "p":
                        var p = text.Split(',').Select(x => double.Parse(x, CultureInfo.InvariantCulture)).ToArray();
                        value = new Point3d(p[0], p[1], p[2]); break;
                    default: value = text; break;
                }
                yield return new TypedValue(int.Parse(bits[0], CultureInfo.InvariantCulture), value);
            }
        }
    }

    public class Xrecord : DBObject
    {
        private List<TypedValue> data = new List<TypedValue>();
        public ResultBuffer Data
        {
            get => new ResultBuffer(data.ToArray());
            set { Modifying(); data = value?.AsArray().ToList() ?? new List<TypedValue>(); }
        }
        internal override FieldWriter WriteFields() { var w = base.WriteFields(); w.Add("Data", ResultBuffer.Encode(data)); return w; }
        internal override void ReadFields(FieldReader r) { base.ReadFields(r); data = ResultBuffer.Decode(r.Str("Data", "")).ToList(); }
    }

    public sealed class DBDictionaryEntry
    {
        public string Key { get; }
        public ObjectId Value { get; }
        internal DBDictionaryEntry(string key, ObjectId value) { Key = key; Value = value; }
    }

    /// <summary>Named entries (case-insensitive keys) owning their objects.</summary>
    public class DBDictionary : DBObject, System.Collections.IEnumerable
    {
        private readonly List<KeyValuePair<string, ObjectId>> entries = new List<KeyValuePair<string, ObjectId>>();
        private int Find(string key) => entries.FindIndex(e => string.Equals(e.Key, key, StringComparison.OrdinalIgnoreCase) && !e.Value.IsErased);
        public bool Contains(string key) => Find(key) >= 0;
        public int Count => entries.Count(e => !e.Value.IsErased);
        public ObjectId GetAt(string key) { int i = Find(key); if (i < 0) throw new Runtime.Exception(ErrorStatus.KeyNotFound, key); return entries[i].Value; }
        public ObjectId SetAt(string searchKey, DBObject newValue)
        {
            if (Database == null) throw new Runtime.Exception(ErrorStatus.NullObjectId, "Dictionary is not in a database.");
            Modifying();
            int i = Find(searchKey);
            if (i >= 0) { entries[i].Value.Target?.Erase(); entries.RemoveAt(i); }
            var id = newValue.ObjectId.IsNull ? Database.AddObject(newValue, ObjectId) : newValue.ObjectId;
            entries.Add(new KeyValuePair<string, ObjectId>(searchKey, id));
            return id;
        }
        /// <summary>
        /// Remove by key returns nothing in this stub, whereas AutoCAD's
        /// DBDictionary.Remove(string) returns the ObjectId of the removed entry.
        /// </summary>
        public void Remove(string key) { Modifying(); int i = Find(key); if (i < 0) throw new Runtime.Exception(ErrorStatus.KeyNotFound, key); entries.RemoveAt(i); }
        public void Remove(ObjectId objId)
        {
            Modifying();
            int i = entries.FindIndex(e => e.Value == objId);
            if (i < 0) throw new Runtime.Exception(ErrorStatus.KeyNotFound, objId.ToString());
            entries.RemoveAt(i);
        }
        public DbDictionaryEnumerator GetEnumerator() =>
            new DbDictionaryEnumerator(entries.Where(e => !e.Value.IsErased).Select(e => new DBDictionaryEntry(e.Key, e.Value)).ToList());
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();

        internal override FieldWriter WriteFields()
        {
            var w = base.WriteFields();
            var live = entries.Where(e => e.Value.IsValid && !e.Value.IsErased).ToList();
            w.Add("Keys", string.Join("|", live.Select(e => e.Key.Replace("%", "%25").Replace("|", "%7C"))));
            w.Owned("Entries", live.Select(e => e.Value));
            return w;
        }
        internal override void ReadFields(FieldReader r)
        {
            base.ReadFields(r);
            entries.Clear();
            var keys = r.Str("Keys", "");
            var ids = r.Owned("Entries");
            if (keys == "") return;
            var names = keys.Split('|').Select(k => k.Replace("%7C", "|").Replace("%25", "%")).ToArray();
            for (int i = 0; i < names.Length && i < ids.Count; i++) entries.Add(new KeyValuePair<string, ObjectId>(names[i], ids[i]));
        }
    }
}
