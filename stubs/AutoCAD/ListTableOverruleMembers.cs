// Stand-in for the AutoCAD .NET API: what the list-table overrules of 060 draw with (fill type,
// circles, a polyline's segments), a cell's corner points and contents, block-reference normals,
// colour equality, runtime classes by type, and the shortcut menus and macros of a customization
// file. Not Autodesk's code.
using System;
using System.Linq;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public enum FillType { FillAlways = 1, FillNever = 2 }

    public partial class SubEntityTraits
    {
        public FillType FillType { get; set; } = FillType.FillNever;
    }

    public partial class WorldGeometry
    {
        public bool Circle(Point3d center, double radius, Vector3d normal) { Count++; return radius > 0; }

        /// <summary>Segments fromIndex onwards of a polyline, as one drawn item.</summary>
        public bool Polyline(DatabaseServices.Polyline value, int fromIndex, int segments) { Count++; return value.NumberOfVertices > fromIndex; }
    }
}

namespace Autodesk.AutoCAD.Runtime
{
    public sealed partial class RXClass
    {
        public static RXClass GetClass(Type type) => new RXClass(type);
    }
}

namespace Autodesk.AutoCAD.Colors
{
    public sealed partial class Color
    {
        public static bool operator ==(Color a, Color b) => ReferenceEquals(a, b) || (!(a is null) && a.Equals(b));
        public static bool operator !=(Color a, Color b) => !(a == b);
        public override bool Equals(object obj) => obj is Color c && c.ColorMethod == ColorMethod && c.ColorIndex == ColorIndex && c.rgb == rgb;
        public override int GetHashCode() => ((int)ColorMethod << 24) ^ (ColorIndex << 16) ^ rgb;
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class BlockReference
    {
        /// <summary>Block references here turn about Z only, so they lie in the XY plane.</summary>
        public Vector3d Normal => Vector3d.ZAxis;
    }

    public partial class Cell
    {
        /// <summary>The cell's corners, top-left, top-right, bottom-right, bottom-left, placed by the table's transform.</summary>
        public Point3dCollection GetExtents()
        {
            double left = table.columns.Take(LeftColumn).Sum(c => c.Size), top = table.rows.Take(TopRow).Sum(r => r.Size);
            double right = left + table.columns[LeftColumn].Size, bottom = top + table.rows[TopRow].Size;
            var corners = new Point3dCollection();
            foreach (var p in new[] { new Point3d(left, -top, 0), new Point3d(right, -top, 0), new Point3d(right, -bottom, 0), new Point3d(left, -bottom, 0) })
                corners.Add(p.TransformBy(table.BlockTransform));
            return corners;
        }

        /// <summary>A stand-in cell holds one content: its value.</summary>
        public CellContentsCollection Contents => new CellContentsCollection(this);
    }

    public sealed class CellContentsCollection
    {
        private readonly Cell cell;
        internal CellContentsCollection(Cell cell) { this.cell = cell; }
        public int Count => 1;
        public CellContent this[int index] => index == 0 ? new CellContent(cell) : throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "Content index out of range.");
    }

    public sealed partial class CellContent
    {
        private readonly Cell cell;
        internal CellContent(Cell cell) { this.cell = cell; }
        public Colors.Color ContentColor => cell.ContentColor;
    }
}

namespace Autodesk.AutoCAD.Customization
{
    public enum MacroType { Any, Menu, Command, ToolbarButton, AcadCommand }

    public partial class CustomizationList<T>
    {
        /// <summary>Whether an item has that name (a macro group's, or the text itself).</summary>
        public bool Contains(string name) => Items.Any(i => i is MacroGroup g ? g.Name == name : Equals(i, name));
        public void Remove(T item) => Items.Remove(item);
    }

    public partial class MenuGroup
    {
        public CustomizationList<PopMenu> PopMenus { get; } = new CustomizationList<PopMenu>();
        public MacroGroup FindMacroGroup(string name) => MacroGroups.Items.FirstOrDefault(g => g.Name == name);
    }

    public partial class MacroGroup
    {
        /// <summary>The stand-in keeps a macro's name, command and id; help text and images are not kept.</summary>
        public MenuMacro CreateMenuMacro(string name, string command, string elementID, string helpString, MacroType macroType, string smallImage, string largeImage, string labelId) =>
            CreateMenuMacro(name, command, elementID);
    }

    /// <summary>A shortcut menu: its aliases (e.g. OBJECT_ACAD_TABLE) and items.</summary>
    public class PopMenu
    {
        public CustomizationList<string> Aliases { get; } = new CustomizationList<string>();
        public CustomizationList<PopMenuItem> PopMenuItems { get; } = new CustomizationList<PopMenuItem>();
    }

    public class PopMenuItem
    {
        public string Name { get; set; }
    }
}
