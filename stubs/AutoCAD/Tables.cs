// Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices): tables and table styles.
// A Table is an entity holding rows and columns of cells (value, cell style, alignment, text
// height, content color, custom data); rows and columns carry their own size and custom data. Its
// height is the sum of the row heights, which GenerateLayout raises to fit each row's text. A
// TableStyle keeps, per cell style name, a text style, a text height and four margins; it lives in
// the named-objects dictionary's ACAD_TABLESTYLE dictionary. Not Autodesk's code.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum CellAlignment { TopLeft = 1, TopCenter, TopRight, MiddleLeft, MiddleCenter, MiddleRight, BottomLeft, BottomCenter, BottomRight }
    public enum CellMargins { Top = 1, Left = 2, Bottom = 4, Right = 8 }

    public partial class Database
    {
        /// <summary>The ACAD_TABLESTYLE dictionary of the named-objects dictionary, made on first use.</summary>
        public ObjectId TableStyleDictionaryId
        {
            get
            {
                var nod = Get<DBDictionary>(NamedObjectsDictionaryId);
                return nod.Contains("ACAD_TABLESTYLE") ? nod.GetAt("ACAD_TABLESTYLE") : nod.SetAt("ACAD_TABLESTYLE", new DBDictionary());
            }
        }
    }

    /// <summary>Custom data and the other per-item fields, written as one escaped string.</summary>
    internal sealed class TableItem
    {
        internal object Value;
        internal double Size;
        internal string Style;
        internal CellAlignment? Alignment;
        internal double? TextHeight;
        internal Color ContentColor;
        internal Dictionary<string, object> Data = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        private static string Esc(string s) => s.Replace("%", "%25").Replace(";", "%3B").Replace("|", "%7C");
        private static string Unesc(string s) => s.Replace("%7C", "|").Replace("%3B", ";").Replace("%25", "%");

        internal string Encode() => string.Join("|", new[]
        {
            Value == null ? "\u0000" : Esc(Convert.ToString(Value, System.Globalization.CultureInfo.InvariantCulture)),
            FieldWriter.Num(Size), Esc(Style ?? ""), Alignment == null ? "" : ((int)Alignment).ToString(),
            TextHeight == null ? "" : FieldWriter.Num(TextHeight.Value), ContentColor == null ? "" : ContentColor.ToString(),
            string.Join(";", Data.Select(kv => Esc(kv.Key) + "=" + Esc(Convert.ToString(kv.Value, System.Globalization.CultureInfo.InvariantCulture)))),
        });

        /// <summary>
        /// Decoded cell values and custom data come back as strings here, even when they were
        /// written from numbers or other types, whereas AutoCAD keeps a cell value's type when a
        /// drawing is saved and read.
        /// </summary>
        internal static TableItem Decode(string s)
        {
            var p = s.Split('|');
            var item = new TableItem
            {
                Value = p[0] == "\u0000" ? null : Unesc(p[0]),
                Size = double.Parse(p[1], System.Globalization.CultureInfo.InvariantCulture),
                Style = p[2] == "" ? null : Unesc(p[2]),
                Alignment = p[3] == "" ? (CellAlignment?)null : (CellAlignment)int.Parse(p[3]),
                TextHeight = p[4] == "" ? (double?)null : double.Parse(p[4], System.Globalization.CultureInfo.InvariantCulture),
                ContentColor = p[5] == "" ? null : Color.Parse(p[5]),
            };
            foreach (var kv in p[6].Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                int eq = kv.IndexOf('=');
                item.Data[Unesc(kv.Substring(0, eq))] = Unesc(kv.Substring(eq + 1));
            }
            return item;
        }
    }

    /// <summary>A block of cells; -1 as a row or column index stands for the whole column or row.</summary>
    public class CellRange
    {
        internal readonly Table table;
        public int TopRow { get; }
        public int LeftColumn { get; }
        public int BottomRow { get; }
        public int RightColumn { get; }

        internal CellRange(Table table, int topRow, int leftColumn, int bottomRow, int rightColumn)
        {
            this.table = table; TopRow = topRow; LeftColumn = leftColumn; BottomRow = bottomRow; RightColumn = rightColumn;
        }

        public static CellRange Create(Table table, int topRow, int leftColumn, int bottomRow, int rightColumn) =>
            new CellRange(table, topRow, leftColumn, bottomRow, rightColumn);

        internal IEnumerable<TableItem> Cells()
        {
            int top = TopRow < 0 ? 0 : TopRow, bottom = TopRow < 0 ? table.rows.Count - 1 : BottomRow;
            int left = LeftColumn < 0 ? 0 : LeftColumn, right = LeftColumn < 0 ? table.columns.Count - 1 : RightColumn;
            for (int r = top; r <= bottom; r++)
                for (int c = left; c <= right; c++) yield return table.Cell(r, c);
        }

        /// <summary>Where the range's custom data lives: the row, the column, or each cell.</summary>
        internal virtual IEnumerable<TableItem> DataItems() => Cells();

        private void Set(Action<TableItem> change) { table.Change(); foreach (var c in Cells().ToList()) change(c); }
        private TableItem First => Cells().First();

        public string Style { get => First.Style ?? "_DATA"; set => Set(c => c.Style = value); }
        public CellAlignment Alignment { get => First.Alignment ?? CellAlignment.TopLeft; set => Set(c => c.Alignment = value); }
        public double? TextHeight { get => table.TextHeightOf(First); set => Set(c => c.TextHeight = value); }
        public Color ContentColor { get => First.ContentColor ?? Color.FromColorIndex(ColorMethod.ByBlock, 0); set => Set(c => c.ContentColor = value); }

        public void SetCustomData(string key, object data) { table.Change(); foreach (var i in DataItems().ToList()) i.Data[key] = data; }
        /// <summary>As in AutoCAD, a key that was never stored is an error (KeyNotFound).</summary>
        public object GetCustomData(string key) => DataItems().First().Data.TryGetValue(key, out var v) ? v : throw new Runtime.Exception(ErrorStatus.KeyNotFound, "Custom data " + key + " not found.");
    }

    public partial class Cell : CellRange
    {
        internal Cell(Table table, int row, int column) : base(table, row, column, row, column) { }
        internal override IEnumerable<TableItem> DataItems() =>
            TopRow < 0 ? new[] { table.columns[LeftColumn] } : LeftColumn < 0 ? new[] { table.rows[TopRow] } : Cells();

        public object Value { get => Cells().First().Value; set { table.Change(); Cells().First().Value = value; } }
        public string TextString { get => Convert.ToString(Value) ?? ""; set => Value = value; }
    }

    public class Row : CellRange
    {
        internal Row(Table table, int row) : base(table, row, -1, row, -1) { }
        internal override IEnumerable<TableItem> DataItems() => new[] { table.rows[TopRow] };
        public double Height { get => table.rows[TopRow].Size; set { table.Change(); table.rows[TopRow].Size = value; } }
    }

    public class Column : CellRange
    {
        internal Column(Table table, int column) : base(table, -1, column, -1, column) { }
        internal override IEnumerable<TableItem> DataItems() => new[] { table.columns[LeftColumn] };
        public double Width { get => table.columns[LeftColumn].Size; set { table.Change(); table.columns[LeftColumn].Size = value; } }
    }

    public sealed class RowsCollection
    {
        private readonly Table table;
        internal RowsCollection(Table table) { this.table = table; }
        public int Count => table.rows.Count;
        public Row this[int index] => index >= 0 && index < Count ? new Row(table, index) : throw new Runtime.Exception(ErrorStatus.InvalidInput, "Row index out of range.");
    }

    public sealed class ColumnsCollection
    {
        private readonly Table table;
        internal ColumnsCollection(Table table) { this.table = table; }
        public int Count => table.columns.Count;
        public Column this[int index] => index >= 0 && index < Count ? new Column(table, index) : throw new Runtime.Exception(ErrorStatus.InvalidInput, "Column index out of range.");
    }

    public sealed class CellsCollection
    {
        private readonly Table table;
        internal CellsCollection(Table table) { this.table = table; }
        public Cell this[int row, int column]
        {
            get
            {
                if (row >= table.rows.Count || column >= table.columns.Count || (row < 0 && column < 0) || row < -1 || column < -1)
                    throw new Runtime.Exception(ErrorStatus.InvalidInput, "Cell index out of range.");
                return new Cell(table, row, column);
            }
        }
    }

    /// <summary>A new table has one row and one column; it grows down and to the right of Position.
    /// As in AutoCAD, a table is a block reference (its Position, Normal and transform are the reference's).</summary>
    public partial class Table : BlockReference
    {
        internal const double DefaultSize = 1;
        internal List<TableItem> rows = new List<TableItem> { new TableItem { Size = DefaultSize } };
        internal List<TableItem> columns = new List<TableItem> { new TableItem { Size = DefaultSize } };
        internal List<List<TableItem>> cells = new List<List<TableItem>> { new List<TableItem> { new TableItem() } };
        private ObjectId tableStyle;

        public ObjectId TableStyle { get => tableStyle; set { Modifying(); tableStyle = value; } }
        public RowsCollection Rows => new RowsCollection(this);
        public ColumnsCollection Columns => new ColumnsCollection(this);
        public CellsCollection Cells => new CellsCollection(this);
        public double Height => rows.Sum(r => r.Size);
        public double Width => columns.Sum(c => c.Size);

        internal void Change() => Modifying();
        internal TableItem Cell(int row, int column) => cells[row][column];

        public void InsertRows(int row, double height, int rows)
        {
            if (row < 0 || row > this.rows.Count) throw new Runtime.Exception(ErrorStatus.InvalidInput, "Row index out of range.");
            Modifying();
            for (int i = 0; i < rows; i++)
            {
                this.rows.Insert(row, new TableItem { Size = height });
                cells.Insert(row, columns.Select(c => new TableItem()).ToList());
            }
        }

        public void InsertColumns(int column, double width, int columns)
        {
            if (column < 0 || column > this.columns.Count) throw new Runtime.Exception(ErrorStatus.InvalidInput, "Column index out of range.");
            Modifying();
            for (int i = 0; i < columns; i++)
            {
                this.columns.Insert(column, new TableItem { Size = width });
                foreach (var r in cells) r.Insert(column, new TableItem());
            }
        }

        public void DeleteRows(int row, int rows)
        {
            if (row < 0 || rows < 1 || row + rows > this.rows.Count) throw new Runtime.Exception(ErrorStatus.InvalidInput, "Row index out of range.");
            Modifying();
            this.rows.RemoveRange(row, rows);
            cells.RemoveRange(row, rows);
        }

        public void DeleteColumns(int column, int columns)
        {
            if (column < 0 || columns < 1 || column + columns > this.columns.Count) throw new Runtime.Exception(ErrorStatus.InvalidInput, "Column index out of range.");
            Modifying();
            this.columns.RemoveRange(column, columns);
            foreach (var r in cells) r.RemoveRange(column, columns);
        }

        private DatabaseServices.TableStyle Style => tableStyle.IsNull || tableStyle.IsErased ? null : tableStyle.Target as DatabaseServices.TableStyle;

        /// <summary>The cell's own text height, else its cell style's in the table style.</summary>
        internal double TextHeightOf(TableItem cell) => cell.TextHeight ?? Style?.CellStyle(cell.Style ?? "_DATA").TextHeight ?? DatabaseServices.TableStyle.DefaultTextHeight;

        /// <summary>Raises each row to its tallest text plus the cell style's top and bottom margins.</summary>
        public void GenerateLayout()
        {
            Modifying();
            for (int r = 0; r < rows.Count; r++)
                foreach (var cell in cells[r])
                {
                    var style = Style?.CellStyle(cell.Style ?? "_DATA");
                    // Each cell's text counts as a single line at its text height and never wraps
                    // at the column width, whereas AutoCAD also makes a row taller when a cell's
                    // text wraps over several lines.
                    double margins = style == null ? 2 * DatabaseServices.TableStyle.DefaultMargin : style.Margin(CellMargins.Top) + style.Margin(CellMargins.Bottom);
                    rows[r].Size = Math.Max(rows[r].Size, TextHeightOf(cell) + margins);
                }
        }

        internal override Extents3d? ExtentsIn(Matrix3d m) =>
            Of(new[] { Position, Position + new Vector3d(Width, 0, 0), Position - new Vector3d(0, Height, 0), Position + new Vector3d(Width, -Height, 0) }.Select(p => p.TransformBy(m)));

        internal override FieldWriter WriteFields()
        {
            var w = base.WriteFields();
            w.Id("TableStyle", tableStyle);
            w.Add("Rows", string.Join("\u001e", rows.Select(r => r.Encode())));
            w.Add("Columns", string.Join("\u001e", columns.Select(c => c.Encode())));
            w.Add("Cells", string.Join("\u001e", cells.SelectMany(r => r).Select(c => c.Encode())));
            return w;
        }

        internal override void ReadFields(FieldReader r)
        {
            base.ReadFields(r);
            tableStyle = r.Id("TableStyle");
            rows = r.Str("Rows", "").Split('\u001e').Select(TableItem.Decode).ToList();
            columns = r.Str("Columns", "").Split('\u001e').Select(TableItem.Decode).ToList();
            var all = r.Str("Cells", "").Split('\u001e').Select(TableItem.Decode).ToList();
            cells = Enumerable.Range(0, rows.Count).Select(i => all.Skip(i * columns.Count).Take(columns.Count).ToList()).ToList();
        }
    }

    /// <summary>Per cell style ("_DATA", "_TITLE", "_HEADER", ...): text style, text height and margins.</summary>
    public partial class TableStyle : DBObject
    {
        internal const double DefaultTextHeight = 0.18, DefaultMargin = 0.06;

        internal sealed class CellStyleData
        {
            internal ObjectId TextStyle;
            internal double TextHeight = DefaultTextHeight;
            internal readonly Dictionary<CellMargins, double> Margins = new Dictionary<CellMargins, double>();
            internal double Margin(CellMargins m) => Margins.TryGetValue(m, out var v) ? v : DefaultMargin;
        }

        private readonly Dictionary<string, CellStyleData> cellStyles = new Dictionary<string, CellStyleData>(StringComparer.OrdinalIgnoreCase);
        private string description = "";
        private bool titleSuppressed;

        internal CellStyleData CellStyle(string name)
        {
            if (!cellStyles.TryGetValue(name, out var s)) cellStyles[name] = s = new CellStyleData();
            return s;
        }

        public string Description { get => description; set { Modifying(); description = value ?? ""; } }
        public bool IsTitleSuppressed { get => titleSuppressed; set { Modifying(); titleSuppressed = value; } }

        public ObjectId TextStyle(string cellStyle) => cellStyles.TryGetValue(cellStyle, out var s) ? s.TextStyle : ObjectId.Null;
        public void SetTextStyle(ObjectId id, string cellStyle) { Modifying(); CellStyle(cellStyle).TextStyle = id; }
        public void SetMargin(CellMargins nMargins, double fMargins, string cellStyle)
        {
            Modifying();
            foreach (CellMargins m in Enum.GetValues(typeof(CellMargins)))
                if ((nMargins & m) != 0) CellStyle(cellStyle).Margins[m] = fMargins;
        }
        public double Margin(CellMargins nMargin, string cellStyle) => CellStyle(cellStyle).Margin(nMargin);

        /// <summary>rowTypes: 1 data, 2 title, 4 header, or their sum.</summary>
        public void SetTextHeight(double height, int rowTypes)
        {
            Modifying();
            if ((rowTypes & 1) != 0) CellStyle("_DATA").TextHeight = height;
            if ((rowTypes & 2) != 0) CellStyle("_TITLE").TextHeight = height;
            if ((rowTypes & 4) != 0) CellStyle("_HEADER").TextHeight = height;
        }
        public double TextHeight(int rowType) => CellStyle(rowType == 2 ? "_TITLE" : rowType == 4 ? "_HEADER" : "_DATA").TextHeight;

        internal override FieldWriter WriteFields()
        {
            var w = base.WriteFields();
            w.Add("Description", description); w.Add("TitleSuppressed", titleSuppressed);
            w.Add("CellStyles", string.Join("|", cellStyles.Keys.Select(k => k.Replace("|", ""))));
            foreach (var kv in cellStyles)
            {
                w.Id("TextStyle." + kv.Key, kv.Value.TextStyle);
                w.Add("TextHeight." + kv.Key, kv.Value.TextHeight);
                foreach (var m in kv.Value.Margins) w.Add("Margin" + m.Key + "." + kv.Key, m.Value);
            }
            return w;
        }

        internal override void ReadFields(FieldReader r)
        {
            base.ReadFields(r);
            description = r.Str("Description", ""); titleSuppressed = r.Bool("TitleSuppressed");
            cellStyles.Clear();
            foreach (var name in r.Str("CellStyles", "").Split(new[] { '|' }, StringSplitOptions.RemoveEmptyEntries))
            {
                var s = CellStyle(name);
                s.TextStyle = r.Id("TextStyle." + name);
                s.TextHeight = r.Dbl("TextHeight." + name, DefaultTextHeight);
                foreach (CellMargins m in Enum.GetValues(typeof(CellMargins)))
                    if (r.Str("Margin" + m + "." + name) != null) s.Margins[m] = r.Dbl("Margin" + m + "." + name);
            }
        }
    }
}
