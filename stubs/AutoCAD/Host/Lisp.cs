// The AutoCAD stand-in host's reading of the AutoLISP lines the plug-ins send (there is no AutoLISP
// interpreter): (command "a" "b" ...) runs "a" as a typed command with the following strings as its
// answers, (princ) does nothing, anything else is an error. Not Autodesk's code.
using System;
using System.Linq;
using System.Text.RegularExpressions;
using Autodesk.AutoCAD.ApplicationServices;

namespace AcadHost
{
    internal static class Lisp
    {
        private const string Form = "\\((?:[^()\"]|\"[^\"]*\")*\\)";

        internal static void Evaluate(string line, Action<string> execute)
        {
            if (Regex.Replace(line, Form, "").Trim().Length > 0) { CommandLine.Write("; error: unsupported AutoLISP: " + line + "\n"); return; }
            foreach (Match form in Regex.Matches(line, Form))
            {
                var words = Regex.Matches(form.Value.Substring(1, form.Value.Length - 2), "\"[^\"]*\"|[^\\s\"]+").Cast<Match>().Select(m => m.Value).ToList();
                if (words.Count == 1 && words[0] == "princ") continue;
                if (words.Count < 2 || words[0] != "command") { CommandLine.Write("; error: unsupported AutoLISP: " + form.Value + "\n"); continue; }
                var args = words.Skip(1).Select(w => w.Trim('"')).ToList();
                CommandLine.Push(args.Skip(1));
                execute(args[0]);
            }
        }
    }
}
