// Stand-in for the AutoCAD .NET API: members the 058 and 074 dialogs call
// (Core.Application.ShowAlertDialog, Point3d.Coordinate, Entity.Draw).
namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static partial class Application
    {
        public static void ShowAlertDialog(string message) => ApplicationServices.Application.ShowAlertDialog(message);
    }
}

namespace Autodesk.AutoCAD.Geometry
{
    public partial struct Point3d
    {
        [System.Runtime.CompilerServices.IndexerName("Coordinate")]
        public double this[int index] => index == 0 ? X : index == 1 ? Y : Z;
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract partial class Entity
    {
        /// <summary>Redraws the entity on screen; the stand-in draws nothing.</summary>
        public void Draw() { }
    }
}
