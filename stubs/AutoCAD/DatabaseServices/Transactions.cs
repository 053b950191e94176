// Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices): transactions. Objects live
// in the database itself; a transaction keeps the fields of each object it opens or that is changed
// while it is the newest one, and an abort (or a dispose without commit) puts them back and takes
// out the objects made meanwhile. A nested commit hands its records to the enclosing transaction.
// Not Autodesk's code.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class TransactionManager
    {
        private readonly Database db;
        internal readonly List<Transaction> Active = new List<Transaction>();
        internal TransactionManager(Database db) { this.db = db; }
        public Transaction TopTransaction => Active.LastOrDefault(t => !(t is OpenCloseTransaction));
        public int NumberOfActiveTransactions => Active.Count(t => !(t is OpenCloseTransaction));
        public Transaction StartTransaction() => Begin(new Transaction(db));
        public OpenCloseTransaction StartOpenCloseTransaction() => (OpenCloseTransaction)Begin(new OpenCloseTransaction(db));
        public DBObject GetObject(ObjectId id, OpenMode mode) =>
            (TopTransaction ?? throw new Runtime.Exception(ErrorStatus.NoActiveTransactions)).GetObject(id, mode);
        private Transaction Begin(Transaction t) { Active.Add(t); return t; }
        internal Transaction Newest => Active.LastOrDefault();
        internal void Touch(DBObject obj) => Newest?.Keep(obj);
    }

    public class Transaction : IDisposable
    {
        private readonly Database db;
        private readonly Dictionary<DBObject, FieldWriter> kept = new Dictionary<DBObject, FieldWriter>();
        internal readonly List<DBObject> Created = new List<DBObject>();
        private bool ended;
        internal Transaction(Database db) { this.db = db; }
        public TransactionManager TransactionManager => db.TransactionManager;

        internal void Keep(DBObject obj)
        {
            if (!kept.ContainsKey(obj) && !Created.Contains(obj)) kept[obj] = obj.WriteFields();
        }

        public DBObject GetObject(ObjectId id, OpenMode mode) => GetObject(id, mode, false, false);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) => GetObject(id, mode, openErased, false);
        public virtual DBObject GetObject(ObjectId id, OpenMode mode, bool openErased, bool forceOpenOnLockedLayer)
        {
            if (id.IsNull) throw new Runtime.Exception(ErrorStatus.NullObjectId);
            var obj = id.Target ?? throw new Runtime.Exception(ErrorStatus.InvalidInput, "Unknown object id " + id);
            // An attribute is erased with the reference that owns it.
            if ((obj.IsErased || obj is AttributeReference && obj.OwnerId.IsErased) && !openErased) throw new Runtime.Exception(ErrorStatus.WasErased);
            Keep(obj);
            obj.IsWriteEnabled = mode == OpenMode.ForWrite;
            if (obj.IsWriteEnabled) obj.Database?.RaiseOpenedForModify(obj);
            return obj;
        }

        /// <summary>The object is already in the database through AppendEntity, Add or SetAt.</summary>
        public void AddNewlyCreatedDBObject(DBObject obj, bool add)
        {
            if (!add && !obj.ObjectId.IsNull) obj.Erase();
        }

        public virtual void Commit()
        {
            if (ended) return;
            End();
            var outer = db.TransactionManager.Newest;
            if (outer == null)
            {
                // The outermost commit reports each kept object whose fields changed.
                foreach (var kv in kept.ToList())
                    if (!kv.Key.ObjectId.IsNull && !Same(kv.Value, kv.Key.WriteFields())) db.RaiseModified(kv.Key);
                return;
            }
            foreach (var kv in kept) if (!outer.kept.ContainsKey(kv.Key) && !outer.Created.Contains(kv.Key)) outer.kept[kv.Key] = kv.Value;
            outer.Created.AddRange(Created);
        }

        public virtual void Abort()
        {
            if (ended) return;
            End();
            foreach (var obj in Enumerable.Reverse(Created)) if (!obj.ObjectId.IsNull) db.RemoveObject(obj);
            foreach (var kv in kept)
            {
                var o = kv.Key;
                o.ReadFields(new FieldReader(kv.Value, h => new ObjectId(db, h), h => new ObjectId(db, h)));
            }
        }

        private static bool Same(FieldWriter a, FieldWriter b) =>
            a.Items.Count == b.Items.Count && a.Items.Zip(b.Items, (x, y) => x.Key == y.Key && x.Value == y.Value).All(t => t);

        private void End() { ended = true; db.TransactionManager.Active.Remove(this); }
        public void Dispose() { if (!ended) Abort(); }
    }

    /// <summary>A transaction that is not on the manager's stack (TopTransaction skips it).</summary>
    public class OpenCloseTransaction : Transaction
    {
        internal OpenCloseTransaction(Database db) : base(db) { }
    }
}
