// Stand-in for AutoCAD's block editor (commands BEDIT, -BEDIT, BCLOSE, BSAVE; system variable
// BLOCKEDITOR), run as the host's own commands, and for the command line's keeping of a queued
// AutoLISP expression as one line. While a block is open, the drawing's model space shows a copy of
// the block's entities (its own entities are held aside); saving writes what model space then holds
// back into the block definition; closing gives the drawing its own model space again (asking
// Save/Discard only when an object was added, changed or erased since the block was opened or saved).
// Not Autodesk's code.
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.ApplicationServices
{
    internal static class BlockEditor
    {
        private sealed class Session
        {
            internal ObjectId Block;
            internal List<ObjectId> Held;
            internal bool Changed;
            internal ObjectEventHandler Change;
            internal ObjectErasedEventHandler Erase;
        }

        private static readonly Dictionary<Document, Session> sessions = new Dictionary<Document, Session>();

        /// <summary>BLOCKEDITOR: 1 while the active document has a block open.</summary>
        internal static short Variable
        {
            get { var doc = Core.Application.DocumentManager.MdiActiveDocument; return (short)(doc != null && sessions.ContainsKey(doc) ? 1 : 0); }
        }

        /// <summary>Runs BEDIT/-BEDIT (block name), BSAVE or BCLOSE (Save/Discard) typed in the host.</summary>
        internal static void Command(string name, string rest, Document doc)
        {
            sessions.TryGetValue(doc, out var session);
            if (name.EndsWith("BEDIT"))
            {
                var block = rest.Length > 0 ? rest : CommandLine.ReadAnswer("Enter block name: ");
                if (!string.IsNullOrEmpty(block) && block != CommandLine.Cancel) Open(doc, session, block);
                return;
            }
            if (session == null) { CommandLine.Write("The block editor is not open.\n"); return; }
            if (name == "BSAVE") { Save(doc, session); return; }
            if (rest.Length == 0 && !session.Changed) { Close(doc, session); return; }
            var answer = (rest.Length > 0 ? rest : CommandLine.ReadAnswer("Save changes to the block? [Save/Discard] <Save>: "))?.TrimStart('_');
            if (answer == null || answer == CommandLine.Cancel) return;
            bool save = answer.Length == 0 || "SAVE".StartsWith(answer.ToUpperInvariant());
            if (!save && !"DISCARD".StartsWith(answer.ToUpperInvariant())) { CommandLine.Write("Invalid option keyword.\n"); return; }
            if (save) Save(doc, session);
            Close(doc, session);
        }

        private static void Open(Document doc, Session session, string name)
        {
            var db = doc.Database;
            var table = db.Get<BlockTable>(db.BlockTableId);
            if (!table.Has(name) || db.Get<BlockTableRecord>(table[name]).IsLayout) { CommandLine.Write("Block \"" + name + "\" not found.\n"); return; }
            // Opening another block (a nested edit) keeps the open one's changes.
            if (session != null) { Save(doc, session); Close(doc, session); }
            var ms = db.ModelSpaceRecord;
            var opened = sessions[doc] = new Session { Block = table[name], Held = ms.EntityIds.ToList() };
            ms.EntityIds.Clear();
            db.DeepCloneObjects(new ObjectIdCollection(db.Get<BlockTableRecord>(table[name]).Live.ToArray()), ms.ObjectId, new IdMapping(), false);
            opened.Change = (s, e) => opened.Changed = true;
            opened.Erase = (s, e) => opened.Changed = true;
            db.ObjectAppended += opened.Change;
            db.ObjectModified += opened.Change;
            db.ObjectErased += opened.Erase;
        }

        /// <summary>The block definition's entities become a copy of what model space holds.</summary>
        private static void Save(Document doc, Session session)
        {
            var db = doc.Database;
            var block = db.Get<BlockTableRecord>(session.Block);
            foreach (var id in block.Live.ToList()) db.RemoveObject(id.Target);
            block.EntityIds.Clear();
            db.DeepCloneObjects(new ObjectIdCollection(db.ModelSpaceRecord.Live.ToArray()), session.Block, new IdMapping(), false);
            session.Changed = false;
        }

        /// <summary>Drops the editing copy and gives model space its own entities back.</summary>
        private static void Close(Document doc, Session session)
        {
            var ms = doc.Database.ModelSpaceRecord;
            foreach (var id in ms.Live.ToList()) doc.Database.RemoveObject(id.Target);
            ms.EntityIds.Clear();
            ms.EntityIds.AddRange(session.Held);
            doc.Database.ObjectAppended -= session.Change;
            doc.Database.ObjectModified -= session.Change;
            doc.Database.ObjectErased -= session.Erase;
            sessions.Remove(doc);
        }
    }

    internal static partial class CommandLine
    {
        private static int lispDepth;
        private static bool lispQuoted;

        /// <summary>A queued text starting with "(" stays one line, spaces included, up to its
        /// balanced closing parenthesis (parentheses inside quotes don't count).</summary>
        private static bool TakeLisp(char c)
        {
            if (lispDepth == 0 && (c != '(' || partial.Length > 0)) return false;
            partial.Append(c);
            if (c == '"') lispQuoted = !lispQuoted;
            else if (!lispQuoted && c == '(') lispDepth++;
            else if (!lispQuoted && c == ')' && --lispDepth == 0) Flush();
            return true;
        }

        /// <summary>Puts the lines before everything already queued (the answers of a LISP command call).</summary>
        internal static void Push(IEnumerable<string> lines)
        {
            var rest = queued.ToList();
            queued.Clear();
            foreach (var line in lines.Concat(rest)) queued.Enqueue(line);
        }
    }
}
