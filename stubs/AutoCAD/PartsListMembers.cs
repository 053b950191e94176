// Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices): members 059 GarreNix and
// 024 PartsList call. The stand-in draws nothing, so there are no graphics to flush. Not Autodesk's code.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>The values read as a list of TypedValue (LINQ over the buffer, as in ElementAtOrDefault).</summary>
    public partial class ResultBuffer : IEnumerable<TypedValue>
    {
        IEnumerator<TypedValue> IEnumerable<TypedValue>.GetEnumerator() => values.GetEnumerator();
    }

    public partial class TransactionManager
    {
        public void QueueForGraphicsFlush() { }
    }
}
