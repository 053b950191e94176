// Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.ApplicationServices): the application, its
// documents and their events, system variables and dialogs. The host program (Host/) creates the
// documents and runs the commands through the internal members. Not Autodesk's code.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public enum DocumentLockMode { NotLocked = 0, AutoWrite = 1, NotLockedCommandLine = 2, ProtectedAutoWrite = 4, Read = 8, Write = 16, ExclusiveWrite = 32 }

    public sealed class DocumentLock : IDisposable
    {
        private readonly Document doc;
        /// <summary>
        /// Here a lock only counts up and down and never blocks or conflicts with another lock,
        /// unlike AutoCAD, which takes a real document lock.
        /// </summary>
        internal DocumentLock(Document doc) { this.doc = doc; doc.LockCount++; }
        public void Dispose() { if (doc.LockCount > 0) doc.LockCount--; }
    }

    public class DocumentCollectionEventArgs : EventArgs
    {
        public Document Document { get; }
        internal DocumentCollectionEventArgs(Document doc) { Document = doc; }
    }

    public class DocumentDestroyedEventArgs : EventArgs
    {
        public string FileName { get; }
        internal DocumentDestroyedEventArgs(string fileName) { FileName = fileName; }
    }

    public class CommandEventArgs : EventArgs
    {
        public string GlobalCommandName { get; }
        internal CommandEventArgs(string name) { GlobalCommandName = name; }
    }

    public delegate void DocumentCollectionEventHandler(object sender, DocumentCollectionEventArgs e);
    public delegate void DocumentDestroyedEventHandler(object sender, DocumentDestroyedEventArgs e);
    public delegate void CommandEventHandler(object sender, CommandEventArgs e);

    public partial class Document
    {
        public Database Database { get; }
        public Editor Editor { get; }
        public TransactionManager TransactionManager => Database.TransactionManager;
        public string Name { get; internal set; }
        public Hashtable UserData { get; } = new Hashtable();
        public string CommandInProgress { get; internal set; } = "";
        internal int LockCount;
        private int dbmod;

        internal Document(Database db, string name)
        {
            Database = db;
            Name = name;
            Editor = new Editor(this);
        }

        public event EventHandler ImpliedSelectionChanged;
        internal void RaiseImpliedSelectionChanged() => ImpliedSelectionChanged?.Invoke(this, EventArgs.Empty);
        public event CommandEventHandler CommandWillStart;
        public event CommandEventHandler CommandEnded;
        public event CommandEventHandler CommandCancelled;
        public event CommandEventHandler CommandFailed;

        internal void RaiseCommand(string which, string name)
        {
            var e = new CommandEventArgs(name.ToUpperInvariant());
            var handler = which == "WillStart" ? CommandWillStart : which == "Ended" ? CommandEnded : which == "Cancelled" ? CommandCancelled : CommandFailed;
            handler?.Invoke(this, e);
        }

        public DocumentLock LockDocument() => new DocumentLock(this);
        /// <summary>
        /// The mode, command name, reason and xref flag are all ignored in this stub, whereas
        /// AutoCAD locks with the requested mode.
        /// </summary>
        public DocumentLock LockDocument(DocumentLockMode lockMode, string cmdName, string reason, bool isApplyToXref) => new DocumentLock(this);

        /// <summary>Queues the text as typed input: each Chr(3) is a cancel, a CR, LF or space ends
        /// a line. The host reads queued lines before its own input.</summary>
        public void SendStringToExecute(string command, bool activate, bool wrapUpInactiveDoc, bool echoCommand) =>
            CommandLine.Queue(command);

        public void PushDbmod() => dbmod++;
        public void PopDbmod() { if (dbmod > 0) dbmod--; }

        public void CloseAndDiscard() => Application.DocumentManager.Close(this);
        public void CloseAndSave(string fileName) { Database.SaveAs(fileName, DwgVersion.Current); Application.DocumentManager.Close(this); }
    }

    /// <summary>The open documents; the host opens, activates and closes them and raises the events.</summary>
    public partial class DocumentCollection : IEnumerable
    {
        private readonly List<Document> docs = new List<Document>();
        private Document active;
        /// <summary>Setting either one activates that document (with its events).</summary>
        public Document MdiActiveDocument { get => active; set { if (value != null && value != active) Activate(value); else active = value; } }
        public Document CurrentDocument { get => active; set => MdiActiveDocument = value; }
        public int Count => docs.Count;
        public IEnumerator GetEnumerator() => docs.ToList().GetEnumerator();

        public event DocumentCollectionEventHandler DocumentCreated;
        public event DocumentCollectionEventHandler DocumentToBeActivated;
        public event DocumentCollectionEventHandler DocumentActivated;
        public event DocumentCollectionEventHandler DocumentBecameCurrent;
        public event DocumentCollectionEventHandler DocumentToBeDestroyed;
        public event DocumentDestroyedEventHandler DocumentDestroyed;

        public Document GetDocument(Database db) => docs.FirstOrDefault(d => d.Database == db);

        /// <summary>A new document on a drawing file, or on a new drawing when the name is empty;
        /// it becomes the active one.</summary>
        public Document Open(string fileName, bool forReadOnly)
        {
            var db = new Database(true, false);
            if (!string.IsNullOrEmpty(fileName)) db.ReadDwgFile(fileName, FileShare.Read, true, "");
            var doc = new Document(db, string.IsNullOrEmpty(fileName) ? "Drawing" + (docs.Count + 1) + ".dwg" : Path.GetFullPath(fileName));
            docs.Add(doc);
            if (Application.EventsStarted) Announce(doc);
            else active = doc;
            return doc;
        }

        public Document Open(string fileName) => Open(fileName, false);
        /// <summary>
        /// The template name is ignored in this stub, and an empty drawing is always created,
        /// unlike AutoCAD, which starts the new drawing from the template.
        /// </summary>
        public Document Add(string templateFileName) => Open(null, false);

        /// <summary>As in AutoCAD, the new document is already the current one while DocumentCreated runs.</summary>
        internal void Announce(Document doc)
        {
            if (active != null && active != doc) RaiseToBeDeactivated(active);
            active = doc;
            DocumentCreated?.Invoke(this, new DocumentCollectionEventArgs(doc));
            Activate(doc);
        }

        internal void Activate(Document doc)
        {
            if (MdiActiveDocument != null && MdiActiveDocument != doc) RaiseToBeDeactivated(MdiActiveDocument);
            DocumentToBeActivated?.Invoke(this, new DocumentCollectionEventArgs(doc));
            active = doc;
            DocumentActivated?.Invoke(this, new DocumentCollectionEventArgs(doc));
            DocumentBecameCurrent?.Invoke(this, new DocumentCollectionEventArgs(doc));
        }

        internal void Close(Document doc)
        {
            DocumentToBeDestroyed?.Invoke(this, new DocumentCollectionEventArgs(doc));
            docs.Remove(doc);
            DocumentDestroyed?.Invoke(this, new DocumentDestroyedEventArgs(doc.Name));
            if (MdiActiveDocument == doc)
            {
                MdiActiveDocument = null;
                if (docs.Count > 0) Activate(docs[docs.Count - 1]);
            }
        }
    }

    /// <summary>The application (also under ApplicationServices.Core, as in AutoCAD).</summary>
    public static partial class Application
    {
        public static DocumentCollection DocumentManager => Core.Application.DocumentManager;
        public static object GetSystemVariable(string name) => Core.Application.GetSystemVariable(name);
        public static void SetSystemVariable(string name, object value) => Core.Application.SetSystemVariable(name, value);
        public static System.Windows.Forms.DialogResult ShowModalDialog(System.Windows.Forms.Form formToShow) => formToShow.ShowDialog();
        public static System.Windows.Forms.DialogResult ShowModalDialog(System.Windows.Forms.IWin32Window owner, System.Windows.Forms.Form formToShow) => formToShow.ShowDialog(owner);
        public static void ShowModelessDialog(System.Windows.Forms.Form formToShow) => formToShow.Show();
        public static void ShowModelessDialog(System.Windows.Forms.IWin32Window owner, System.Windows.Forms.Form formToShow) => formToShow.Show(owner);
        /// <summary>
        /// The message goes to the command line output between asterisks, not to a modal message
        /// box as in AutoCAD.
        /// </summary>
        public static void ShowAlertDialog(string message) => CommandLine.Write("** " + message + " **\n");

        /// <summary>There is no drawing window to drop onto, so the drag ends without a drop.</summary>
        public static System.Windows.Forms.DragDropEffects DoDragDrop(object source, object data, System.Windows.Forms.DragDropEffects allowedEffects, Windows.DropTarget target) =>
            System.Windows.Forms.DragDropEffects.None;

        internal static bool EventsStarted;
    }
}

namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static partial class Application
    {
        public static DocumentCollection DocumentManager { get; } = new DocumentCollection();

        internal static readonly Dictionary<string, object> variables = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
        {
            { "CVPORT", (short)2 },      // model space's viewport
            { "CMDECHO", (short)1 },
            { "FILEDIA", (short)1 },
            { "OSMODE", (short)0 },
            { "PICKAUTO", (short)1 },
            { "PICKADD", (short)2 },     // a pick adds to the selection
            { "HQGEOM", (short)1 },
            { "LINESMOOTHING", (short)0 },
            { "GRIDUNIT", new Point2d(10, 10) },
            { "SNAPUNIT", new Point2d(10, 10) },
        };

        /// <summary>INSBASE and LTSCALE are the active drawing's own; the others are the application's.</summary>
        public static object GetSystemVariable(string name)
        {
            var db = DocumentManager.MdiActiveDocument?.Database;
            if (string.Equals(name, "INSBASE", StringComparison.OrdinalIgnoreCase) && db != null) return db.Insbase;
            if (string.Equals(name, "LTSCALE", StringComparison.OrdinalIgnoreCase) && db != null) return db.Ltscale;
            if (string.Equals(name, "DWGNAME", StringComparison.OrdinalIgnoreCase)) return Path.GetFileName(DocumentManager.MdiActiveDocument?.Name ?? "");
            if (string.Equals(name, "DWGPREFIX", StringComparison.OrdinalIgnoreCase)) return (Path.GetDirectoryName(DocumentManager.MdiActiveDocument?.Name ?? "") ?? "") + Path.DirectorySeparatorChar;
            if (string.Equals(name, "BLOCKEDITOR", StringComparison.OrdinalIgnoreCase)) return BlockEditor.Variable;
            if (string.Equals(name, "CMDACTIVE", StringComparison.OrdinalIgnoreCase)) return (short)(string.IsNullOrEmpty(DocumentManager.MdiActiveDocument?.CommandInProgress) ? 0 : 1);
            if (variables.TryGetValue(name, out var v)) return v;
            // An unknown name throws ArgumentException here, whereas AutoCAD throws its own
            // runtime exception with an invalid-input status.
            throw new ArgumentException("Unknown system variable " + name);
        }

        public static void SetSystemVariable(string name, object value)
        {
            var db = DocumentManager.MdiActiveDocument?.Database;
            if (string.Equals(name, "INSBASE", StringComparison.OrdinalIgnoreCase) && db != null) { db.Insbase = (Point3d)value; return; }
            if (string.Equals(name, "LTSCALE", StringComparison.OrdinalIgnoreCase) && db != null) { db.Ltscale = Convert.ToDouble(value); return; }
            if (!variables.ContainsKey(name)) throw new ArgumentException("Unknown system variable " + name);
            // Any value is stored as given, with no check of type or range, unlike AutoCAD, which
            // rejects a value of the wrong type or out of range.
            variables[name] = value;
        }
    }
}
