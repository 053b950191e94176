// Stand-in for the SolidWorks API parts the cavity commands of 001 call (SolidWorks.Interop.sldworks):
// temporary bodies from primitives, advanced-hole element data, notes, pick points of a selection.
using System;
using System.Collections.Generic;
using System.Linq;

namespace SolidWorks.Interop.sldworks
{
    public partial class SldWorks
    {
        public object GetModeler() => new Modeler();
    }

    /// <summary>Makes temporary bodies; a body here is the list of primitives it is made of.</summary>
    public partial class Modeler
    {
        /// <summary>Cylinder: base point (0-2), axis (3-5), radius (6), length (7).</summary>
        public object CreateBodyFromCyl(object CylParams) => new Body2(new Primitive("Cylinder", (double[])CylParams));
        /// <summary>Cone: base point (0-2), axis (3-5), base radius (6), top radius (7), length (8).</summary>
        public object CreateBodyFromCone(object ConeParams) => new Body2(new Primitive("Cone", (double[])ConeParams));
    }

    internal class Primitive
    {
        internal readonly string Kind;
        internal readonly double[] Parameters;
        internal Primitive(string kind, double[] parameters) { Kind = kind; Parameters = (double[])parameters.Clone(); }
    }

    public partial class Body2
    {
        internal readonly List<Primitive> Primitives = new List<Primitive>();
        internal Feature Feature;
        internal Body2(params Primitive[] primitives) { Primitives.AddRange(primitives); }

        /// <summary>Only the union (SWBODYADD) is kept: one body of both bodies' primitives.</summary>
        public object Operations2(int OperationType, Body2 ToolBody, out int ErrorCode)
        {
            ErrorCode = 0;
            if (OperationType != (int)SolidWorks.Interop.swconst.swBodyOperationType_e.SWBODYADD) { ErrorCode = 1; return null; }
            return new[] { new Body2(Primitives.Concat(ToolBody.Primitives).ToArray()) };
        }
        public object GetFeatures() => Feature == null ? null : new object[] { Feature };
        public object GetFirstFace() => Feature?.Faces.FirstOrDefault();
    }

    /// <summary>One element of an advanced hole (hole-wizard) feature, as CreateAdvancedHoleElementData makes it.</summary>
    public partial class AdvancedHoleElementData
    {
        public double BlindDepth { get; set; }
        public double Diameter { get; set; }
        public bool DiameterOverride { get; set; }
        public int EndCondition { get; set; }
        public int FastenerType { get; set; }
        public int Orientation { get; set; }
        public string Size { get; set; } = "";
        public int Standard { get; set; }
    }

    public partial class StraightElementData : AdvancedHoleElementData
    {
        public double DrillPointAngle { get; set; }
        public bool DrillPointAngleOverride { get; set; }
        public int EndShape { get; set; }
    }

    public partial class CountersinkElementData : AdvancedHoleElementData
    {
        public double Angle { get; set; }
        public bool AngleOverride { get; set; }
        public bool EndConditionOverride { get; set; }
    }

    public partial class ModelDocExtension
    {
        /// <summary>1: countersink element, 2: straight element; null for other kinds.</summary>
        public object CreateAdvancedHoleElementData(int ElementType) =>
            ElementType == 1 ? new CountersinkElementData() : ElementType == 2 ? (object)new StraightElementData() : null;
    }

    /// <summary>A note: a "Note" feature in the tree holding its text and position.</summary>
    public partial class Note
    {
        internal Feature Feature;
        internal string Text;
        readonly NoteAnnotation annotation = new NoteAnnotation();
        public bool SetName(string Name) { Feature.Name = Feature.Doc.UniqueName(Name); return true; }
        public string GetName() => Feature.Name;
        public string GetText() => Text;
        public object GetAnnotation() => annotation;
    }

    public partial class NoteAnnotation
    {
        internal double[] Position = { 0, 0, 0 };
        public bool SetPosition(double X, double Y, double Z) { Position = new[] { X, Y, Z }; return true; }
        public object GetPosition() => Position.ToArray();
    }

    public partial class ModelDoc2
    {
        public object InsertNote(string Text)
        {
            var note = new Note { Text = Text };
            note.Feature = AddFeature(null, "Note", "Note", note);
            return note;
        }

        /// <summary>Deletes the selected features.</summary>
        public void EditDelete() => Extension.DeleteSelection2(0);

        /// <summary>Shows the selected sketches again.</summary>
        public void UnblankSketch() { foreach (var f in SelectedObjects.OfType<Feature>()) f.Hidden = false; }
    }

    public partial class SelectionMgr
    {
        internal readonly Dictionary<object, double[]> PickPoints = new Dictionary<object, double[]>();

        /// <summary>Where the selected item was picked (model coordinates); null when not picked at a point.</summary>
        public object GetSelectionPoint2(int Index, int Mark)
        {
            var item = GetSelectedObject6(Index, Mark);
            double[] point;
            return item != null && PickPoints.TryGetValue(item, out point) ? new MathPoint { ArrayData = point.ToArray() } : null;
        }
    }
}

namespace SolidWorks.Interop.swconst
{
    public enum swBodyOperationType_e { SWBODYINTERSECT = 15901, SWBODYCUT = 15902, SWBODYADD = 15903 }
}
