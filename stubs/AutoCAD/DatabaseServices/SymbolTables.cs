// Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices): the symbol tables
// (blocks with *Model_Space, layers, text styles, linetypes, regapps, dim styles) and their
// records. Not Autodesk's code.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>Records looked up by name without regard to case; erased records are skipped.</summary>
    public abstract partial class SymbolTable : DBObject, IEnumerable
    {
        internal readonly List<ObjectId> RecordIds = new List<ObjectId>();
        internal IEnumerable<ObjectId> Live => RecordIds.Where(i => i.IsValid && !i.IsErased);
        private ObjectId Find(string name) =>
            Live.FirstOrDefault(i => string.Equals(((SymbolTableRecord)i.Target).Name, name, StringComparison.OrdinalIgnoreCase));
        public bool Has(string key) => !Find(key).IsNull;
        public bool Has(ObjectId id) => Live.Contains(id);
        public ObjectId this[string key]
        {
            get { var id = Find(key); if (id.IsNull) throw new Runtime.Exception(ErrorStatus.KeyNotFound, key); return id; }
        }
        public ObjectId Add(SymbolTableRecord value)
        {
            if (Database == null) throw new Runtime.Exception(ErrorStatus.NullObjectId, "Table is not in a database.");
            if (Has(value.Name)) throw new Runtime.Exception(ErrorStatus.DuplicateKey, value.Name);
            Modifying();
            var id = Database.AddObject(value, ObjectId);
            RecordIds.Add(id);
            return id;
        }
        public SymbolTableEnumerator GetEnumerator() => new SymbolTableEnumerator(Live.ToList());
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal override FieldWriter WriteFields() { var w = base.WriteFields(); w.Owned("Records", RecordIds); return w; }
        internal override void ReadFields(FieldReader r) { base.ReadFields(r); RecordIds.Clear(); RecordIds.AddRange(r.Owned("Records")); }
    }

    public abstract class SymbolTableRecord : DBObject
    {
        private string name = "";
        public string Name { get => name; set { Modifying(); name = value; } }
        internal override FieldWriter WriteFields() { var w = base.WriteFields(); w.Add("Name", name); return w; }
        internal override void ReadFields(FieldReader r) { base.ReadFields(r); name = r.Str("Name", ""); }
    }

    public class BlockTable : SymbolTable { }
    public class LayerTable : SymbolTable { }
    public class TextStyleTable : SymbolTable { }
    public class LinetypeTable : SymbolTable { }
    public class RegAppTable : SymbolTable { }
    public class DimStyleTable : SymbolTable { }

    public class RegAppTableRecord : SymbolTableRecord { }
    public partial class TextStyleTableRecord : SymbolTableRecord { }
    public partial class LinetypeTableRecord : SymbolTableRecord
    {
        private string description = "", pattern = "";
        public string AsciiDescription { get => description; set { Modifying(); description = value; } }
        /// <summary>The pattern line of the .lin file it was loaded from.</summary>
        internal string PatternText { get => pattern; set { Modifying(); pattern = value; } }
        internal override FieldWriter WriteFields() { var w = base.WriteFields(); w.Add("Description", description); w.Add("Pattern", pattern); return w; }
        internal override void ReadFields(FieldReader r) { base.ReadFields(r); description = r.Str("Description", ""); pattern = r.Str("Pattern", ""); }
    }
    public class DimStyleTableRecord : SymbolTableRecord { }

    public enum LineWeight
    {
        ByLineWeightDefault = -3, ByBlock = -2, ByLayer = -1,
        LineWeight000 = 0, LineWeight005 = 5, LineWeight009 = 9, LineWeight013 = 13, LineWeight015 = 15,
        LineWeight018 = 18, LineWeight020 = 20, LineWeight025 = 25, LineWeight030 = 30, LineWeight035 = 35,
        LineWeight040 = 40, LineWeight050 = 50, LineWeight053 = 53, LineWeight060 = 60, LineWeight070 = 70,
        LineWeight080 = 80, LineWeight090 = 90, LineWeight100 = 100, LineWeight106 = 106, LineWeight120 = 120,
        LineWeight140 = 140, LineWeight158 = 158, LineWeight200 = 200, LineWeight211 = 211,
    }

    public partial class LayerTableRecord : SymbolTableRecord
    {
        private bool isOff, isFrozen, isLocked;
        private Color color = Color.FromColorIndex(ColorMethod.ByAci, 7);
        private LineWeight lineWeight = LineWeight.ByLineWeightDefault;
        public Color Color { get => color; set { Modifying(); color = value; } }
        public LineWeight LineWeight { get => lineWeight; set { Modifying(); lineWeight = value; } }
        public bool IsOff { get => isOff; set { Modifying(); isOff = value; } }
        public bool IsFrozen { get => isFrozen; set { Modifying(); isFrozen = value; } }
        public bool IsLocked { get => isLocked; set { Modifying(); isLocked = value; } }
        internal override FieldWriter WriteFields()
        {
            var w = base.WriteFields();
            w.Add("Off", isOff); w.Add("Frozen", isFrozen); w.Add("Locked", isLocked);
            w.Add("Color", color.ToString()); w.Add("LineWeight", lineWeight.ToString());
            if (!linetypeId.IsNull) w.Id("Linetype", linetypeId);
            return w;
        }
        internal override void ReadFields(FieldReader r)
        {
            base.ReadFields(r);
            isOff = r.Bool("Off"); isFrozen = r.Bool("Frozen"); isLocked = r.Bool("Locked");
            color = Color.Parse(r.Str("Color", "ByAci:7:0"));
            lineWeight = (LineWeight)Enum.Parse(typeof(LineWeight), r.Str("LineWeight", "ByLineWeightDefault"));
            linetypeId = r.Id("Linetype");
        }
    }

    /// <summary>A block definition: its entities in drawing order and its base point.</summary>
    public partial class BlockTableRecord : SymbolTableRecord, IEnumerable
    {
        public const string ModelSpace = "*Model_Space";
        public const string PaperSpace = "*Paper_Space";
        internal readonly List<ObjectId> EntityIds = new List<ObjectId>();
        private Point3d origin;
        public Point3d Origin { get => origin; set { Modifying(); origin = value; } }
        public bool IsAnonymous => Name.StartsWith("*") && !IsLayout;
        public bool IsLayout => Name.StartsWith(ModelSpace, StringComparison.OrdinalIgnoreCase) || Name.StartsWith(PaperSpace, StringComparison.OrdinalIgnoreCase);
        public bool HasAttributeDefinitions => Live.Any(i => i.Target is AttributeDefinition);
        internal IEnumerable<ObjectId> Live => EntityIds.Where(i => i.IsValid && !i.IsErased);

        public ObjectId AppendEntity(Entity entity)
        {
            if (Database == null) throw new Runtime.Exception(ErrorStatus.NullObjectId, "Block is not in a database.");
            Modifying();
            var id = Database.AddObject(entity, ObjectId);
            EntityIds.Add(id);
            return id;
        }

        /// <summary>The block references (not erased) of the database that insert this block.</summary>
        public ObjectIdCollection GetBlockReferenceIds(bool directOnly, bool forceValidity) =>
            new ObjectIdCollection(Database.AllObjects.OfType<BlockReference>().Where(b => !b.IsErased && b.BlockTableRecord == ObjectId).Select(b => b.ObjectId).ToArray());

        /// <summary>Moves the entities from the blocks that own them into this one.</summary>
        public void AssumeOwnershipOf(ObjectIdCollection entitiesToMove)
        {
            Modifying();
            foreach (ObjectId id in entitiesToMove)
            {
                if (id.OwnerOf() is BlockTableRecord from) { from.Modifying(); from.EntityIds.Remove(id); }
                id.Target.OwnerId = ObjectId;
                EntityIds.Add(id);
            }
        }

        public BlockTableRecordEnumerator GetEnumerator() => new BlockTableRecordEnumerator(Live.ToList());
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

        internal override FieldWriter WriteFields()
        {
            var w = base.WriteFields();
            w.Add("Origin", origin);
            w.Owned("Entities", EntityIds);
            return w;
        }
        internal override void ReadFields(FieldReader r)
        {
            base.ReadFields(r);
            origin = r.Pt("Origin");
            EntityIds.Clear();
            EntityIds.AddRange(r.Owned("Entities"));
        }
    }

    /// <summary>Walks a snapshot of the block's ids, so erasing while walking is safe.</summary>
    public sealed class BlockTableRecordEnumerator : IEnumerator, IDisposable
    {
        private readonly List<ObjectId> ids;
        private int index = -1;
        internal BlockTableRecordEnumerator(List<ObjectId> ids) { this.ids = ids; }
        public ObjectId Current => ids[index];
        object IEnumerator.Current => Current;
        public bool MoveNext() => ++index < ids.Count;
        public void Reset() => index = -1;
        public void Dispose() { }
    }
}
