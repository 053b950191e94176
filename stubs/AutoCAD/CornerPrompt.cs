// Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.EditorInput): the corner prompt, answered like
// GetPoint from the host's typed input (the opposite corner of a rectangle from a base point). Not Autodesk's code.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.EditorInput
{
    public class PromptCornerOptions : PromptOptions
    {
        public PromptCornerOptions(string message, Point3d basePoint) : base(message) { BasePoint = basePoint; }
        public Point3d BasePoint { get; set; }
    }

    public partial class Editor
    {
        public PromptPointResult GetCorner(PromptCornerOptions options) => AskPoint(options);
    }
}
