// AutoCAD's own MOVE, COPY, ERASE and LINE, run by the stand-in's host as any command: CommandWillStart,
// the database's object events as the change is made in a transaction, then CommandEnded. The
// objects are the pick-first set when there is one, else a selection; MOVE and COPY then ask the
// base point and the second point (COPY again until an empty answer). LINE asks a first point, then
// next points, each one a line from the last, until an empty answer. Not Autodesk's code.
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace AcadHost
{
    public static class BuiltIns
    {
        [CommandMethod("MOVE", CommandFlags.UsePickSet)]
        public static void Move() => Displace(false);

        [CommandMethod("COPY", CommandFlags.UsePickSet)]
        public static void Copy() => Displace(true);

        [CommandMethod("ERASE", CommandFlags.UsePickSet)]
        public static void Erase()
        {
            var ids = Select();
            if (ids == null) return;
            var db = Application.DocumentManager.MdiActiveDocument.Database;
            using (var tr = db.TransactionManager.StartTransaction())
            {
                foreach (var id in ids) tr.GetObject(id, OpenMode.ForWrite).Erase();
                tr.Commit();
            }
        }

        [CommandMethod("LINE")]
        public static void DrawLine() => Application.DocumentManager.MdiActiveDocument.Editor.Command("LINE");

        /// <summary>The pick-first set (then cleared), else the objects selected at the prompt.</summary>
        private static ObjectId[] Select()
        {
            var ed = Application.DocumentManager.MdiActiveDocument.Editor;
            var implied = ed.SelectImplied();
            if (implied.Status == PromptStatus.OK)
            {
                ed.SetImpliedSelection(new ObjectId[0]);
                return implied.Value.GetObjectIds();
            }
            var selected = ed.GetSelection();
            return selected.Status == PromptStatus.OK ? selected.Value.GetObjectIds() : null;
        }

        private static void Displace(bool copy)
        {
            var ids = Select();
            if (ids == null) return;
            var doc = Application.DocumentManager.MdiActiveDocument;
            var basePoint = doc.Editor.GetPoint("\nSpecify base point: ");
            if (basePoint.Status != PromptStatus.OK) return;
            var second = doc.Editor.GetPoint(new PromptPointOptions("\nSpecify second point or <use first point as displacement>: ") { AllowNone = true, UseBasePoint = true, BasePoint = basePoint.Value });
            // An empty answer takes the base point itself as the displacement.
            var to = second.Status == PromptStatus.None ? basePoint.Value + (basePoint.Value - Point3d.Origin) : second.Value;
            while (second.Status == PromptStatus.OK || second.Status == PromptStatus.None)
            {
                var displacement = Matrix3d.Displacement(to - basePoint.Value);
                using (var tr = doc.Database.TransactionManager.StartTransaction())
                {
                    var moved = ids;
                    if (copy)
                    {
                        var map = new IdMapping();
                        doc.Database.DeepCloneObjects(new ObjectIdCollection(ids), doc.Database.CurrentSpaceId, map, false);
                        moved = map.Cast<IdPair>().Where(p => p.IsPrimary && ids.Contains(p.Key)).Select(p => p.Value).ToArray();
                    }
                    foreach (var id in moved) ((Entity)tr.GetObject(id, OpenMode.ForWrite)).TransformBy(displacement);
                    tr.Commit();
                }
                if (!copy || second.Status == PromptStatus.None) return;
                second = doc.Editor.GetPoint(new PromptPointOptions("\nSpecify second point or <Exit>: ") { AllowNone = true, UseBasePoint = true, BasePoint = basePoint.Value });
                if (second.Status != PromptStatus.OK) return;
                to = second.Value;
            }
        }
    }
}
