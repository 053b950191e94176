// Stand-in for the AutoCAD .NET API: the stand-in's own drawing file format (no DWG). A plain text
// file: the first line "StandInDrawing 1", then a "Database" line with the table ids and INSBASE,
// then one line per object: handle, type, owner handle and name=value fields, tab-separated, with
// backslash, tab and line breaks escaped. Not Autodesk's code.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// Saves and loads a Database only in this text format, so Read throws BadDwgFile on a DWG file
    /// written by AutoCAD, which AutoCAD's own Database opens.
    /// </summary>
    internal static class DrawingFile
    {
        private const string Magic = "StandInDrawing 1";

        private static string Escape(string s) =>
            s.Replace("\\", "\\\\").Replace("\t", "\\t").Replace("\n", "\\n").Replace("\r", "\\r");

        private static string Unescape(string s)
        {
            var sb = new StringBuilder();
            for (int i = 0; i < s.Length; i++)
            {
                if (s[i] != '\\' || i + 1 == s.Length) { sb.Append(s[i]); continue; }
                char c = s[++i];
                sb.Append(c == 't' ? '\t' : c == 'n' ? '\n' : c == 'r' ? '\r' : c);
            }
            return sb.ToString();
        }

        private static string Line(IEnumerable<string> head, FieldWriter w) =>
            string.Join("\t", head.Concat(w.Items.Select(kv => kv.Key + "=" + Escape(kv.Value))));

        internal static void Write(Database db, string path)
        {
            var head = new FieldWriter();
            head.Id("BlockTable", db.BlockTableId); head.Id("LayerTable", db.LayerTableId);
            head.Id("TextStyleTable", db.TextStyleTableId); head.Id("LinetypeTable", db.LinetypeTableId);
            head.Id("RegAppTable", db.RegAppTableId); head.Id("DimStyleTable", db.DimStyleTableId);
            head.Id("NamedObjects", db.NamedObjectsDictionaryId); head.Add("Insbase", db.Insbase);
            head.Add("NextHandle", db.NextHandle.ToString("X"));
            var lines = new List<string> { Magic, Line(new[] { "Database" }, head) };
            foreach (var obj in db.AllObjects.Where(o => !Gone(o)).OrderBy(o => o.ObjectId.Handle.Value))
                lines.Add(Line(new[] { obj.Handle.ToString(), obj.GetType().Name, FieldWriter.Hex(obj.OwnerId) }, obj.WriteFields()));
            File.WriteAllLines(path, lines);
        }

        /// <summary>Erased, or owned by an object that is gone.</summary>
        private static bool Gone(DBObject o) => o == null ? false : o.IsErased || (!o.OwnerId.IsNull && (o.OwnerId.Target == null || Gone(o.OwnerId.Target)));

        internal static void Read(Database db, string path)
        {
            var lines = File.ReadAllLines(path);
            if (lines.Length < 2 || lines[0] != Magic) throw new Runtime.Exception(ErrorStatus.BadDwgFile, "Not a stand-in drawing file: " + path);
            foreach (var o in db.AllObjects.ToList()) db.RemoveObject(o);
            var rows = lines.Skip(1).Where(l => l.Length > 0).Select(l => l.Split('\t')).ToList();
            var read = new List<KeyValuePair<DBObject, FieldWriter>>();
            foreach (var cells in rows.Skip(1))
            {
                var type = typeof(DBObject).Assembly.GetType(typeof(DBObject).Namespace + "." + cells[1])
                    ?? throw new Runtime.Exception(ErrorStatus.BadDwgFile, "Unknown object type " + cells[1]);
                var obj = (DBObject)Activator.CreateInstance(type, true);
                long owner = FieldReader.ParseHex(cells[2]);
                db.PlaceObject(obj, FieldReader.ParseHex(cells[0]), owner == 0 ? ObjectId.Null : new ObjectId(db, owner));
                read.Add(new KeyValuePair<DBObject, FieldWriter>(obj, Fields(cells.Skip(3))));
            }
            ObjectId Resolve(long h) => db.Lookup(h) == null ? ObjectId.Null : new ObjectId(db, h);
            foreach (var kv in read) kv.Key.ReadFields(new FieldReader(kv.Value, Resolve, Resolve));
            var dbFields = new FieldReader(Fields(rows[0].Skip(1)), Resolve, Resolve);
            db.BlockTableId = dbFields.Id("BlockTable"); db.LayerTableId = dbFields.Id("LayerTable");
            db.TextStyleTableId = dbFields.Id("TextStyleTable"); db.LinetypeTableId = dbFields.Id("LinetypeTable");
            db.RegAppTableId = dbFields.Id("RegAppTable"); db.DimStyleTableId = dbFields.Id("DimStyleTable");
            db.NamedObjectsDictionaryId = dbFields.Id("NamedObjects"); db.Insbase = dbFields.Pt("Insbase");
            db.NextHandle = Math.Max(db.NextHandle, FieldReader.ParseHex(dbFields.Str("NextHandle", "1")));
        }

        private static FieldWriter Fields(IEnumerable<string> cells)
        {
            var w = new FieldWriter();
            foreach (var c in cells)
            {
                int eq = c.IndexOf('=');
                w.Add(c.Substring(0, eq), Unescape(c.Substring(eq + 1)));
            }
            return w;
        }
    }
}
