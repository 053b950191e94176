// Stand-in for AutoCAD's command line: typed lines come from the input the host hands in (after any
// text queued by SendStringToExecute); prompts and messages go to the host's output. Not Autodesk's
// code.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("AcadHost")]

namespace Autodesk.AutoCAD.ApplicationServices
{
    internal static partial class CommandLine
    {
        internal static TextReader In = TextReader.Null;
        internal static TextWriter Out = Console.Out;
        private static readonly Queue<string> queued = new Queue<string>();
        private static readonly StringBuilder partial = new StringBuilder();
        internal const string Cancel = "^C";

        /// <summary>Set when a prompt of the running command was cancelled.</summary>
        internal static bool Cancelled;

        /// <summary>Runs a transparent command typed at a prompt as 'NAME; set by the host.</summary>
        internal static Func<string, bool> Transparent = name => false;

        internal static void Queue(string text)
        {
            foreach (char c in text)
            {
                if (c == '\x03') { Flush(); queued.Enqueue(Cancel); }
                else if (TakeLisp(c)) { }
                else if (c == '\r' || c == '\n' || c == ' ') { queued.Enqueue(partial.ToString()); partial.Clear(); }
                else partial.Append(c);
            }
        }

        private static void Flush() { if (partial.Length > 0) { queued.Enqueue(partial.ToString()); partial.Clear(); } }

        /// <summary>Drops what an earlier session queued; a new session starts with an empty command line.</summary>
        internal static void Clear() { queued.Clear(); partial.Clear(); }

        internal static bool HasQueued => queued.Count > 0 || partial.Length > 0;

        /// <summary>The next typed line, echoed after the prompt; null at the end of the input.</summary>
        internal static string ReadLine()
        {
            Flush();
            var line = queued.Count > 0 ? queued.Dequeue() : In.ReadLine();
            Out.WriteLine(line ?? "");
            return line?.Trim();
        }

        /// <summary>An answer to a prompt; 'NAME runs that transparent command and asks again.</summary>
        internal static string ReadAnswer(string prompt)
        {
            while (true)
            {
                Write(prompt);
                var line = ReadLine();
                if (line != null && line.StartsWith("'") && Transparent(line.Substring(1))) continue;
                return line;
            }
        }

        internal static void Write(string text) { Out.Write(text.Replace("\n", Environment.NewLine)); Out.Flush(); }
    }
}
