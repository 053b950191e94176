// Stand-in for the SolidWorks application API (SolidWorks.Interop.sldworks): not a CAD system,
// only an application with part documents in memory whose feature tree, sketches, attributes and
// custom properties record what the code builds. A part is read and written in the stand-in's
// own plain text format (PartFile.cs), so a run can be read back.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace SolidWorks.Interop.sldworks
{
    public partial class SldWorks
    {
        readonly List<ModelDoc2> documents = new List<ModelDoc2>();
        int partNumber;

        public object ActiveDoc { get; private set; }

        /// <summary>Makes a part document holding only the three standard planes, as a new part does, and makes it the active one.</summary>
        public object NewPart()
        {
            var part = new PartDoc(this) { Title = "Part" + (++partNumber) };
            part.AddStandardPlanes();
            documents.Add(part);
            ActiveDoc = part;
            return part;
        }

        /// <summary>Opens a part written in the stand-in's text format; null when the file is missing.</summary>
        public ModelDoc2 OpenDoc6(string FileName, int Type, int Options, string Configuration, ref int Errors, ref int Warnings)
        {
            if (!File.Exists(FileName)) { Errors = 1; return null; }
            var part = (PartDoc)NewPart();
            PartFile.Read(part, FileName);
            return part;
        }

        /// <summary>Folder of the application's executable: here the stand-in's own folder.</summary>
        public string GetExecutablePath() { return Path.GetDirectoryName(typeof(SldWorks).Assembly.Location); }

        /// <summary>Closes the application: its documents are dropped.</summary>
        public void ExitApp() { documents.Clear(); ActiveDoc = null; }

        /// <summary>A new definition, to be given its parameters and registered before it makes instances (each call makes another).</summary>
        public object DefineAttribute(string Name) => new AttributeDef(Name);

        public object GetMathUtility() => new MathUtility();
    }

    public partial class ModelDoc2
    {
        internal readonly SldWorks App;
        internal readonly List<Feature> Features = new List<Feature>();
        internal readonly SelectionMgr Selection;
        internal string Title;
        internal string PathName = "";
        internal Feature LastFeatureAdded;
        Feature activeSketch;

        internal ModelDoc2(SldWorks app)
        {
            App = app;
            Selection = new SelectionMgr(this);
            FeatureManager = new FeatureManager(this);
            Extension = new ModelDocExtension(this);
        }

        public FeatureManager FeatureManager { get; }
        public ModelDocExtension Extension { get; }
        public object SelectionManager => Selection;
        public ModelView ActiveView { get; } = new ModelView();

        public object FirstFeature() => Features.FirstOrDefault();
        public object FeatureByName(string Name) => FindFeature(Name);
        public new int GetType() => (int)SolidWorks.Interop.swconst.swDocumentTypes_e.swDocPART;
        public void ClearSelection2(bool All) => Selection.Selected.Clear();
        public bool EditRebuild3() => true;
        public object GetActiveSketch2() => activeSketch?.Specific;

        /// <summary>Opens a new sketch ("ProfileFeature") for drawing, or closes the open one.</summary>
        public void InsertSketch2(bool UpdateEditRebuild)
        {
            if (activeSketch != null) { CloseSketch(); return; }
            var sketch = new Sketch { Reference = Selection.Selected.Select(s => (s.Key as Feature)?.Specific as RefPlane ?? s.Key).FirstOrDefault(o => o is Face2 || o is RefPlane) };
            sketch.PlaceOn(RefPlane.FromSelection(this));
            activeSketch = AddFeature(null, "ProfileFeature", "Sketch", sketch);
        }

        internal void CloseSketch() => activeSketch = null;

        public SketchSegment CreateLine2(double X1, double Y1, double Z1, double X2, double Y2, double Z2)
        {
            var sketch = (Sketch)GetActiveSketch2();
            if (sketch == null) return null;
            var line = new SketchLine { Sketch = sketch, Start = sketch.AddPoint(X1, Y1, Z1), End = sketch.AddPoint(X2, Y2, Z2), SegmentType = (int)SolidWorks.Interop.swconst.swSketchSegments_e.swSketchLINE };
            sketch.Segments.Add(line);
            return line;
        }

        public SketchPoint CreatePoint2(double X, double Y, double Z) => ((Sketch)GetActiveSketch2())?.AddPoint(X, Y, Z);

        internal void RaiseNewSelection() => (this as PartDoc)?.OnNewSelection();
        public string GetTitle() => Title;
        public string GetPathName() => PathName;

        /// <summary>Writes the part in the stand-in's text format.</summary>
        public bool SaveAs3(string NewName, int SaveAsVersion, int Options)
        {
            PartFile.Write(this, NewName);
            PathName = NewName;
            return true;
        }

        /// <summary>Adds a feature to the tree (top level when owner is null) with a unique name.</summary>
        internal Feature AddFeature(Feature owner, string typeName, string baseName, object specific)
        {
            var feature = new Feature(this, owner, typeName, UniqueName(baseName), specific);
            var sketch = specific as Sketch;
            if (sketch != null) sketch.Feature = feature;
            (owner == null ? Features : owner.Children).Add(feature);
            if (owner == null) LastFeatureAdded = feature;
            return feature;
        }

        internal string UniqueName(string baseName)
        {
            if (FindFeature(baseName) == null) return baseName;
            int i = 1;
            while (FindFeature(baseName + i) != null) i++;
            return baseName + i;
        }

        /// <summary>Puts the standard planes first in the tree: Front (XY), Top (ZX), Right (YZ), through the origin.</summary>
        internal void AddStandardPlanes()
        {
            var names = new[] { "Front Plane", "Top Plane", "Right Plane" };
            for (int i = 0; i < 3; i++)
            {
                var plane = new RefPlane { Normal = new double[] { i == 2 ? 1 : 0, i == 1 ? 1 : 0, i == 0 ? 1 : 0 } };
                plane.Feature = new Feature(this, null, "RefPlane", names[i], plane);
                Features.Insert(i, plane.Feature);
            }
        }

        internal IEnumerable<Feature> AllFeatures() => Features.SelectMany(f => f.SelfAndDescendants());

        internal Feature FindFeature(string name) => AllFeatures().FirstOrDefault(f => string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase));
    }

    public partial class PartDoc : ModelDoc2
    {
        internal PartDoc(SldWorks app) : base(app) { }

        public event DPartDocEvents_NewSelectionNotifyEventHandler NewSelectionNotify;
        internal void OnNewSelection() => NewSelectionNotify?.Invoke();
    }
}
