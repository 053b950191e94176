// Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices): the in-memory drawing
// database, its ids and handles, cloning between databases and drawing files in the stand-in's own
// plain text format (see DrawingFile.cs). Not Autodesk's code.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// Imitates the AutoCAD drawing database in memory. Objects are kept by handle in one
    /// dictionary, and an ObjectId pairs a database with a handle. A new database gets only the
    /// block, layer, text style, linetype, registered application and dimension style tables plus
    /// the named objects dictionary, with no view, viewport or UCS tables as in AutoCAD. Drawings
    /// are read and written in a plain text format instead of DWG. All DwgVersion members equal
    /// zero here, unlike AutoCAD's distinct versions.
    /// </summary>
    public enum OpenMode { ForRead = 0, ForWrite = 1, ForNotify = 2 }
    public enum DuplicateRecordCloning { NotApplicable = 0, Ignore = 1, Replace = 2, MangleName = 4 }
    public enum DwgVersion { Current = 0, Newest = 0, CurrentVersion = 0, AC1032 = 0 }

    public partial struct Handle
    {
        public long Value { get; }
        public Handle(long value) { Value = value; }
        public override string ToString() => Value.ToString("X");
    }

    public partial struct ObjectId : IComparable<ObjectId>
    {
        private readonly Database db;
        private readonly long handle;
        internal ObjectId(Database database, long h) { db = database; handle = h; }
        public static ObjectId Null => default(ObjectId);
        public bool IsNull => db == null;
        public Database Database => db;
        public Handle Handle => new Handle(handle);
        internal DBObject Target => db?.Lookup(handle);
        public bool IsValid => Target != null;
        public bool IsErased => Target?.IsErased ?? false;
        public DBObject GetObject(OpenMode mode) =>
            (db?.TransactionManager.TopTransaction ?? throw new Runtime.Exception(ErrorStatus.NoActiveTransactions)).GetObject(this, mode);
        internal DBObject OwnerOf() => Target?.OwnerId.Target;
        public static bool operator ==(ObjectId a, ObjectId b) => a.db == b.db && a.handle == b.handle;
        public static bool operator !=(ObjectId a, ObjectId b) => !(a == b);
        public override bool Equals(object o) => o is ObjectId id && id == this;
        public override int GetHashCode() => handle.GetHashCode();
        public int CompareTo(ObjectId other) => handle.CompareTo(other.handle);
        public override string ToString() => "(" + handle + ")";
    }

    public partial class ObjectIdCollection : IEnumerable
    {
        private readonly List<ObjectId> items = new List<ObjectId>();
        public ObjectIdCollection() { }
        public ObjectIdCollection(ObjectId[] ids) { items.AddRange(ids); }
        public int Count => items.Count;
        public ObjectId this[int index] { get => items[index]; set => items[index] = value; }
        public int Add(ObjectId id) { items.Add(id); return items.Count - 1; }
        public bool Contains(ObjectId id) => items.Contains(id);
        public int IndexOf(ObjectId id) => items.IndexOf(id);
        public void Remove(ObjectId id) => items.Remove(id);
        public void Clear() => items.Clear();
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    public sealed class IdPair
    {
        public ObjectId Key { get; }
        public ObjectId Value { get; }
        public bool IsCloned { get; }
        public bool IsPrimary { get; }
        internal IdPair(ObjectId key, ObjectId value, bool cloned, bool primary) { Key = key; Value = value; IsCloned = cloned; IsPrimary = primary; }
    }

    /// <summary>Source-to-clone pairs filled by Insert and WblockCloneObjects.</summary>
    public partial class IdMapping : IEnumerable, IDisposable
    {
        internal readonly Dictionary<ObjectId, IdPair> Pairs = new Dictionary<ObjectId, IdPair>();
        public IdPair this[ObjectId key] => Pairs.TryGetValue(key, out var p) ? p : throw new Runtime.Exception(ErrorStatus.KeyNotFound);
        public IEnumerator GetEnumerator() => Pairs.Values.GetEnumerator();
        public void Dispose() { }
    }

    public class ObjectEventArgs : EventArgs
    {
        public DBObject DBObject { get; }
        internal ObjectEventArgs(DBObject o) { DBObject = o; }
    }

    public class ObjectErasedEventArgs : ObjectEventArgs
    {
        public bool Erased { get; }
        internal ObjectErasedEventArgs(DBObject o, bool erased) : base(o) { Erased = erased; }
    }

    public delegate void ObjectEventHandler(object sender, ObjectEventArgs e);
    public delegate void ObjectErasedEventHandler(object sender, ObjectErasedEventArgs e);

    public partial class Database : IDisposable
    {
        private readonly Dictionary<long, DBObject> objects = new Dictionary<long, DBObject>();
        internal long NextHandle = 1;
        private int anonymousCount;

        public ObjectId BlockTableId { get; internal set; }
        public ObjectId LayerTableId { get; internal set; }
        public ObjectId TextStyleTableId { get; internal set; }
        public ObjectId LinetypeTableId { get; internal set; }
        public ObjectId RegAppTableId { get; internal set; }
        public ObjectId DimStyleTableId { get; internal set; }
        public ObjectId NamedObjectsDictionaryId { get; internal set; }
        public Point3d Insbase { get; set; }
        public string Filename { get; internal set; } = "";
        public TransactionManager TransactionManager { get; }

        public Database(bool buildDefaultDrawing, bool noDocument)
        {
            TransactionManager = new TransactionManager(this);
            if (!buildDefaultDrawing) return;
            BlockTableId = AddObject(new BlockTable(), ObjectId.Null);
            LayerTableId = AddObject(new LayerTable(), ObjectId.Null);
            TextStyleTableId = AddObject(new TextStyleTable(), ObjectId.Null);
            LinetypeTableId = AddObject(new LinetypeTable(), ObjectId.Null);
            RegAppTableId = AddObject(new RegAppTable(), ObjectId.Null);
            DimStyleTableId = AddObject(new DimStyleTable(), ObjectId.Null);
            NamedObjectsDictionaryId = AddObject(new DBDictionary(), ObjectId.Null);
            Get<SymbolTable>(BlockTableId).Add(new BlockTableRecord { Name = BlockTableRecord.ModelSpace });
            Get<SymbolTable>(BlockTableId).Add(new BlockTableRecord { Name = BlockTableRecord.PaperSpace });
            Get<SymbolTable>(LayerTableId).Add(new LayerTableRecord { Name = "0" });
            Get<SymbolTable>(TextStyleTableId).Add(new TextStyleTableRecord { Name = "Standard" });
            foreach (var lt in new[] { "ByBlock", "ByLayer", "Continuous" })
                Get<SymbolTable>(LinetypeTableId).Add(new LinetypeTableRecord { Name = lt });
            Get<SymbolTable>(RegAppTableId).Add(new RegAppTableRecord { Name = "ACAD" });
            Get<SymbolTable>(DimStyleTableId).Add(new DimStyleTableRecord { Name = "Standard" });
        }

        public event ObjectEventHandler ObjectAppended;
        public event ObjectEventHandler ObjectModified;
        public event ObjectErasedEventHandler ObjectErased;
        internal void RaiseAppended(DBObject o) => ObjectAppended?.Invoke(this, new ObjectEventArgs(o));
        internal void RaiseModified(DBObject o) => ObjectModified?.Invoke(this, new ObjectEventArgs(o));
        internal void RaiseErased(DBObject o, bool erased) => ObjectErased?.Invoke(this, new ObjectErasedEventArgs(o, erased));

        /// <summary>
        /// In AutoCAD, createIfNotFound set to true gives an id for an unknown handle; this stub
        /// ignores it and the identifier, and always throws for a handle it does not hold.
        /// </summary>
        public ObjectId GetObjectId(bool createIfNotFound, Handle objHandle, int identifier)
        {
            if (Lookup(objHandle.Value) == null) throw new Runtime.Exception(ErrorStatus.UnknownHandle, "Unknown handle " + objHandle);
            return new ObjectId(this, objHandle.Value);
        }

        internal DBObject Lookup(long handle) => objects.TryGetValue(handle, out var o) ? o : null;
        internal IEnumerable<DBObject> AllObjects => objects.Values;

        /// <summary>Makes the object database-resident under a new handle; a running transaction
        /// records it so that an abort takes it out again.</summary>
        internal ObjectId AddObject(DBObject obj, ObjectId owner) => AddObject(obj, owner, true);

        internal ObjectId AddObject(DBObject obj, ObjectId owner, bool announce)
        {
            if (!obj.ObjectId.IsNull) throw new Runtime.Exception(ErrorStatus.InvalidInput, "Object is already in a database.");
            var id = PlaceObject(obj, NextHandle++, owner);
            if (announce) RaiseAppended(obj);
            return id;
        }

        internal ObjectId PlaceObject(DBObject obj, long handle, ObjectId owner)
        {
            var id = new ObjectId(this, handle);
            objects[handle] = obj;
            obj.ObjectId = id;
            obj.OwnerId = owner;
            if (handle >= NextHandle) NextHandle = handle + 1;
            TransactionManager.TopTransaction?.Created.Add(obj);
            return id;
        }

        internal void RemoveObject(DBObject obj)
        {
            objects.Remove(obj.ObjectId.Handle.Value);
            obj.ObjectId = ObjectId.Null;
        }

        internal T Get<T>(ObjectId id) where T : DBObject => (T)id.Target;
        internal BlockTableRecord ModelSpaceRecord => Get<BlockTableRecord>(Get<BlockTable>(BlockTableId)[BlockTableRecord.ModelSpace]);
        internal string NewAnonymousName(string prefix) => prefix + (++anonymousCount);

        /// <summary>Adds the linetype from a .lin file (lines "*NAME,description" then its
        /// pattern line), looked up as given, then beside the drawing (a new drawing has no folder), then in
        /// the folders of the loaded plug-ins (AutoCAD's support path holds the product's folder).</summary>
        public void LoadLineTypeFile(string ltName, string filename)
        {
            var path = new[] { filename, string.IsNullOrEmpty(Filename) ? filename : Path.Combine(Path.GetDirectoryName(Filename) ?? "", filename) }
                .Concat(AppDomain.CurrentDomain.GetAssemblies().Where(a => !a.IsDynamic && !a.GlobalAssemblyCache && a.Location != "").Select(a => Path.Combine(Path.GetDirectoryName(a.Location), filename)))
                .FirstOrDefault(File.Exists) ?? throw new Runtime.Exception(ErrorStatus.FileNotFound, "Linetype file not found: " + filename);
            var lines = File.ReadAllLines(path);
            int at = Array.FindIndex(lines, l => l.StartsWith("*" + ltName + ",", StringComparison.OrdinalIgnoreCase));
            if (at < 0) throw new Runtime.Exception(ErrorStatus.KeyNotFound, "Linetype " + ltName + " is not in " + filename);
            var table = Get<LinetypeTable>(LinetypeTableId);
            table.Modifying();
            var name = lines[at].Substring(1, lines[at].IndexOf(',') - 1);
            var record = new LinetypeTableRecord { Name = name, AsciiDescription = lines[at].Substring(lines[at].IndexOf(',') + 1) };
            if (at + 1 < lines.Length) record.PatternText = lines[at + 1];
            table.Add(record);
        }

        public void ReadDwgFile(string fileName, FileShare share, bool allowCPConversion, string password)
        {
            if (!File.Exists(fileName)) throw new Runtime.Exception(ErrorStatus.FileNotFound, "File not found: " + fileName);
            DrawingFile.Read(this, fileName);
            Filename = fileName;
        }

        public void SaveAs(string fileName, DwgVersion version)
        {
            DrawingFile.Write(this, fileName);
            Filename = fileName;
        }

        /// <summary>Inserts the source's model space as a new block definition whose origin is
        /// the source's INSBASE; an empty name makes an anonymous block.</summary>
        public ObjectId Insert(string blockName, Database dataBase, bool preserveSourceDatabase)
        {
            var record = new BlockTableRecord
            {
                Name = string.IsNullOrEmpty(blockName) ? NewAnonymousName("*U") : blockName,
                Origin = dataBase.Insbase,
            };
            var id = Get<BlockTable>(BlockTableId).Add(record);
            var cloner = new Cloner(dataBase, this, new IdMapping(), DuplicateRecordCloning.Ignore);
            foreach (var src in dataBase.ModelSpaceRecord.EntityIds)
                cloner.CloneOwned(src, id, true);
            foreach (var src in cloner.Clones) record.EntityIds.Add(src);
            return id;
        }

        /// <summary>Deep-clones objects of another database into the owner (a block table record
        /// of this one), with the records they refer to; IdMapping receives every pair.</summary>
        public void WblockCloneObjects(ObjectIdCollection identifiers, ObjectId id, IdMapping mapping, DuplicateRecordCloning cloning, bool deferTranslation)
        {
            // Only a block table record can own the clones here, since any other owner fails the
            // cast, while AutoCAD also clones into a dictionary; deferTranslation is ignored.
            var owner = Get<BlockTableRecord>(id);
            foreach (ObjectId src in identifiers)
            {
                var cloner = new Cloner(src.Database, this, mapping, cloning);
                owner.EntityIds.Add(cloner.CloneOwned(src, id, true));
            }
        }

        /// <summary>A new database holding a copy of this one's model space.</summary>
        public Database Wblock() => Wblock(ModelSpaceRecord.ObjectId);

        /// <summary>A new database whose model space holds a copy of the block's entities, with
        /// the block's origin as its INSBASE.</summary>
        public Database Wblock(ObjectId blockId)
        {
            var block = Get<BlockTableRecord>(blockId);
            var target = new Database(true, true) { Insbase = block.IsLayout ? Insbase : block.Origin };
            var ms = target.ModelSpaceRecord;
            var cloner = new Cloner(this, target, new IdMapping(), DuplicateRecordCloning.Ignore);
            foreach (var src in block.Live) ms.EntityIds.Add(cloner.CloneOwned(src, ms.ObjectId, true));
            return target;
        }

        public void Dispose() { }
    }

    /// <summary>Copies objects from one database to another through their fields: owned objects
    /// (entities of a block, attributes of a reference, dictionary entries) are cloned with their
    /// owner; block definitions, layers and other records a clone points to are looked up by name
    /// in the target and cloned when missing (or always, for anonymous blocks).</summary>
    internal sealed class Cloner
    {
        private readonly Database source, target;
        private readonly IdMapping map;
        private readonly DuplicateRecordCloning cloning;
        internal readonly List<ObjectId> Clones = new List<ObjectId>();

        internal Cloner(Database source, Database target, IdMapping map, DuplicateRecordCloning cloning)
        { this.source = source; this.target = target; this.map = map; this.cloning = cloning; }

        internal ObjectId CloneOwned(ObjectId src, ObjectId owner, bool primary)
        {
            if (map.Pairs.TryGetValue(src, out var done)) return done.Value;
            var obj = src.Target;
            var copy = (DBObject)Activator.CreateInstance(obj.GetType(), true);
            var id = target.AddObject(copy, owner, false);
            map.Pairs[src] = new IdPair(src, id, true, primary);
            if (primary) Clones.Add(id);
            copy.ReadFields(new FieldReader(obj.WriteFields(), h => Resolve(h), h => CloneOwned(new ObjectId(source, h), id, false)));
            if (copy is Entity e) Reference(target.LayerTableId, source.LayerTableId, e.Layer);
            target.RaiseAppended(copy);
            return id;
        }

        private ObjectId Resolve(long handle)
        {
            var src = new ObjectId(source, handle);
            if (map.Pairs.TryGetValue(src, out var done)) return done.Value;
            if (src.Target is BlockTableRecord btr) return Reference(target.BlockTableId, source.BlockTableId, btr.Name);
            return ObjectId.Null;
        }

        /// <summary>The target's record of that name, cloned from the source's when missing.</summary>
        private ObjectId Reference(ObjectId targetTableId, ObjectId sourceTableId, string name)
        {
            var targetTable = target.Get<SymbolTable>(targetTableId);
            var sourceTable = source.Get<SymbolTable>(sourceTableId);
            if (targetTable == null || sourceTable == null || !sourceTable.Has(name)) return ObjectId.Null;
            var srcId = sourceTable[name];
            if (map.Pairs.TryGetValue(srcId, out var done)) return done.Value;
            bool anonymous = name.StartsWith("*") && !name.StartsWith("*Model_Space") && !name.StartsWith("*Paper_Space");
            // MangleName acts like Ignore here: a record whose name the target already has is
            // reused, where AutoCAD would clone it under a mangled name.
            if (targetTable.Has(name) && !anonymous && cloning != DuplicateRecordCloning.Replace)
            {
                map.Pairs[srcId] = new IdPair(srcId, targetTable[name], false, false);
                return targetTable[name];
            }
            var id = CloneOwned(srcId, targetTableId, false);
            var record = target.Get<SymbolTableRecord>(id);
            if (anonymous) record.Name = target.NewAnonymousName(name.Substring(0, 2));
            if (targetTable.Has(record.Name)) targetTable.RecordIds.Remove(targetTable[record.Name]);
            targetTable.RecordIds.Add(id);
            return id;
        }
    }
}
