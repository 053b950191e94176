// Stand-in for AutoCAD .NET API members the Options dialog (019 CalvaTec) uses: a linetype's
// description as Comments, a layer's hidden flag, a colour as a System.Drawing colour, and the
// linetype picker as a plain WinForms list of the active drawing's linetypes. Not Autodesk's code.
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class LinetypeTableRecord
    {
        public string Comments => AsciiDescription;
    }

    public partial class LayerTableRecord
    {
        private bool hidden;
        public bool IsHidden { get => hidden; set { Modifying(); hidden = value; } }
    }
}

namespace Autodesk.AutoCAD.Colors
{
    public sealed partial class Color
    {
        /// <summary>The true colour, or for an index colour the first nine of the standard palette (others grey).</summary>
        public System.Drawing.Color ColorValue
        {
            get
            {
                if (ColorMethod == ColorMethod.ByColor) return System.Drawing.Color.FromArgb(Red, Green, Blue);
                var aci = new[] { System.Drawing.Color.Black, System.Drawing.Color.Red, System.Drawing.Color.Yellow, System.Drawing.Color.Lime,
                    System.Drawing.Color.Cyan, System.Drawing.Color.Blue, System.Drawing.Color.Magenta, System.Drawing.Color.White,
                    System.Drawing.Color.FromArgb(128, 128, 128), System.Drawing.Color.FromArgb(192, 192, 192) };
                return ColorIndex >= 0 && ColorIndex < aci.Length ? aci[ColorIndex] : System.Drawing.Color.Gray;
            }
        }
    }
}

namespace Autodesk.AutoCAD.Windows
{
    /// <summary>Lists the active drawing's linetypes; OK returns the chosen one.</summary>
    public class LinetypeDialog
    {
        public ObjectId Linetype { get; set; }

        public DialogResult ShowDialog()
        {
            var db = ApplicationServices.Application.DocumentManager.MdiActiveDocument?.Database;
            if (db == null) return DialogResult.Cancel;
            var records = ((LinetypeTable)db.LinetypeTableId.Target).Cast<ObjectId>().ToList();
            using (var form = new Form { Text = "Select Linetype", Width = 300, Height = 300, StartPosition = FormStartPosition.CenterParent })
            {
                var list = new ListBox { Dock = DockStyle.Fill };
                list.Items.AddRange(records.Select(i => (object)((LinetypeTableRecord)i.Target).Name).ToArray());
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
                form.Controls.Add(list);
                form.Controls.Add(ok);
                form.AcceptButton = ok;
                if (records.Contains(Linetype)) list.SelectedIndex = records.IndexOf(Linetype);
                var result = form.ShowDialog();
                if (result != DialogResult.OK || list.SelectedIndex < 0) return DialogResult.Cancel;
                Linetype = records[list.SelectedIndex];
                return result;
            }
        }
    }
}
