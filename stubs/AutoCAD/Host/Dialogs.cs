// Shared by the AutoCAD stand-in's host and the VEST host example (each compiles this file): prints
// each message box the code shows as "message: TITLE: TEXT" and presses its default button, and
// drives the open dialogs, modeless forms and palettes from typed lines:
//   set CONTROL VALUE            type VALUE into a control (1/0 checks a box or option, or a grid's
//                                check-box cell; in a list or combo box the item of that text, in a
//                                grid the current cell, in a property grid the chosen property; a text
//                                box of the WPF element an ElementHost shows takes the keyboard focus,
//                                the text, and loses the focus)
//   click CONTROL                click a button, a tool-strip item, a tab or any control
//   choose CONTROL ITEM [COLUMN] click the item of a tree, list or grid whose text is ITEM, or the
//                                N-th for #N (in a grid the cell of that text, or the row's cell in COLUMN;
//                                in a checked list that checks on click, it ticks or unticks the item)
//   dblclick CONTROL ITEM [COLUMN]  the same, double-clicked
// Control names (or the fields holding them, or a button's caption) are matched ignoring case, the
// newest modal dialog first, in each form a shown control before a hidden one of the same name.
// While a modal dialog is up, the host's own loop waits inside it: the typed lines are then read
// here, on a timer, until it closes; at the end of the input the dialogs still open are closed.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace HostDialogs
{
    public static class Dialogs
    {
        private static Func<string> read = () => null;
        private static TextWriter output = TextWriter.Null;
        private static Action<string> other = line => { };
        [ThreadStatic] private static Timer timer; // a timer ticks on the thread that made it
        private static bool ended;
        // Dialogs whose typed line is running: a dialog opened meanwhile gets the next lines.
        private static readonly HashSet<Form> busy = new HashSet<Form>();

        /// <summary>Starts answering for a host: readLine gives the next typed line (null at the end of
        /// the input), otherLine runs a typed line that is not one of the dialog lines.</summary>
        public static void Attach(Func<string> readLine, TextWriter writer, Action<string> otherLine)
        {
            read = readLine;
            output = writer;
            other = otherLine;
            ended = false;
            // Without a display (Mono on X11) no window can open, and WinForms can't start a timer.
            if (timer == null && (Environment.OSVersion.Platform != PlatformID.Unix || Environment.GetEnvironmentVariable("DISPLAY") != null))
                timer = NewTimer();
        }

        /// <summary>Stops answering (a test that typed into dialogs leaves the others to theirs).</summary>
        public static void Detach()
        {
            timer?.Dispose();
            timer = null;
        }

        private static Timer NewTimer()
        {
            var t = new Timer { Interval = 20 };
            t.Tick += Tick;
            t.Start();
            return t;
        }

        private static bool IsMessageBox(Form form) => form.GetType().FullName.Contains("MessageBox");

        private static bool Listing(Control control) =>
            control.GetType().Name == "MWFFileView" && control.GetType().GetField("vfs", BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(control) is object vfs
                && vfs.GetType().GetField("worker", BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(vfs) is System.Threading.Thread worker && worker.IsAlive
            || control.Controls.Cast<Control>().Any(Listing);

        // A timer doesn't tick again while its handler runs: each running line gets a new one.
        private static void Tick(object sender, EventArgs e)
        {
            AnswerMessageBoxes();
            // A dialog whose Load lets the loop run (DoEvents) gets its typed lines once it has loaded.
            if (new System.Diagnostics.StackTrace().GetFrames().Any(f => f.GetMethod()?.Name == "OnLoad" && typeof(Form).IsAssignableFrom(f.GetMethod().DeclaringType))) return;
            var dialog = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible && !IsMessageBox(f));
            if (dialog == null || busy.Contains(dialog)) return;
            // Mono's file dialog lists its folder on a worker thread that then calls back into the dialog: a line waits
            // until the listing has ended (a dialog closed before that leaves the callback no window, which ends the process).
            if (Listing(dialog)) return;
            if (ended) { dialog.Close(); return; }
            busy.Add(dialog);
            var nested = NewTimer();
            try
            {
                var line = read();
                if (line == null) { ended = true; dialog.Close(); }
                else if (!Execute(line)) other(line);
            }
            catch (Exception ex) { Report(ex); }
            finally
            {
                // A dialog that disposed itself inside its modal loop: .NET's loop ends then, Mono's waits for a quit
                // message that the loop's context posts to the dialog's window, which is gone (with no form it goes to
                // a window that lives).
                var thread = typeof(Application).GetNestedType("MWFThread", BindingFlags.NonPublic)?.GetProperty("Current")?.GetValue(null);
                if (dialog.IsDisposed && thread?.GetType().GetProperty("Context")?.GetValue(thread) is ApplicationContext loop && loop.MainForm == dialog)
                {
                    loop.MainForm = null;
                    loop.ExitThread();
                    loop.MainForm = dialog;
                }
                nested.Dispose();
                busy.Remove(dialog);
            }
        }

        /// <summary>Prints each open message box and presses its default button.</summary>
        private static void AnswerMessageBoxes()
        {
            foreach (var form in Application.OpenForms.Cast<Form>().Where(IsMessageBox).ToList())
            {
                var text = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(form);
                output.WriteLine("message: " + form.Text + ": " + text);
                output.Flush();
                if (form.AcceptButton is Button button) button.PerformClick(); else form.Close();
            }
        }

        /// <summary>Runs a set, click, choose or dblclick line; false for any other line.</summary>
        public static bool Execute(string line)
        {
            var words = Regex.Matches(line, "\"[^\"]*\"|\\S+").Cast<Match>().Select(m => m.Value.Trim('"')).ToList();
            var verb = words.Count > 1 ? words[0].ToLowerInvariant() : "";
            if (verb != "set" && verb != "click" && verb != "choose" && verb != "dblclick") return false;
            try
            {
                if (verb == "click") Click(words[1]);
                else if (words.Count < 3) throw new ArgumentException(verb + " " + words[1] + ": and what?");
                else if (verb == "set" && Find(words[1]) is var element && !(element is Control)) TypeInto(element, words[2]);
                else if (verb == "set") SetControl(FindControl(words[1]), words[2]);
                else Choose(FindControl(words[1]), words[1], words[2], words.Count > 3 ? words[3] : null, verb == "dblclick");
            }
            catch (Exception ex) { Report(ex); }
            Application.DoEvents();
            return true;
        }

        private static void Report(Exception ex)
        {
            if (ex is TargetInvocationException && ex.InnerException != null) ex = ex.InnerException;
            output.WriteLine("error: " + ex.GetType().Name + ": " + ex.Message);
            output.Flush();
        }

        /// <summary>The open forms to look in: modal dialogs, newest first, then the others.</summary>
        private static IEnumerable<Form> Forms() =>
            Application.OpenForms.Cast<Form>().Where(f => f.Visible).Reverse().OrderBy(f => f.Modal ? 0 : 1).ToList();

        private static IEnumerable<Control> All(Control parent) =>
            parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c)));

        private static bool Named(string a, string b) => string.Equals(a, b, StringComparison.OrdinalIgnoreCase);

        /// <summary>A control or tool-strip item of an open form by its name, ignoring case, by the
        /// field its form or user control holds it in, or a shown button by its caption; where a name
        /// repeats, the one the user sees (a form's shown controls first).</summary>
        private static object Find(string name)
        {
            var controls = Forms().SelectMany(f => new Control[] { f }.Concat(All(f)).OrderBy(c => c.Visible ? 0 : 1)).ToList();
            var found = controls.FirstOrDefault(c => Named(c.Name, name))
                ?? controls.OfType<ToolStrip>().SelectMany(s => Items(s.Items)).FirstOrDefault(i => Named(i.Name, name))
                ?? controls.Select(c => Field(c, name)).Where(o => o != null).OrderBy(o => o is Control c && !c.Visible ? 1 : 0).FirstOrDefault()
                ?? controls.Select(c => Element(c.GetType().GetProperty("Child")?.GetValue(c), name)).FirstOrDefault(o => o != null)
                ?? controls.FirstOrDefault(c => c.Visible && c is ButtonBase && Named(c.Text.Replace("&", ""), name));
            return found ?? throw new ArgumentException("no control " + name + " in an open dialog");
        }

        private static object Field(Control owner, string name) => Field((object)owner, name) ??
            // A file dialog's form (Mono's): its controls are held by the dialog it shows.
            (owner.GetType().GetField("owner", BindingFlags.Instance | BindingFlags.NonPublic)?.GetValue(owner) is CommonDialog dialog ? Field((object)dialog, name) : null);

        private static object Field(object owner, string name)
        {
            for (var type = owner.GetType(); type != typeof(Control) && type != null; type = type.BaseType)
            {
                var field = type.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly)
                    .FirstOrDefault(f => Named(f.Name, name) || Named(f.Name, "_" + name));
                var value = field?.GetValue(owner);
                if (value is Control || value is ToolStripItem) return value;
            }
            return null;
        }

        /// <summary>A WPF element of that name, or held in a field of that name by a control of the program's own,
        /// in the tree of an ElementHost's child (its Content and Children), by reflection, as the hosts don't build on WPF.</summary>
        private static object Element(object element, string name)
        {
            var type = element?.GetType();
            if (element == null || Named(type.GetProperty("Name")?.GetValue(element) as string, name)) return element;
            var held = !(type.Namespace ?? "").StartsWith("System.Windows") ? type.GetField(name, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.IgnoreCase)?.GetValue(element) : null;
            if (held != null) return held;
            var inner = new[] { type.GetProperty("Content")?.GetValue(element) }.Concat((type.GetProperty("Children")?.GetValue(element) as System.Collections.IEnumerable)?.Cast<object>() ?? Enumerable.Empty<object>());
            return inner.Select(e => Element(e, name)).FirstOrDefault(e => e != null);
        }

        /// <summary>Types into a WPF text box as the user does: it takes the keyboard focus, gets the text,
        /// and the focus leaves it (the element's own code takes the value then).</summary>
        private static void TypeInto(object element, string value)
        {
            var type = element.GetType();
            type.GetMethod("Focus", Type.EmptyTypes)?.Invoke(element, null);
            (type.GetProperty("Text") ?? throw new ArgumentException(type.Name + " takes no text")).SetValue(element, value);
            type.Assembly.GetType("System.Windows.Input.Keyboard")?.GetMethod("ClearFocus")?.Invoke(null, null);
        }

        private static Control FindControl(string name) =>
            Find(name) as Control ?? throw new ArgumentException(name + " is not a control");

        private static IEnumerable<ToolStripItem> Items(ToolStripItemCollection items) =>
            items.Cast<ToolStripItem>().SelectMany(i => new[] { i }.Concat(i is ToolStripDropDownItem d ? Items(d.DropDownItems) : Enumerable.Empty<ToolStripItem>()));

        private static void Click(string name)
        {
            var found = Find(name);
            if (found is ToolStripItem item) { item.PerformClick(); return; }
            var control = (Control)found;
            if (control is TabPage page && page.Parent is TabControl tabs) { tabs.SelectedTab = page; return; } // a tab clicked shows its page
            control.Focus();
            if (control is IButtonControl button) { button.PerformClick(); return; }
            Raise(control, "OnClick", EventArgs.Empty);
            Raise(control, "OnMouseClick", Mouse(Centre(control.ClientRectangle), 1));
        }

        private static void SetControl(Control control, string value)
        {
            var list = control as ListControl;
            int index = control is ComboBox combo ? combo.FindStringExact(value) : control is ListBox box ? box.FindStringExact(value) : -1;
            if (control is CheckBox check) check.Checked = value == "1";
            else if (control is RadioButton option) option.Checked = value == "1";
            else if (control is NumericUpDown number) number.Value = decimal.Parse(value, System.Globalization.CultureInfo.InvariantCulture);
            else if (control is DataGridView grid && !(grid.CurrentCell is DataGridViewCheckBoxCell) && (grid.IsCurrentCellInEditMode || grid.BeginEdit(true)) && grid.EditingControl != null)
                grid.EditingControl.Text = value; // typed into the cell
            else if (control is DataGridView grid2)
            {
                if (grid2.CurrentCell is DataGridViewCheckBoxCell) grid2.EndEdit();
                grid2.CurrentCell.Value = grid2.CurrentCell is DataGridViewCheckBoxCell ? (object)(value == "1") : value;
            }
            else if (control is PropertyGrid properties) SetProperty(properties, value);
            else if (list != null && index >= 0) list.SelectedIndex = index;
            else control.Text = value;
        }

        /// <summary>Types a value into the chosen row of a property grid, as into its cell.</summary>
        private static void SetProperty(PropertyGrid grid, string value)
        {
            var item = grid.SelectedGridItem ?? throw new ArgumentException("choose a property first");
            var old = item.Value;
            var converted = item.PropertyDescriptor.Converter.ConvertFromInvariantString(value);
            // Each object through its own descriptor of the property, as the grid sets several objects.
            foreach (var owner in grid.SelectedObjects) (System.ComponentModel.TypeDescriptor.GetProperties(owner)[item.PropertyDescriptor.Name] ?? item.PropertyDescriptor).SetValue(owner, converted);
            grid.Refresh();
            Raise(grid, "OnPropertyValueChanged", new PropertyValueChangedEventArgs(item, old));
        }

        /// <summary>Clicks (or double-clicks) an item as the mouse would: it is selected, then the
        /// control's click events are raised at its place.</summary>
        private static void Choose(Control control, string name, string text, string column, bool twice)
        {
            control.Focus();
            var place = Rectangle.Empty;
            var clicks = twice ? 2 : 1;
            switch (control)
            {
                case TreeView tree:
                    var node = Item(name, text, Nodes(tree.Nodes).ToList(), n => new[] { n.Text, n.FullPath }, n => null);
                    node.EnsureVisible();
                    tree.SelectedNode = node;
                    place = node.Bounds;
                    var nodeArgs = new TreeNodeMouseClickEventArgs(node, MouseButtons.Left, clicks, Centre(place).X, Centre(place).Y);
                    Raise(tree, twice ? "OnNodeMouseDoubleClick" : "OnNodeMouseClick", nodeArgs);
                    break;
                case ListView view:
                    var item = Item(name, text, view.Items.Cast<ListViewItem>().ToList(), i => i.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(t => t.Text), i => i.Tag);
                    foreach (ListViewItem other in view.SelectedItems) if (other != item) other.Selected = false;
                    item.Selected = true;
                    item.Focused = true;
                    item.EnsureVisible();
                    place = item.Bounds;
                    break;
                case DataGridView grid:
                    // A row is listed by the texts of its shown cells (pictures left out).
                    Func<DataGridViewRow, IEnumerable<string>> shown = r => r.Cells.Cast<DataGridViewCell>().Where(c => c.Visible && !(c.FormattedValue is Image)).Select(c => Convert.ToString(c.FormattedValue)).Where(t => t.Length > 0);
                    var row = Item(name, text, grid.Rows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow && r.Visible).ToList(), r => shown(r).Concat(r.Cells.Cast<DataGridViewCell>().Select(c => Convert.ToString(c.FormattedValue))), r => string.Join(" ", shown(r).Skip(1)));
                    var cell = column != null ? row.Cells.Cast<DataGridViewCell>().FirstOrDefault(c => Named(c.OwningColumn.Name, column) || Named(c.OwningColumn.HeaderText, column)) ?? throw new ArgumentException("no column " + column + " in " + name)
                        : row.Cells.Cast<DataGridViewCell>().FirstOrDefault(c => Named(Convert.ToString(c.FormattedValue), text)) ?? row.Cells.Cast<DataGridViewCell>().First(c => c.Visible);
                    grid.CurrentCell = cell;
                    place = grid.GetCellDisplayRectangle(cell.ColumnIndex, cell.RowIndex, false);
                    var cellArgs = new DataGridViewCellEventArgs(cell.ColumnIndex, cell.RowIndex);
                    var cellMouse = new DataGridViewCellMouseEventArgs(cell.ColumnIndex, cell.RowIndex, place.Width / 2, place.Height / 2, Mouse(Centre(place), clicks));
                    Raise(grid, twice ? "OnCellDoubleClick" : "OnCellClick", cellArgs);
                    Raise(grid, twice ? "OnCellContentDoubleClick" : "OnCellContentClick", cellArgs);
                    Raise(grid, twice ? "OnCellMouseDoubleClick" : "OnCellMouseClick", cellMouse);
                    break;
                case PropertyGrid properties:
                    var property = Item(name, text, GridItems(properties.SelectedGridItem).Where(i => i.GridItemType == GridItemType.Property).ToList(), i => new[] { i.Label }, i => "= " + i.Value);
                    properties.SelectedGridItem = property;
                    break;
                case ListControl list:
                    var entries = (list is ComboBox combo ? (System.Collections.IList)combo.Items : ((ListBox)list).Items).Cast<object>().ToList();
                    list.SelectedIndex = entries.IndexOf(Item(name, text, entries, o => new[] { list.GetItemText(o) }, o => null));
                    // A click on an item of a checked list that checks on click ticks or unticks it.
                    if (list is CheckedListBox checkedList && checkedList.CheckOnClick) checkedList.SetItemChecked(list.SelectedIndex, !checkedList.GetItemChecked(list.SelectedIndex));
                    break;
                default:
                    throw new ArgumentException(name + " has no items");
            }
            Raise(control, twice ? "OnDoubleClick" : "OnClick", EventArgs.Empty);
            Raise(control, twice ? "OnMouseDoubleClick" : "OnMouseClick", Mouse(Centre(place), clicks));
        }

        /// <summary>The item whose text is text, or the N-th for #N (pictures without text); when
        /// there is none, the error lists the items (a picture's by #N and its tag, a property with its value).</summary>
        private static T Item<T>(string name, string text, List<T> items, Func<T, IEnumerable<string>> texts, Func<T, object> tag) where T : class
        {
            if (text.StartsWith("#") && int.TryParse(text.Substring(1), out var n) && n >= 1 && n <= items.Count) return items[n - 1];
            return items.FirstOrDefault(i => texts(i).Any(t => Named(t, text))) ?? throw new ArgumentException("no item " + text + " in " + name + "; its items: " +
                string.Join(", ", items.Take(40).Select((i, k) => ((texts(i).FirstOrDefault(t => !string.IsNullOrEmpty(t)) ?? "#" + (k + 1)) + " " + tag(i)).Trim())));
        }

        /// <summary>The rows of a property grid, from the root of the given one.</summary>
        private static IEnumerable<GridItem> GridItems(GridItem item)
        {
            while (item?.Parent != null) item = item.Parent;
            return item == null ? Enumerable.Empty<GridItem>() : Rows(item.GridItems);
        }

        private static IEnumerable<GridItem> Rows(GridItemCollection items) =>
            items.Cast<GridItem>().SelectMany(i => new[] { i }.Concat(Rows(i.GridItems)));

        private static IEnumerable<TreeNode> Nodes(TreeNodeCollection nodes) =>
            nodes.Cast<TreeNode>().SelectMany(n => new[] { n }.Concat(Nodes(n.Nodes)));

        private static Point Centre(Rectangle r) => new Point(r.X + r.Width / 2, r.Y + r.Height / 2);

        private static MouseEventArgs Mouse(Point at, int clicks) => new MouseEventArgs(MouseButtons.Left, clicks, at.X, at.Y, 0);

        /// <summary>Raises a control's event through its protected On... method.</summary>
        private static void Raise(Control control, string method, EventArgs args) =>
            control.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance, null, new[] { args.GetType() }, null)?.Invoke(control, new object[] { args });
    }
}
