// Stand-in for the SolidWorks feature tree, attributes and sketches (SolidWorks.Interop.sldworks).
using System;
using System.Collections.Generic;
using System.Linq;

namespace SolidWorks.Interop.sldworks
{
    public partial class Feature
    {
        internal readonly ModelDoc2 Doc;
        internal Feature Owner;
        internal readonly List<Feature> Children = new List<Feature>();
        internal readonly string TypeName;
        internal object Specific;
        internal bool Suppressed;

        internal Feature(ModelDoc2 doc, Feature owner, string typeName, string name, object specific)
        {
            Doc = doc; Owner = owner; TypeName = typeName; Name = name; Specific = specific;
        }

        public string Name { get; set; }
        public string GetTypeName() => TypeName;
        public string GetTypeName2() => TypeName;
        public object GetSpecificFeature2() => Specific;
        public object GetFirstSubFeature() => Children.FirstOrDefault();
        public object GetNextSubFeature() => Owner == null ? null : Next(Owner.Children);
        public object GetNextFeature() => Owner == null ? Next(Doc.Features) : null;
        public object GetOwnerFeature() => Owner;
        public bool Select2(bool Append, int Mark) => Doc.Selection.Select(this, Append, Mark);

        internal Feature MoveTo(Feature owner) { Owner = owner; return this; }

        Feature Next(List<Feature> siblings)
        {
            int i = siblings.IndexOf(this);
            return i >= 0 && i + 1 < siblings.Count ? siblings[i + 1] : null;
        }

        internal IEnumerable<Feature> SelfAndDescendants() => new[] { this }.Concat(Children.SelectMany(c => c.SelfAndDescendants()));
    }

    /// <summary>A named set of typed parameters; instances can be made only once it is registered.</summary>
    public partial class AttributeDef
    {
        internal readonly string Name;
        internal readonly Dictionary<string, int> ParameterTypes = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
        internal bool Registered;

        internal AttributeDef(string name) { Name = name; }

        public bool AddParameter(string NameIn, int Type, double DefaultValue, int Options)
        {
            if (Registered || ParameterTypes.ContainsKey(NameIn)) return false;
            ParameterTypes[NameIn] = Type;
            return true;
        }

        public bool Register()
        {
            if (Registered) return false;
            Registered = true;
            return true;
        }

        /// <summary>
        /// Makes an attribute on the owner: a feature's attribute stands as its sub-feature, any
        /// other owner's at the top of the tree. Null when unregistered or the name is taken.
        /// </summary>
        public Attribute CreateInstance5(ModelDoc2 OwnerDoc, object OwnerObj, string NameIn, int Options, int ConfigurationOption)
        {
            if (!Registered || OwnerDoc.FindFeature(NameIn) != null) return null;
            var attribute = new Attribute(this, OwnerObj);
            attribute.Feature = OwnerDoc.AddFeature(OwnerObj as Feature, "Attribute", NameIn, attribute);
            return attribute;
        }
    }

    public partial class Attribute
    {
        internal readonly AttributeDef Definition;
        internal readonly object Entity;
        internal readonly Dictionary<string, Parameter> Parameters = new Dictionary<string, Parameter>(StringComparer.OrdinalIgnoreCase);
        internal Feature Feature;

        internal Attribute(AttributeDef definition, object entity)
        {
            Definition = definition; Entity = entity;
            foreach (var p in definition.ParameterTypes) Parameters[p.Key] = new Parameter(p.Value);
        }

        public object GetParameter(string NameIn)
        {
            Parameter parameter;
            return Parameters.TryGetValue(NameIn, out parameter) ? parameter : null;
        }

        public string GetName() => Feature.Name;
        public object GetEntity() => Entity;
        public object GetDefinition() => Definition;

        public bool Delete(bool WhatToNotify)
        {
            var siblings = Feature.Owner == null ? Feature.Doc.Features : Feature.Owner.Children;
            return siblings.Remove(Feature);
        }
    }

    /// <summary>One attribute parameter; numbers and text share one stored value.</summary>
    public partial class Parameter
    {
        internal readonly int Type;
        internal string Value = "";

        internal Parameter(int type) { Type = type; }

        public string GetStringValue() => Value;
        public double GetDoubleValue() { double d; return double.TryParse(Value, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out d) ? d : 0; }
        public bool SetStringValue2(string StringValue, int ConfigurationOption, string ConfigurationName) { Value = StringValue ?? ""; return true; }
        public bool SetDoubleValue2(double DoubleValue, int ConfigurationOption, string ConfigurationName = "") { Value = DoubleValue.ToString("R", System.Globalization.CultureInfo.InvariantCulture); return true; }
    }

    public partial class Sketch
    {
        internal readonly List<SketchPoint> Points = new List<SketchPoint>();
        internal readonly List<SketchSegment> Segments = new List<SketchSegment>();

        internal SketchPoint AddPoint(double x, double y, double z)
        {
            var point = new SketchPoint { X = x, Y = y, Z = z, Sketch = this };
            Points.Add(point);
            return point;
        }

        public object GetSketchSegments() => Segments.Cast<object>().ToArray();

        public int GetSketchPointsCount2() => Points.Count;
        public object GetSketchPoints2() => Points.Cast<object>().ToArray();
    }

    public partial class SketchPoint
    {
        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }
        public bool SetCoords(double X, double Y, double Z) { this.X = X; this.Y = Y; this.Z = Z; return true; }
    }
}
