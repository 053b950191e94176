// Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.EditorInput): the editor's prompts, answered
// by the typed lines of the host (points as x,y[,z], keywords by name or unique start, numbers,
// entities by handle, selections by handles or ALL ended by an empty line, ^C to cancel), selection
// computed over the database, and jigs driven by the same input. Not Autodesk's code.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.EditorInput
{
    public enum PromptStatus { None = 5000, Modeless = 5027, Other = 5028, OK = 5100, Keyword = -5005, Cancel = -5002, Error = -5001 }
    public enum SamplerStatus { OK = 0, NoChange = 1, Cancel = 2 }

    [Flags]
    public enum UserInputControls
    {
        Accept3dCoordinates = 0x80, NullResponseAccepted = 0x20, NoZeroResponseAccepted = 0x02,
        NoNegativeResponseAccepted = 0x04, AcceptOtherInputString = 0x800, GovernedByOrthoMode = 0x1000,
    }

    public class PromptResult
    {
        public PromptStatus Status { get; internal set; }
        public string StringResult { get; internal set; } = "";
        internal PromptResult() { }
        internal PromptResult(PromptStatus status, string text) { Status = status; StringResult = text ?? ""; }
    }

    public class PromptPointResult : PromptResult { public Point3d Value { get; internal set; } }
    public class PromptDoubleResult : PromptResult { public double Value { get; internal set; } }
    public class PromptIntegerResult : PromptResult { public int Value { get; internal set; } }
    public class PromptEntityResult : PromptResult
    {
        public ObjectId ObjectId { get; internal set; }
        public Point3d PickedPoint { get; internal set; }
    }
    public class PromptSelectionResult : PromptResult { public SelectionSet Value { get; internal set; } }

    public sealed class Keyword
    {
        public string GlobalName { get; }
        public string LocalName { get; }
        public string DisplayName { get; }
        internal Keyword(string global, string local, string display) { GlobalName = global; LocalName = local; DisplayName = display; }
    }

    public class KeywordCollection : IEnumerable
    {
        private readonly List<Keyword> items = new List<Keyword>();
        public string Default { get; set; }
        public int Count => items.Count;
        public Keyword this[int index] => items[index];
        public void Add(string globalName) => Add(globalName, globalName, globalName);
        public void Add(string globalName, string localName) => Add(globalName, localName, localName);
        public void Add(string globalName, string localName, string displayName) => items.Add(new Keyword(globalName, localName, displayName));
        public void Clear() => items.Clear();
        public IEnumerator GetEnumerator() => items.GetEnumerator();
        public string GetDisplayString(bool showNoDefault) =>
            items.Count == 0 ? "" : " [" + string.Join("/", items.Select(k => k.DisplayName)) + "]" + (Default != null && !showNoDefault ? " <" + Default + ">" : "");

        /// <summary>The keyword typed in full or by a start that only one keyword has.</summary>
        internal Keyword Match(string text)
        {
            var exact = items.FirstOrDefault(k => string.Equals(k.LocalName, text, StringComparison.OrdinalIgnoreCase) || string.Equals(k.GlobalName, text, StringComparison.OrdinalIgnoreCase));
            if (exact != null) return exact;
            var starts = items.Where(k => k.LocalName.StartsWith(text, StringComparison.OrdinalIgnoreCase)).ToList();
            return starts.Count == 1 ? starts[0] : null;
        }
    }

    public abstract class PromptOptions
    {
        public string Message { get; set; } = "";
        public KeywordCollection Keywords { get; } = new KeywordCollection();
        public bool AppendKeywordsToMessage { get; set; } = true;
        protected PromptOptions(string message) { Message = message ?? ""; }
        internal virtual bool Nullable => false;
        internal string Text => Message.TrimStart('\n') + (AppendKeywordsToMessage ? Keywords.GetDisplayString(false) : "") + (Message.TrimEnd().EndsWith(":") && Keywords.Count == 0 ? "" : ": ");
    }

    public class PromptPointOptions : PromptOptions
    {
        public PromptPointOptions(string message) : base(message) { }
        public bool AllowNone { get; set; }
        public Point3d BasePoint { get; set; }
        public bool UseBasePoint { get; set; }
        public bool UseDashedLine { get; set; }
        internal override bool Nullable => AllowNone;
    }

    public class PromptKeywordOptions : PromptOptions
    {
        public PromptKeywordOptions(string message) : base(message) { }
        public PromptKeywordOptions(string messageAndKeywords, string globalKeywords) : base(messageAndKeywords)
        {
            foreach (var k in globalKeywords.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)) Keywords.Add(k);
        }
        public bool AllowNone { get; set; }
        public bool AllowArbitraryInput { get; set; }
        internal override bool Nullable => AllowNone;
    }

    public class PromptStringOptions : PromptOptions
    {
        public PromptStringOptions(string message) : base(message) { }
        /// <summary>
        /// No code here reads this flag, so a typed line with spaces is always returned whole; in
        /// AutoCAD, without AllowSpaces, a space ends the string input.
        /// </summary>
        public bool AllowSpaces { get; set; }
        public string DefaultValue { get; set; } = "";
        public bool UseDefaultValue { get; set; }
        internal override bool Nullable => true;
    }

    public class PromptDoubleOptions : PromptOptions
    {
        public PromptDoubleOptions(string message) : base(message) { }
        public bool AllowNone { get; set; }
        public bool AllowNegative { get; set; } = true;
        public bool AllowZero { get; set; } = true;
        public double DefaultValue { get; set; }
        public bool UseDefaultValue { get; set; }
        internal override bool Nullable => AllowNone || UseDefaultValue;
    }

    public class PromptIntegerOptions : PromptOptions
    {
        public PromptIntegerOptions(string message) : base(message) { }
        public bool AllowNone { get; set; }
        public bool AllowNegative { get; set; } = true;
        public bool AllowZero { get; set; } = true;
        public int DefaultValue { get; set; }
        public bool UseDefaultValue { get; set; }
        public int LowerLimit { get; set; } = int.MinValue;
        public int UpperLimit { get; set; } = int.MaxValue;
        internal override bool Nullable => AllowNone || UseDefaultValue;
    }

    public class PromptEntityOptions : PromptOptions
    {
        internal readonly List<KeyValuePair<Type, bool>> Allowed = new List<KeyValuePair<Type, bool>>();
        internal string Reject = "Invalid selection.";
        public PromptEntityOptions(string message) : base(message) { }
        public bool AllowNone { get; set; }
        public void SetRejectMessage(string message) => Reject = message;
        /// <summary>
        /// This stub accepts the call even when SetRejectMessage has not been called, using its
        /// built-in reject text; AutoCAD throws if no reject message was set first.
        /// </summary>
        public void AddAllowedClass(Type type, bool exactMatch) => Allowed.Add(new KeyValuePair<Type, bool>(type, exactMatch));
        internal override bool Nullable => AllowNone;
    }

    public partial class PromptSelectionOptions
    {
        public string MessageForAdding { get; set; } = "Select objects";
        public bool SingleOnly { get; set; }
        public bool AllowDuplicates { get; set; }
    }

    public sealed class SelectionFilter
    {
        internal TypedValue[] Values { get; }
        public SelectionFilter(TypedValue[] value) { Values = value; }
    }

    public partial class SelectedObject
    {
        public ObjectId ObjectId { get; }
        internal SelectedObject(ObjectId id, SelectionMethod method = SelectionMethod.NonGraphical) { ObjectId = id; SelectionMethod = method; }
    }

    public class SelectionSet : IEnumerable
    {
        private readonly List<ObjectId> ids;
        internal SelectionMethod Method; // how the objects were selected: picked on the screen, or not
        internal SelectionSet(IEnumerable<ObjectId> ids) { this.ids = ids.Distinct().ToList(); }
        public int Count => ids.Count;
        public SelectedObject this[int index] => new SelectedObject(ids[index], Method);
        public ObjectId[] GetObjectIds() => ids.ToArray();
        public IEnumerator GetEnumerator() => ids.Select(i => new SelectedObject(i, Method)).ToList().GetEnumerator();
        public static SelectionSet FromObjectIds(ObjectId[] ids) => new SelectionSet(ids);
    }

    public partial class Editor
    {
        private readonly Document document;
        private List<ObjectId> implied = new List<ObjectId>();
        internal Editor(Document document) { this.document = document; }
        public Document Document => document;
        public Matrix3d CurrentUserCoordinateSystem { get; set; } = Matrix3d.Identity;

        public void WriteMessage(string message, params object[] parameter) =>
            CommandLine.Write(parameter == null || parameter.Length == 0 ? message : string.Format(message, parameter));

        /// <summary>
        /// AutoCAD redraws the display here, but this stub's body is empty, so the call does
        /// nothing.
        /// </summary>
        public void UpdateScreen() { }
        /// <summary>
        /// AutoCAD regenerates the drawing here, but this stub's body is empty, so the call does
        /// nothing.
        /// </summary>
        public void Regen() { }

        /// <summary>The stand-in's screen: one pixel is one drawing unit, Y grows downwards.</summary>
        public Point3d PointToWorld(System.Windows.Point pt) => new Point3d(pt.X, -pt.Y, 0).TransformBy(CurrentUserCoordinateSystem);
        /// <summary>
        /// The viewport number is ignored in this stub, so every viewport maps a point the same
        /// way; AutoCAD uses the given viewport's view.
        /// </summary>
        public Point3d PointToWorld(System.Windows.Point pt, int viewportNumber) => PointToWorld(pt);
        /// <summary>
        /// The point is ignored in this stub and the current CVPORT value comes back, whereas
        /// AutoCAD gives the number of the viewport under that screen point.
        /// </summary>
        public int GetViewportNumber(System.Windows.Point point) => Convert.ToInt32(ApplicationServices.Core.Application.GetSystemVariable("CVPORT"));

        /// <summary>Reads one answer: OK with the text, Keyword, None on an empty line where that is
        /// allowed, else the default keyword (else it asks again), Cancel on ^C or the end of the input.</summary>
        internal static PromptResult Ask(PromptOptions options)
        {
            while (true)
            {
                var line = CommandLine.ReadAnswer(options.Text);
                if (line == null || line == CommandLine.Cancel) { CommandLine.Write("*Cancel*\n"); CommandLine.Cancelled = true; return new PromptResult(PromptStatus.Cancel, ""); }
                if (line.Length == 0)
                {
                    if (options.Nullable) return new PromptResult(PromptStatus.None, "");
                    if (options.Keywords.Default != null)
                        return new PromptResult(options is PromptKeywordOptions ? PromptStatus.OK : PromptStatus.Keyword, options.Keywords.Default);
                    continue;
                }
                var keyword = options.Keywords.Match(line);
                if (keyword != null) return new PromptResult(options is PromptKeywordOptions ? PromptStatus.OK : PromptStatus.Keyword, keyword.GlobalName);
                return new PromptResult(PromptStatus.OK, line);
            }
        }

        private static PromptResult Invalid(string message) { CommandLine.Write(message + "\n"); return new PromptResult(PromptStatus.Error, ""); }

        internal static bool TryPoint(string text, out Point3d point)
        {
            point = Point3d.Origin;
            var parts = text.Split(',');
            if (parts.Length < 2 || parts.Length > 3) return false;
            var v = new double[3];
            for (int i = 0; i < parts.Length; i++)
                if (!double.TryParse(parts[i], NumberStyles.Float, CultureInfo.InvariantCulture, out v[i])) return false;
            point = new Point3d(v[0], v[1], v[2]);
            return true;
        }

        public PromptPointResult GetPoint(string message) => GetPoint(new PromptPointOptions(message));
        public PromptPointResult GetPoint(PromptPointOptions options) => AskPoint(options);

        internal static PromptPointResult AskPoint(PromptOptions options)
        {
            var r = Ask(options);
            var result = new PromptPointResult { Status = r.Status, StringResult = r.StringResult };
            if (r.Status != PromptStatus.OK) return result;
            if (!TryPoint(r.StringResult, out var p)) { Invalid("Invalid point."); result.Status = PromptStatus.Error; return result; }
            result.Value = p;
            return result;
        }

        public PromptResult GetString(string message) => GetString(new PromptStringOptions(message));
        public PromptResult GetString(PromptStringOptions options)
        {
            var r = Ask(options);
            if (r.Status == PromptStatus.None) return new PromptResult(PromptStatus.OK, options.UseDefaultValue ? options.DefaultValue : "");
            return r;
        }

        public PromptResult GetKeywords(string message, params string[] globalKeywords)
        {
            var o = new PromptKeywordOptions(message);
            foreach (var k in globalKeywords) o.Keywords.Add(k);
            return GetKeywords(o);
        }

        public PromptResult GetKeywords(PromptKeywordOptions options)
        {
            var r = Ask(options);
            if (r.Status == PromptStatus.OK && options.Keywords.Match(r.StringResult) == null && !options.AllowArbitraryInput)
                return Invalid("Invalid option keyword.");
            return r;
        }

        public PromptDoubleResult GetDouble(string message) => GetDouble(new PromptDoubleOptions(message));
        public PromptDoubleResult GetDouble(PromptDoubleOptions options)
        {
            var r = Ask(options);
            var result = new PromptDoubleResult { Status = r.Status, StringResult = r.StringResult, Value = options.DefaultValue };
            if (r.Status == PromptStatus.None && options.UseDefaultValue) result.Status = PromptStatus.OK;
            if (r.Status != PromptStatus.OK) return result;
            if (!double.TryParse(r.StringResult, NumberStyles.Float, CultureInfo.InvariantCulture, out var d)) { Invalid("Requires numeric value."); result.Status = PromptStatus.Error; return result; }
            if ((d < 0 && !options.AllowNegative) || (d == 0 && !options.AllowZero)) { Invalid("Value out of range."); result.Status = PromptStatus.Error; return result; }
            result.Value = d;
            return result;
        }

        public PromptIntegerResult GetInteger(string message) => GetInteger(new PromptIntegerOptions(message));
        public PromptIntegerResult GetInteger(PromptIntegerOptions options)
        {
            var r = Ask(options);
            var result = new PromptIntegerResult { Status = r.Status, StringResult = r.StringResult, Value = options.DefaultValue };
            if (r.Status == PromptStatus.None && options.UseDefaultValue) result.Status = PromptStatus.OK;
            if (r.Status != PromptStatus.OK) return result;
            if (!int.TryParse(r.StringResult, NumberStyles.Integer, CultureInfo.InvariantCulture, out var i)) { Invalid("Requires an integer value."); result.Status = PromptStatus.Error; return result; }
            if ((i < 0 && !options.AllowNegative) || (i == 0 && !options.AllowZero) || i < options.LowerLimit || i > options.UpperLimit) { Invalid("Value out of range."); result.Status = PromptStatus.Error; return result; }
            result.Value = i;
            return result;
        }

        /// <summary>Entities of the current space (the model space), in drawing order.</summary>
        private IEnumerable<ObjectId> SpaceEntities() => document.Database.ModelSpaceRecord.Live;

        private ObjectId ParseEntity(string text)
        {
            if (!long.TryParse(text, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out var h)) return ObjectId.Null;
            var id = SpaceEntities().FirstOrDefault(i => i.Handle.Value == h);
            return id;
        }

        /// <summary>An entity by its handle, optionally followed by the picked point.</summary>
        public PromptEntityResult GetEntity(string message) => GetEntity(new PromptEntityOptions(message));
        public PromptEntityResult GetEntity(PromptEntityOptions options)
        {
            var r = Ask(options);
            var result = new PromptEntityResult { Status = r.Status, StringResult = r.StringResult };
            if (r.Status != PromptStatus.OK) return result;
            var words = r.StringResult.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            var id = ParseEntity(words[0]);
            if (id.IsNull) { Invalid("*Invalid selection*"); result.Status = PromptStatus.Error; return result; }
            var type = id.Target.GetType();
            if (options.Allowed.Count > 0 && !options.Allowed.Any(a => a.Value ? type == a.Key : a.Key.IsAssignableFrom(type)))
            { Invalid(options.Reject); result.Status = PromptStatus.Error; return result; }
            result.ObjectId = id;
            if (words.Length > 1 && TryPoint(words[1], out var p)) result.PickedPoint = p;
            else { var e = ((Entity)id.Target).GeometricExtents; result.PickedPoint = new Point3d((e.MinPoint.X + e.MaxPoint.X) / 2, (e.MinPoint.Y + e.MaxPoint.Y) / 2, (e.MinPoint.Z + e.MaxPoint.Z) / 2); }
            return result;
        }

        private static readonly Dictionary<string, string> dxfNames = new Dictionary<string, string>
        {
            { "Line", "LINE" }, { "DBText", "TEXT" }, { "MText", "MTEXT" }, { "BlockReference", "INSERT" },
            { "AttributeDefinition", "ATTDEF" }, { "AttributeReference", "ATTRIB" }, { "Circle", "CIRCLE" },
            { "Arc", "ARC" }, { "Polyline", "LWPOLYLINE" }, { "Hatch", "HATCH" }, { "Table", "ACAD_TABLE" },
            { "DBPoint", "POINT" }, { "Ellipse", "ELLIPSE" }, { "Polyline2d", "POLYLINE" },
        };

        internal static string DxfName(Type type) => dxfNames.TryGetValue(type.Name, out var n) ? n : type.Name.ToUpperInvariant();

        private static bool Like(string value, object pattern) =>
            Convert.ToString(pattern).Split(',').Any(p => Regex.IsMatch(value ?? "", "^" + Regex.Escape(p.Trim()).Replace("\\*", ".*").Replace("\\?", ".") + "$", RegexOptions.IgnoreCase));

        /// <summary>Type (0), block name (2) and layer (8), with comma lists and * and ? wildcards;
        /// values are ANDed, those between -4 "&lt;OR" and "OR&gt;" ORed.</summary>
        private static bool Passes(ObjectId id, SelectionFilter filter)
        {
            if (filter == null) return true;
            var e = (Entity)id.Target;
            var outer = new Stack<List<bool>>();
            var group = new List<bool>();
            foreach (var tv in filter.Values)
            {
                // Only OR> gives an OR result; every other closing operator ANDs its group, so
                // <NOT and <XOR groups behave like <AND here, unlike AutoCAD.
                var op = tv.TypeCode == -4 ? Convert.ToString(tv.Value).Trim().ToUpperInvariant() : null;
                if (op == null) group.Add(Passes(e, tv));
                else if (op.StartsWith("<")) { outer.Push(group); group = new List<bool>(); }
                else { var r = op == "OR>" ? group.Any(b => b) : group.All(b => b); group = outer.Pop(); group.Add(r); }
            }
            return group.All(b => b);
        }

        private static bool Passes(Entity e, TypedValue tv)
        {
            switch (tv.TypeCode)
            {
                // Codes other than 0, 2, 8 and 1001 fall to the default case and pass every
                // entity, so filters on colour, layout or other group codes select everything in
                // this stub, whereas AutoCAD applies them.
                case 0: return Like(dxfNames.TryGetValue(e.GetType().Name, out var n) ? n : e.GetType().Name.ToUpperInvariant(), tv.Value);
                case 2: return e is BlockReference br && Like(br.Name, tv.Value);
                case 8: return Like(e.Layer, tv.Value);
                case 1001: return e.XData != null && e.XData.AsArray().Any(x => x.TypeCode == 1001 && Like(Convert.ToString(x.Value), tv.Value));
                default: return true;
            }
        }

        private static PromptSelectionResult Selection(IEnumerable<ObjectId> ids)
        {
            var set = new SelectionSet(ids);
            return new PromptSelectionResult { Status = set.Count > 0 ? PromptStatus.OK : PromptStatus.Error, Value = set.Count > 0 ? set : null };
        }

        public PromptSelectionResult SelectAll() => SelectAll(null);
        public PromptSelectionResult SelectAll(SelectionFilter filter) => Selection(SpaceEntities().Where(i => Passes(i, filter)));

        public PromptSelectionResult SelectImplied()
        {
            var result = Selection(implied.Where(i => i.IsValid && !i.IsErased));
            if (result.Value != null && picked) result.Value.Method = SelectionMethod.PickPoint;
            return result;
        }

        /// <summary>The pick-first set as the user picks it on the screen (the host's PICK line).</summary>
        internal void Pick(ObjectId[] ids)
        {
            SetImpliedSelection(ids);
            picked = true;
        }
        private bool picked;

        public void SetImpliedSelection(ObjectId[] selectedObjects)
        {
            picked = false;
            var before = implied;
            implied = (selectedObjects ?? new ObjectId[0]).ToList();
            if (!before.SequenceEqual(implied)) document.RaiseImpliedSelectionChanged();
        }
        public void SetImpliedSelection(SelectionSet selectionSet) => SetImpliedSelection(selectionSet?.GetObjectIds());

        public PromptSelectionResult GetSelection() => GetSelection(new PromptSelectionOptions(), null);
        public PromptSelectionResult GetSelection(SelectionFilter filter) => GetSelection(new PromptSelectionOptions(), filter);
        public PromptSelectionResult GetSelection(PromptSelectionOptions options) => GetSelection(options, null);

        /// <summary>Lines of handles or ALL, until an empty line (or the first line when SingleOnly).</summary>
        public PromptSelectionResult GetSelection(PromptSelectionOptions options, SelectionFilter filter)
        {
            var chosen = new List<ObjectId>();
            while (true)
            {
                var line = CommandLine.ReadAnswer(options.MessageForAdding.TrimStart('\n') + ": ");
                if (line == null || line == CommandLine.Cancel) { CommandLine.Write("*Cancel*\n"); CommandLine.Cancelled = true; return new PromptSelectionResult { Status = PromptStatus.Cancel }; }
                if (line.Length == 0) break;
                var found = line.Equals("ALL", StringComparison.OrdinalIgnoreCase)
                    ? SpaceEntities().ToList()
                    : line.Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries).Select(ParseEntity).Where(i => !i.IsNull).ToList();
                found = FilterAdded(found.Where(i => Passes(i, filter)).ToArray()).ToList();
                CommandLine.Write(found.Count + " found\n");
                chosen.AddRange(found);
                if (options.SingleOnly && chosen.Count > 0) break;
            }
            return Selection(chosen);
        }

        /// <summary>Runs the jig's sampler on typed input until it has a point (OK), a keyword, an
        /// empty answer or a cancel; the preview is drawn once the point is taken.</summary>
        public PromptResult Drag(Jig jig)
        {
            var prompts = new JigPrompts();
            // The sampler runs once per Drag call, on one typed answer, and the update runs at
            // most once after it; AutoCAD calls the sampler repeatedly as the cursor moves and
            // updates after each change.
            var status = jig.RunSampler(prompts);
            var r = prompts.Last ?? new PromptResult(PromptStatus.Error, "");
            if (r.Status == PromptStatus.OK && status != SamplerStatus.Cancel) jig.RunUpdate();
            return r;
        }
    }

    public class JigPromptOptions
    {
        public string Message { get; set; } = "";
        public KeywordCollection Keywords { get; } = new KeywordCollection();
        public UserInputControls UserInputControls { get; set; }
    }

    public class JigPromptPointOptions : JigPromptOptions
    {
        public JigPromptPointOptions() { }
        public JigPromptPointOptions(string message) { Message = message; }
        public Point3d BasePoint { get; set; }
        public bool UseBasePoint { get; set; }
    }

    public class JigPrompts
    {
        internal PromptResult Last;
        internal JigPrompts() { }

        public PromptPointResult AcquirePoint(string message) => AcquirePoint(new JigPromptPointOptions(message));
        public PromptPointResult AcquirePoint(JigPromptPointOptions options)
        {
            // Only NullResponseAccepted is carried over; the other UserInputControls flags, such
            // as NoZeroResponseAccepted, are ignored here, and so are BasePoint and UseBasePoint,
            // which AutoCAD honours.
            var o = new PromptPointOptions(options.Message) { AllowNone = (options.UserInputControls & UserInputControls.NullResponseAccepted) != 0 };
            foreach (Keyword k in options.Keywords) o.Keywords.Add(k.GlobalName, k.LocalName, k.DisplayName);
            o.Keywords.Default = options.Keywords.Default;
            var r = Editor.AskPoint(o);
            Last = r;
            return r;
        }
    }

    public abstract class Jig
    {
        protected abstract SamplerStatus Sampler(JigPrompts prompts);
        internal SamplerStatus RunSampler(JigPrompts prompts) => Sampler(prompts);
        internal abstract void RunUpdate();
    }

    public abstract class DrawJig : Jig
    {
        protected abstract bool WorldDraw(GraphicsInterface.WorldDraw draw);
        /// <summary>
        /// A fresh WorldDraw is drawn once, after the point is taken, and the return value is
        /// dropped; AutoCAD redraws the preview each time the sampler reports a change.
        /// </summary>
        internal override void RunUpdate() => WorldDraw(new GraphicsInterface.WorldDraw());
    }

    public abstract class EntityJig : Jig
    {
        protected EntityJig(Entity entity) { Entity = entity; }
        protected Entity Entity { get; }
        protected abstract bool Update();
        internal override void RunUpdate() => Update();
    }
}
