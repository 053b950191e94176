// The host program of the AutoCAD stand-in: the start of every HyDrawCAD command. It loads plug-in
// assemblies the way NETLOAD does, opens a drawing and raises the document events, then reads typed
// lines (stdin or --script file): a command name runs that command, the following lines answer its
// prompts; OPEN <file>, SAVE [file], PICK <handles> (the pickfirst set) and QUIT are its own lines,
// as are set, click, choose and dblclick on the open dialog, form or palette (Dialogs.cs, which also prints message boxes),
// AutoCAD's MOVE, COPY, ERASE and LINE (BuiltIns.cs),
// as are ZOOM (no view: a no-op), the block editor's BEDIT, -BEDIT, BCLOSE, BSAVE (BlockEditor.cs) and AutoLISP lines (Lisp.cs).
//   mono AcadHost.exe --load A.dll [--load B.dll] [--script session.txt] [drawing]
// Not Autodesk's code.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace AcadHost
{
    public sealed class Host
    {
        private sealed class Command
        {
            internal MethodInfo Method;
            internal CommandFlags Flags;
        }

        private readonly Dictionary<string, Command> commands = new Dictionary<string, Command>(StringComparer.OrdinalIgnoreCase);
        private readonly Dictionary<Tuple<Document, Type>, object> instances = new Dictionary<Tuple<Document, Type>, object>();
        private readonly List<IExtensionApplication> applications = new List<IExtensionApplication>();
        private bool quit;

        public Host(TextReader input, TextWriter output)
        {
            CommandLine.In = input;
            CommandLine.Out = output;
            CommandLine.Transparent = RunTransparent;
        }

        /// <summary>A typed line for an open dialog (text queued for the command line waits until it closes).</summary>
        private static string ReadTyped()
        {
            var line = CommandLine.In.ReadLine();
            CommandLine.Out.WriteLine(line ?? "");
            return line?.Trim();
        }

        public static int Main(string[] args)
        {
            // AutoCAD's program is native, so a plug-in sees no entry assembly and its
            // My.Application.Info.DirectoryPath (where it looks for its own files) is its own folder.
            // The host runs likewise, in a domain with no entry assembly.
            var domain = AppDomain.CreateDomain("AutoCAD", null, AppDomain.CurrentDomain.SetupInformation);
            domain.SetData("args", args);
            domain.DoCallBack(Session);
            return 0;
        }

        private static void Session()
        {
            var args = (string[])AppDomain.CurrentDomain.GetData("args");
            var loads = new List<string>();
            string script = null, drawing = null;
            for (int i = 0; i < args.Length; i++)
            {
                if (args[i] == "--load" && i + 1 < args.Length) loads.Add(args[++i]);
                else if (args[i] == "--script" && i + 1 < args.Length) script = args[++i];
                else drawing = args[i];
            }
            using (var input = script == null ? Console.In : File.OpenText(script))
            {
                var host = new Host(input, Console.Out);
                // Message boxes print; while a modal dialog is up its typed lines are read in it.
                HostDialogs.Dialogs.Attach(ReadTyped, Console.Out, line => CommandLine.Write("The dialog \"" + System.Windows.Forms.Application.OpenForms.Cast<System.Windows.Forms.Form>().Last(f => f.Modal).Text + "\" is open: type set, click, choose or dblclick lines.\n"));
                host.Start(loads, drawing);
                host.Run();
                host.Stop();
            }
        }

        /// <summary>Makes the first document, loads the plug-ins, then announces the document.</summary>
        public void Start(IEnumerable<string> assemblies, string drawing)
        {
            CommandLine.Clear();
            Document doc;
            try { doc = Application.DocumentManager.Open(drawing, false); }
            catch (System.Exception e)
            {
                CommandLine.Write("Cannot open " + drawing + ": " + e.Message + "\n");
                doc = Application.DocumentManager.Open(null, false);
            }
            // The .NET Framework under AutoCAD opens any number of connections to a service on this machine (loopback);
            // Mono allows two per address, and the plug-ins leave their service clients to the collector.
            System.Net.ServicePointManager.DefaultConnectionLimit = int.MaxValue;
            Register(new[] { typeof(BuiltIns) }); // AutoCAD's own MOVE, COPY, ERASE, LINE
            foreach (var path in assemblies) Load(path);
            Autodesk.AutoCAD.ApplicationServices.Application.EventsStarted = true;
            Application.DocumentManager.Announce(doc);
        }

        /// <summary>Like NETLOAD: runs each IExtensionApplication.Initialize and registers every
        /// CommandMethod under its global name with its flags.</summary>
        public void Load(string path)
        {
            var assembly = Assembly.LoadFrom(Path.GetFullPath(path));
            Type[] types;
            try { types = assembly.GetTypes(); }
            catch (ReflectionTypeLoadException e)
            {
                types = e.Types.Where(t => t != null).ToArray();
                foreach (var le in e.LoaderExceptions.Take(3)) CommandLine.Write("Load warning: " + le.Message + "\n");
            }
            // A type whose fields need an assembly this machine lacks (WPF under Mono) is left out, with its commands.
            types = types.Where(t => { try { return typeof(IExtensionApplication).IsAssignableFrom(t) || t.GetMethods() != null; } catch (TypeLoadException e) { CommandLine.Write("Load warning: " + e.Message + "\n"); return false; } }).ToArray();
            foreach (var type in types.Where(t => typeof(IExtensionApplication).IsAssignableFrom(t) && !t.IsAbstract && !t.IsInterface))
            {
                var app = (IExtensionApplication)Activator.CreateInstance(type);
                try { app.Initialize(); applications.Add(app); }
                catch (System.Exception e) { CommandLine.Write("Initialize of " + type.FullName + " failed: " + e.Message + "\n"); }
            }
            Register(types);
        }

        /// <summary>Registers every CommandMethod of the types under its global name with its flags.</summary>
        private void Register(IEnumerable<Type> types)
        {
            foreach (var type in types)
                foreach (var method in type.GetMethods(BindingFlags.Public | BindingFlags.Static | BindingFlags.Instance | BindingFlags.DeclaredOnly))
                    foreach (CommandMethodAttribute a in method.GetCustomAttributes(typeof(CommandMethodAttribute), false))
                    {
                        if (commands.ContainsKey(a.GlobalName)) { CommandLine.Write("Command " + a.GlobalName + " is already defined; kept the first.\n"); continue; }
                        commands[a.GlobalName] = new Command { Method = method, Flags = a.Flags };
                    }
        }

        /// <summary>Reads command lines until the end of the input or QUIT.</summary>
        public void Run()
        {
            while (!quit)
            {
                CommandLine.Write("Command: ");
                var line = CommandLine.ReadLine();
                if (line == null) break;
                Execute(line);
            }
        }

        public void Stop()
        {
            foreach (var app in applications) app.Terminate();
            applications.Clear();
        }

        public void Execute(string line)
        {
            if (line.Length == 0) return;
            if (line == CommandLine.Cancel) { CommandLine.Write("*Cancel*\n"); return; }
            if (line.StartsWith("(")) { Lisp.Evaluate(line, Execute); return; }
            if (HostDialogs.Dialogs.Execute(line)) return;
            var name = line.Split(' ')[0].TrimStart('\'');
            var rest = line.Length > name.Length ? line.Substring(line.IndexOf(' ') + 1).Trim() : "";
            name = name.TrimStart('_', '.'); // English, built-in
            var doc = Application.DocumentManager.MdiActiveDocument;
            switch (name.ToUpperInvariant())
            {
                case "QUIT":
                    quit = true;
                    return;
                case "OPEN":
                    var open = rest.Length > 0 ? rest : CommandLine.ReadAnswer("Enter name of drawing to open: ");
                    if (string.IsNullOrEmpty(open) || open == CommandLine.Cancel) return;
                    try { Application.DocumentManager.Open(open, false); CommandLine.Write("Opened " + open + "\n"); }
                    catch (System.Exception e) { CommandLine.Write("Cannot open " + open + ": " + e.Message + "\n"); }
                    return;
                case "SAVE":
                    var save = rest.Length > 0 ? rest : doc.Name;
                    doc.Database.SaveAs(save, DwgVersion.Current);
                    doc.Name = Path.GetFullPath(save);
                    CommandLine.Write("Saved " + save + "\n");
                    return;
                case "ZOOM": // no view to zoom: the option is taken and nothing changes
                    if (rest.Length == 0) CommandLine.ReadAnswer("Zoom option: ");
                    return;
                case "BEDIT": case "-BEDIT": case "BCLOSE": case "BSAVE":
                    BlockEditor.Command(name.ToUpperInvariant(), rest, doc);
                    return;
                case "PICK":
                    var ids = rest.Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries)
                        .Select(h => doc.Database.AllObjects.FirstOrDefault(o => o.Handle.ToString().Equals(h, StringComparison.OrdinalIgnoreCase)))
                        .Where(o => o is Entity && !o.IsErased).Select(o => o.ObjectId).ToArray();
                    doc.Editor.Pick(ids);
                    CommandLine.Write(ids.Length + " picked\n");
                    doc.Editor.RaiseQuiescent(); // the pick done, the editor waits for a command again
                    return;
            }
            if (!commands.TryGetValue(name, out var command))
            {
                CommandLine.Write("Unknown command \"" + name.ToUpperInvariant() + "\".  Press F1 for help.\n");
                return;
            }
            RunCommand(name, command, doc);
        }

        private bool RunTransparent(string name)
        {
            if (!commands.TryGetValue(name, out var command) || (command.Flags & CommandFlags.Transparent) == 0) return false;
            RunCommand(name, command, Application.DocumentManager.MdiActiveDocument);
            return true;
        }

        /// <summary>Raises CommandWillStart, runs the method on the document's instance of its class
        /// (made on first use), and ends with CommandEnded, CommandCancelled or CommandFailed.</summary>
        private void RunCommand(string name, Command command, Document doc)
        {
            if ((command.Flags & CommandFlags.UsePickSet) == 0) doc.Editor.SetImpliedSelection((ObjectId[])null);
            var outer = doc.CommandInProgress;
            doc.CommandInProgress = name.ToUpperInvariant();
            CommandLine.Cancelled = false;
            doc.RaiseCommand("WillStart", name);
            var ending = "Ended";
            var docLock = (command.Flags & CommandFlags.Session) == 0 ? doc.LockDocument() : null;
            try
            {
                object target = null;
                if (!command.Method.IsStatic)
                {
                    var key = Tuple.Create(doc, command.Method.DeclaringType);
                    if (!instances.TryGetValue(key, out target)) instances[key] = target = Activator.CreateInstance(command.Method.DeclaringType);
                }
                command.Method.Invoke(target, null);
                if (CommandLine.Cancelled) ending = "Cancelled";
            }
            catch (TargetInvocationException e)
            {
                CommandLine.Write("Error in command " + name.ToUpperInvariant() + ": " + e.InnerException.Message + "\n");
                ending = "Failed";
            }
            finally
            {
                docLock?.Dispose();
                doc.CommandInProgress = outer;
            }
            doc.RaiseCommand(ending, name);
            doc.Editor.RaiseQuiescent();
        }
    }
}
