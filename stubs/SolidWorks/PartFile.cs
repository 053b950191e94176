// Stand-in's own plain text format for a part document: one line a feature, indented one space a
// level; fields are tab-separated: type, name, then key=value pairs (an attribute's definition and
// parameters, a sketch's placement, points and segments, a plane's point and normal, an axis's two points,
// dimensions, a colour, a suppressed and a hidden flag); custom
// properties stand first as "property", name, value.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace SolidWorks.Interop.sldworks
{
    internal static class PartFile
    {
        static readonly CultureInfo Invariant = CultureInfo.InvariantCulture;

        public static void Write(ModelDoc2 doc, string path)
        {
            var lines = new List<string> { "; SolidWorks stand-in part " + doc.Title };
            lines.AddRange(doc.CustomProperties.Select(p => "property\t" + Escape(p.Key) + "\t" + Escape(p.Value)));
            foreach (var feature in doc.Features) WriteFeature(feature, 0, lines);
            File.WriteAllLines(path, lines);
        }

        static void WriteFeature(Feature feature, int depth, List<string> lines)
        {
            var fields = new List<string> { new string(' ', depth) + feature.TypeName, Escape(feature.Name) };
            if (feature.Suppressed) fields.Add("suppressed=1");
            if (feature.Hidden) fields.Add("hidden=1");
            var attribute = feature.Specific as Attribute;
            if (attribute != null)
            {
                fields.Add("definition=" + Escape(attribute.Definition.Name));
                fields.AddRange(attribute.Parameters.Select(p => "param." + Escape(p.Key) + "=" + p.Value.Type + ":" + Escape(p.Value.Value)));
            }
            var sketch = feature.Specific as Sketch;
            if (sketch != null)
                fields.AddRange(sketch.Points.Select(p => string.Format(Invariant, "point={0:R},{1:R},{2:R}", p.X, p.Y, p.Z)));
            if (sketch != null && !sketch.SketchToModel.Data.SequenceEqual(new MathTransform().Data))
                fields.Add("transform=" + string.Join(",", sketch.SketchToModel.Data.Take(13).Select(v => v.ToString("R", Invariant))));
            if (sketch != null)
                fields.AddRange(sketch.Segments.Select(g => "segment=" + string.Join(",", new[] { g.Start, g.End, (g as SketchArc)?.Center }.Where(p => p != null).Select(p => sketch.Points.IndexOf(p))) + (g.ConstructionGeometry ? ",c" : "")));
            var plane = feature.Specific as RefPlane;
            if (plane != null) fields.Add("plane=" + string.Join(",", plane.Origin.Concat(plane.Normal).Select(v => v.ToString("R", Invariant))));
            var axis = feature.Specific as RefAxis;
            if (axis?.Points != null) fields.Add("axis=" + string.Join(",", axis.Points.SelectMany(p => p).Select(v => v.ToString("R", Invariant))));
            fields.AddRange(feature.Dimensions.Select(d => string.Format(Invariant, "dim.{0}={1:R}", Escape(d.Name), d.SystemValue)));
            // Only the first three material values, the colour, are written, and Read fills the
            // other values with fixed numbers, so any other material values set on a feature are
            // lost when the part is saved and reopened here, whereas a SolidWorks part file keeps
            // them.
            if (feature.MaterialPropertyValues != null) fields.Add("color=" + string.Join(",", feature.MaterialPropertyValues.Take(3).Select(v => v.ToString("R", Invariant))));
            lines.Add(string.Join("\t", fields));
            foreach (var child in feature.Children) WriteFeature(child, depth + 1, lines);
        }

        public static void Read(ModelDoc2 doc, string path)
        {
            doc.PathName = path;
            doc.Title = Path.GetFileNameWithoutExtension(path);
            doc.Features.Clear();
            var owners = new List<Feature>();
            foreach (var line in File.ReadAllLines(path))
            {
                if (line.Trim() == "" || line.StartsWith(";")) continue;
                var fields = line.TrimStart(' ').Split('\t');
                if (fields[0] == "property") { doc.CustomProperties[Unescape(fields[1])] = Unescape(fields[2]); continue; }
                int depth = line.Length - line.TrimStart(' ').Length;
                var pairs = fields.Skip(2).Select(f => f.Split(new[] { '=' }, 2)).ToList();
                var feature = doc.AddFeature(depth > 0 ? owners[depth - 1] : null, fields[0], Unescape(fields[1]), null);
                feature.Suppressed = pairs.Any(p => p[0] == "suppressed");
                feature.Hidden = pairs.Any(p => p[0] == "hidden");
                foreach (var d in pairs.Where(p => p[0].StartsWith("dim.")))
                    feature.Dimensions.Add(new Dimension { Owner = feature, Name = Unescape(d[0].Substring(4)), SystemValue = double.Parse(d[1], Invariant) });
                var color = pairs.Where(p => p[0] == "color").Select(p => p[1].Split(',').Select(v => double.Parse(v, Invariant))).FirstOrDefault();
                if (color != null) feature.MaterialPropertyValues = color.Concat(new double[] { 1, 1, 0.5, 0.4, 0, 0 }).ToArray();
                var definitionName = pairs.Where(p => p[0] == "definition").Select(p => Unescape(p[1])).FirstOrDefault();
                if (definitionName != null) feature.Specific = ReadAttribute(doc, feature, definitionName, pairs);
                var points = pairs.Where(p => p[0] == "point").ToList();
                if (points.Count > 0 || fields[0].Contains("Profile"))
                {
                    var sketch = new Sketch { Feature = feature };
                    var transform = pairs.Where(p => p[0] == "transform").Select(p => p[1].Split(',').Select(v => double.Parse(v, Invariant))).FirstOrDefault();
                    if (transform != null) sketch.SketchToModel.Data = transform.Concat(new double[] { 0, 0, 0 }).ToArray();
                    foreach (var p in points)
                    {
                        var xyz = p[1].Split(',').Select(v => double.Parse(v, Invariant)).ToArray();
                        sketch.AddPoint(xyz[0], xyz[1], xyz[2]);
                    }
                    foreach (var g in pairs.Where(p => p[0] == "segment").Select(p => p[1].Split(',')))
                    {
                        var ends = g.Where(v => v != "c").Select(v => sketch.Points[int.Parse(v)]).ToList();
                        SketchSegment segment = ends.Count == 3 ? (SketchSegment)new SketchArc { Center = ends[2], SegmentType = (int)swconst.swSketchSegments_e.swSketchARC } : new SketchLine();
                        segment.Sketch = sketch; segment.Start = ends[0]; segment.End = ends[1]; segment.ConstructionGeometry = g.Contains("c");
                        sketch.Segments.Add(segment);
                    }
                    feature.Specific = sketch;
                }
                var geometry = pairs.Where(p => p[0] == "plane" || p[0] == "axis").Select(p => p[1].Split(',').Select(v => double.Parse(v, Invariant)).ToArray()).FirstOrDefault();
                if (fields[0] == "RefPlane") feature.Specific = new RefPlane { Feature = feature, Origin = geometry?.Take(3).ToArray() ?? new double[3], Normal = geometry?.Skip(3).ToArray() ?? new double[] { 0, 0, 1 } };
                if (fields[0] == "RefAxis") feature.Specific = new RefAxis { Feature = feature, Points = geometry == null ? null : new[] { geometry.Take(3).ToArray(), geometry.Skip(3).ToArray() } };
                if (owners.Count > depth) owners.RemoveRange(depth, owners.Count - depth);
                owners.Add(feature);
            }
            // A part always holds the standard planes: a file written without them gets them.
            if (!doc.Features.Any(f => f.TypeName == "RefPlane")) doc.AddStandardPlanes();
        }

        static Attribute ReadAttribute(ModelDoc2 doc, Feature feature, string definitionName, List<string[]> pairs)
        {
            var parameters = pairs.Where(p => p[0].StartsWith("param.")).Select(p => new { Name = Unescape(p[0].Substring(6)), Type = int.Parse(p[1].Split(':')[0]), Value = Unescape(p[1].Substring(p[1].IndexOf(':') + 1)) }).ToList();
            var definition = (AttributeDef)doc.App.DefineAttribute(definitionName);
            if (!definition.Registered)
            {
                foreach (var p in parameters) definition.AddParameter(p.Name, p.Type, 0, 0);
                definition.Register();
            }
            var attribute = new Attribute(definition, feature.Owner) { Feature = feature };
            foreach (var p in parameters)
                if (attribute.Parameters.ContainsKey(p.Name)) attribute.Parameters[p.Name].Value = p.Value;
            return attribute;
        }

        static string Escape(string value) => (value ?? "").Replace("\\", "\\\\").Replace("\t", "\\t").Replace("\r", "\\r").Replace("\n", "\\n").Replace("=", "\\e");

        static string Unescape(string value)
        {
            var text = new System.Text.StringBuilder();
            for (int i = 0; i < value.Length; i++)
            {
                if (value[i] != '\\' || i + 1 == value.Length) { text.Append(value[i]); continue; }
                char c = value[++i];
                text.Append(c == 't' ? '\t' : c == 'r' ? '\r' : c == 'n' ? '\n' : c == 'e' ? '=' : c);
            }
            return text.ToString();
        }
    }
}
