// Stand-in for AutoCAD .NET API members the title block dialogs (020), the port-name editor (071)
// and 036's symbol previews use: the application's preferences (files, model background colour), a
// drawing's name state, fields, a layer's linetype, the result-buffer enumerator and graphics refresh.
// Not Autodesk's code.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.ApplicationServices
{
    /// <summary>The application's file preferences (AutoCAD hands them out as a COM object).</summary>
    public class PreferencesFiles
    {
        public string TemplateDwgPath { get; set; } = "";
    }

    /// <summary>The application's display preferences.</summary>
    public class PreferencesDisplay
    {
        /// <summary>Model space background as an OLE colour (black).</summary>
        public uint GraphicsWinModelBackgrndColor { get; set; }
    }

    public class Preferences
    {
        public PreferencesFiles Files { get; } = new PreferencesFiles();
        public PreferencesDisplay Display { get; } = new PreferencesDisplay();
    }

    public static partial class Application
    {
        public static object Preferences { get; } = new Preferences();
    }

    public partial class Document
    {
        /// <summary>True once the drawing has a file of its own (opened from or saved to one).</summary>
        public bool IsNamedDrawing => !string.IsNullOrEmpty(Database.Filename);
    }
}

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database
    {
        public string OriginalFileName => Filename;
    }

    public abstract partial class DBObject
    {
        /// <summary>The stand-in has no field objects, so no object holds one.</summary>
        public bool HasFields => false;
    }

    public abstract partial class Entity
    {
        /// <summary>There is no display to refresh; the entity counts as modified.</summary>
        public void RecordGraphicsModified(bool setModified) { if (setModified) Modifying(); }
    }

    public partial class LayerTableRecord
    {
        private ObjectId linetypeId;
        /// <summary>The layer's linetype; Continuous until one is set.</summary>
        public ObjectId LinetypeObjectId
        {
            get
            {
                if (!linetypeId.IsNull) return linetypeId;
                var table = Database?.Get<LinetypeTable>(Database.LinetypeTableId);
                return table != null && table.Has("Continuous") ? table["Continuous"] : ObjectId.Null;
            }
            set { Modifying(); linetypeId = value; }
        }
    }

    public sealed class ResultBufferEnumerator : System.Collections.IEnumerator
    {
        private readonly List<TypedValue> values;
        private int index = -1;
        internal ResultBufferEnumerator(List<TypedValue> values) { this.values = values; }
        public TypedValue Current => values[index];
        object System.Collections.IEnumerator.Current => Current;
        public bool MoveNext() => ++index < values.Count;
        public void Reset() => index = -1;
    }
}
