// Stand-in for the AutoCAD ActiveX member that 045 ZalbeVan's CreateImage command (FRmCreateImage)
// uses: AcadDocument.PurgeAll. Not Autodesk's code.
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.Interop
{
    public partial class AcadDocument
    {
        /// <summary>Purges the block definitions that no block reference of the drawing uses, again
        /// until none is left, so that a block used only inside a purged one goes too.</summary>
        public void PurgeAll()
        {
            var blocks = (BlockTable)doc.Database.BlockTableId.Target;
            while (true)
            {
                var records = blocks.Live.Select(i => (BlockTableRecord)i.Target).ToList();
                var used = records.SelectMany(r => r.Live).Select(i => i.Target).OfType<BlockReference>().Select(b => b.BlockTableRecord).ToList();
                var unused = records.Where(r => !r.IsLayout && !used.Contains(r.ObjectId)).ToList();
                if (unused.Count == 0) return;
                foreach (var record in unused) record.Erase();
            }
        }
    }
}
