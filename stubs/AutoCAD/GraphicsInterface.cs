// Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.GraphicsInterface): what jigs draw into. The
// stand-in renders nothing; drawing only measures that the entity has geometry. Not Autodesk's code.
namespace Autodesk.AutoCAD.GraphicsInterface
{
    public abstract class Drawable
    {
        /// <summary>The database object's id; a transient drawable has none.</summary>
        public virtual DatabaseServices.ObjectId Id => DatabaseServices.ObjectId.Null;
    }

    public partial class WorldGeometry
    {
        internal WorldGeometry() { }
        public bool Draw(Drawable value) => value != null;
    }

    public partial class WorldDraw
    {
        public WorldGeometry Geometry { get; } = new WorldGeometry();
    }
}
