// Stand-in for the SolidWorks document services (SolidWorks.Interop.sldworks): selection, the
// feature manager, the document extension and sketching in the active part.
using System;
using System.Collections.Generic;
using System.Linq;
using SolidWorks.Interop.swconst;

namespace SolidWorks.Interop.sldworks
{
    public delegate int DPartDocEvents_NewSelectionNotifyEventHandler();

    /// <summary>The selected objects of a document in order, each with its mark; indexes start at 1.</summary>
    public partial class SelectionMgr
    {
        readonly ModelDoc2 doc;
        internal readonly List<KeyValuePair<object, int>> Selected = new List<KeyValuePair<object, int>>();

        internal SelectionMgr(ModelDoc2 doc) { this.doc = doc; }

        internal bool Select(object item, bool append, int mark)
        {
            if (!append) Selected.Clear();
            Selected.Add(new KeyValuePair<object, int>(item, mark));
            doc.RaiseNewSelection();
            return true;
        }

        public int GetSelectedObjectCount() => Selected.Count;
        public int GetSelectedObjectCount2(int Mark) => Selected.Count(s => Mark == -1 || s.Value == Mark);
        public object GetSelectedObject5(int Index) => Index >= 1 && Index <= Selected.Count ? Selected[Index - 1].Key : null;
        public object GetSelectedObject6(int Index, int Mark) => Selected.Where(s => Mark == -1 || s.Value == Mark).Select(s => s.Key).ElementAtOrDefault(Index - 1);
        public int GetSelectedObjectType2(int Index) => GetSelectedObjectType3(Index, -1);
        public int GetSelectedObjectMark(int Index) => Index >= 1 && Index <= Selected.Count ? Selected[Index - 1].Value : 0;
        public object CreateSelectData() => new SelectData();
        public bool EnableContourSelection { get; set; }

        public int GetSelectedObjectType3(int Index, int Mark)
        {
            var item = GetSelectedObject6(Index, Mark);
            var feature = item as Feature;
            if (feature == null) return item is SketchSegment ? (int)swSelectType_e.swSelSKETCHSEGS : item is SketchPoint ? (int)swSelectType_e.swSelSKETCHPOINTS : (int)swSelectType_e.swSelNOTHING;
            switch (feature.TypeName)
            {
                case "RefPlane": return (int)swSelectType_e.swSelDATUMPLANES;
                case "ProfileFeature": return (int)swSelectType_e.swSelSKETCHES;
                case "Attribute": return (int)swSelectType_e.swSelATTRIBUTES;
                default: return (int)swSelectType_e.swSelBODYFEATURES;
            }
        }
    }

    public partial class SelectData
    {
        public int Mark { get; set; }
    }

    public partial class FeatureManager
    {
        readonly ModelDoc2 doc;
        internal FeatureManager(ModelDoc2 doc) { this.doc = doc; }

        public bool EnableFeatureTree { get; set; } = true;
        public bool EnableFeatureTreeWindow { get; set; } = true;

        public bool IsNameUsed(int Type, string Name) => doc.FindFeature(Name) != null;

        public object GetFeatures(bool TopLevelOnly) => (TopLevelOnly ? doc.Features : doc.AllFeatures()).Cast<object>().ToArray();

        /// <summary>
        /// Cuts by revolving the selected sketch (or, with none selected, the last one drawn): a
        /// "RevCut" feature that absorbs the sketch; null when there is no sketch to revolve.
        /// </summary>
        public Feature FeatureRevolveCut(double Angle, bool ReverseDir, double Angle2, int RevType, int Options, bool Merge, bool UseFeatScope)
        {
            var sketch = doc.Selection.Selected.Select(s => s.Key).OfType<Feature>().FirstOrDefault(f => f.TypeName == "ProfileFeature")
                ?? doc.Features.LastOrDefault(f => f.TypeName == "ProfileFeature");
            if (sketch == null || sketch.Owner != null) return null;
            doc.CloseSketch();
            var cut = doc.AddFeature(null, "RevCut", "Cut-Revolve", new RevolveFeatureData { Angle = Angle });
            doc.Features.Remove(sketch);
            cut.Children.Add(sketch.MoveTo(cut));
            doc.Selection.Selected.Clear();
            return cut;
        }
    }

    public partial class RevolveFeatureData
    {
        public double Angle { get; set; }
    }

    public partial class ModelDocExtension
    {
        readonly ModelDoc2 doc;
        internal readonly List<string> UndoRecords = new List<string>();

        internal ModelDocExtension(ModelDoc2 doc) { this.doc = doc; }

        /// <summary>Selects a feature by its name ("Name" or "Name@Owner"); false when there is none.</summary>
        public bool SelectByID2(string Name, string Type, double X, double Y, double Z, bool Append, int Mark, object Callout, int SelectOption)
        {
            var feature = doc.FindFeature(Name.Split('@')[0]);
            return feature != null && doc.Selection.Select(feature, Append, Mark);
        }

        public object GetLastFeatureAdded() => doc.LastFeatureAdded;

        public bool DeleteSelection2(int Options)
        {
            var features = doc.Selection.Selected.Select(s => s.Key).OfType<Feature>().ToList();
            foreach (var feature in features) (feature.Owner == null ? doc.Features : feature.Owner.Children).Remove(feature);
            doc.Selection.Selected.Clear();
            return features.Count > 0;
        }

        public bool StartRecordingUndoObject() => true;
        public bool FinishRecordingUndoObject(string Name) { UndoRecords.Add(Name); return true; }
        public bool FinishRecordingUndoObject2(string Name, bool Hidden) => FinishRecordingUndoObject(Name);
    }

    public partial class ModelView
    {
        public bool EnableGraphicsUpdate { get; set; } = true;
        public bool SuppressWaitCursorDuringRedraw { get; set; }
    }

    public partial class SketchSegment
    {
        internal Sketch Sketch;
        internal SketchPoint Start, End;
        internal int SegmentType;

        public bool ConstructionGeometry { get; set; }
        public new int GetType() => SegmentType;
        public object GetSketch() => Sketch;
        public object GetStartPoint2() => Start;
        public object GetEndPoint2() => End;
    }

    public partial class SketchLine : SketchSegment { }
}
