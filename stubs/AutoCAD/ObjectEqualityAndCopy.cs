// Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices): members 025 GallaNo and
// 038 BelneTia, 070 HyDraw_AddNewDisplayFormat and 021 HyDrawCAD_SchematicCheck call. Not Autodesk's code.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract partial class DBObject
    {
        /// <summary>Two wrappers are equal when they are the same open object.</summary>
        public static bool operator ==(DBObject a, DBObject b) => ReferenceEquals(a, b);
        public static bool operator !=(DBObject a, DBObject b) => !ReferenceEquals(a, b);
        public override bool Equals(object obj) => ReferenceEquals(this, obj);
        public override int GetHashCode() => System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(this);
    }

    public partial class ObjectIdCollection
    {
        public void RemoveAt(int index) => items.RemoveAt(index);
    }

    public partial class AttributeReference
    {
        private bool lockPosition;
        public bool LockPositionInBlock { get => lockPosition; set { Modifying(); lockPosition = value; } }
    }

    public partial class Entity
    {
        /// <summary>Takes the fields of another entity of the same kind (ids keep pointing at its database).</summary>
        public void CopyFrom(Entity source)
        {
            var db = source.Database;
            Modifying();
            ReadFields(new FieldReader(source.WriteFields(), h => new ObjectId(db, h), h => ObjectId.Null));
        }
    }
}

namespace Autodesk.AutoCAD.ApplicationServices
{
    public partial class Document
    {
        public static bool operator ==(Document a, Document b) => ReferenceEquals(a, b);
        public static bool operator !=(Document a, Document b) => !ReferenceEquals(a, b);
        public override bool Equals(object obj) => ReferenceEquals(this, obj);
        public override int GetHashCode() => System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(this);
    }
}
