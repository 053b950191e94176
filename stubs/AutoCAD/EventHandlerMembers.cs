// Stand-in for AutoCAD .NET API members the HyDrawCAD event handler (012) uses: the document lock
// event (raised by no command of the stand-in) and the database's opened-for-modify and reappended
// events; the tests of 012 drive document events as the host does. Not Autodesk's code.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("HyDrawCAD.Tests")]
namespace Autodesk.AutoCAD.ApplicationServices
{
    public class DocumentLockModeChangedEventArgs : System.EventArgs
    {
        public Document Document { get; }
        public string GlobalCommandName { get; }
        public bool IsVetoed { get; private set; }
        internal DocumentLockModeChangedEventArgs(Document doc, string name) { Document = doc; GlobalCommandName = name; }
        public void Veto() => IsVetoed = true;
    }

    public delegate void DocumentLockModeChangedEventHandler(object sender, DocumentLockModeChangedEventArgs e);

    public partial class DocumentCollection
    {
        public event DocumentLockModeChangedEventHandler DocumentLockModeChanged;
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database
    {
        /// <summary>Raised as a transaction opens an object for write, before it is changed.</summary>
        public event ObjectEventHandler ObjectOpenedForModify;
        internal void RaiseOpenedForModify(DBObject o) => ObjectOpenedForModify?.Invoke(this, new ObjectEventArgs(o));
        /// <summary>The stand-in has no undo, so no object is ever reappended.</summary>
        public event ObjectEventHandler ObjectReappended { add { } remove { } }
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>Walks a dictionary's entries (those not erased when it was made).</summary>
    public class DbDictionaryEnumerator : System.Collections.IEnumerator
    {
        private readonly System.Collections.Generic.List<DBDictionaryEntry> entries;
        private int index = -1;
        internal DbDictionaryEnumerator(System.Collections.Generic.List<DBDictionaryEntry> entries) { this.entries = entries; }
        public DBDictionaryEntry Current => entries[index];
        object System.Collections.IEnumerator.Current => Current;
        public bool MoveNext() => ++index < entries.Count;
        public void Reset() => index = -1;
    }

    public partial class Database
    {
        /// <summary>The stand-in writes no DXF: the drawing is saved in its own text format under the given name.</summary>
        public void DxfOut(string fileName, int precision, DwgVersion dwgVersion) => SaveAs(fileName, dwgVersion);
    }

    public partial class MText
    {
        private bool useBackgroundColor, backgroundFill;
        private double backgroundScaleFactor = 1.5;
        public bool UseBackgroundColor { get => useBackgroundColor; set { Modifying(); useBackgroundColor = value; } }
        public bool BackgroundFill { get => backgroundFill; set { Modifying(); backgroundFill = value; } }
        public double BackgroundScaleFactor { get => backgroundScaleFactor; set { Modifying(); backgroundScaleFactor = value; } }
    }
}

namespace Autodesk.AutoCAD.Internal
{
    public static partial class Utils
    {
        /// <summary>The stand-in keeps no command-window history: each of the lines asked for is empty.</summary>
        public static System.Collections.Generic.List<string> GetLastCommandLines(int lineCount, bool ignoreNull) =>
            System.Linq.Enumerable.ToList(System.Linq.Enumerable.Repeat("", lineCount));
    }

    public static partial class AcAeUtilities
    {
        /// <summary>The stand-in has no block editor, so no authoring palette to show or hide.</summary>
        public static void ShowAuthorPalette(bool show) { }
    }
}
