// Host example for the VEST libraries: it does the part of the SolidWorks add-in that is not in
// the repo. It makes the stand-in SolidWorks application with a part (new, or opened from a file
// in the stand-in's text format), loads the given assemblies, makes the project's classes by their
// ProgIds as the add-in's CreateObject did, and runs typed lines:
//   new NAME PROGID [ARGS...]  make the class with that ProgId (or full name) as NAME; the add-in
//                              gives $app, $doc and an access code to the classes that take them
//   call NAME METHOD ARGS...   call a public method (set_FIELD VALUE sets a public field); ARGS are $app, $doc, $NAME, $result (what
//                              the last call returned), nothing, "text", numbers, a feature by its name
//   part | open FILE | save FILE | tree     new part, open, save, print the feature tree
//   select FEATURE             select a feature of the part, as a pick in the graphics area
//   ray X Y Z DX DY DZ         pick the face a ray meets, where it meets it (metres)
//   collect NAME FEATURE...    the features (or $objects) as a Collection named NAME, as the add-in
//                              hands on the cavities picked in its browser; an array argument takes it
//   set, click, choose, dblclick           drive the open dialog (../../AutoCAD/Host/Dialogs.cs, shared
//                              with the AutoCAD host), also while a modal dialog is up
// Message boxes the code shows are printed and answered with their default button.
// Start: mono VestHost.exe --load A.dll [--load B.dll] [part.txt] < session.txt
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using SolidWorks.Interop.sldworks;

namespace VestHost
{
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args) => Run(args, Console.In, Console.Out);

        public static int Run(string[] args, TextReader input, TextWriter output)
        {
            var app = new SldWorks();
            var objects = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase) { ["app"] = app };
            string partPath = null;
            // Like an add-in host: an assembly a plug-in asks for in another version is the one
            // beside the plug-ins.
            var folders = new List<string>();
            AppDomain.CurrentDomain.AssemblyResolve += (s, e) =>
            {
                var file = folders.Select(d => Path.Combine(d, new AssemblyName(e.Name).Name + ".dll")).FirstOrDefault(File.Exists);
                return file == null ? null : Assembly.LoadFrom(file);
            };
            for (int i = 0; i < args.Length; i++)
            {
                if (args[i] == "--load") { folders.Add(Path.GetDirectoryName(Path.GetFullPath(args[++i]))); Assembly.LoadFrom(args[i]); }
                else partPath = args[i];
            }
            Open(app, partPath, output);
            Action<string> run = line =>
            {
                var words = Regex.Matches(line, "\"[^\"]*\"|\\S+").Cast<Match>().Select(m => m.Value).ToList();
                if (words.Count == 0 || words[0].StartsWith("#")) return;
                try
                {
                    objects["doc"] = app.ActiveDoc;
                    Execute(app, objects, words, output);
                    Application.DoEvents();
                }
                catch (Exception ex)
                {
                    if (ex is TargetInvocationException) ex = ex.InnerException;
                    output.WriteLine("error: " + ex.GetType().Name + ": " + ex.Message);
                }
            };
            // Message boxes are printed and answered; a modal dialog reads the typed lines while it is up.
            HostDialogs.Dialogs.Attach(input.ReadLine, output, run);
            string typed;
            while ((typed = input.ReadLine()) != null)
                if (!HostDialogs.Dialogs.Execute(typed)) run(typed);
            // The add-in unloads: dialogs still open are closed.
            foreach (var form in Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToList()) form.Close();
            return 0;
        }

        static void Execute(SldWorks app, Dictionary<string, object> objects, List<string> words, TextWriter output)
        {
            switch (words[0].ToLowerInvariant())
            {
                case "part": Open(app, null, output); break;
                case "open": Open(app, words[1], output); break;
                case "save":
                    ((ModelDoc2)app.ActiveDoc).SaveAs3(words[1], 0, 0);
                    output.WriteLine("saved " + words[1]);
                    break;
                case "tree":
                    for (var f = (Feature)((ModelDoc2)app.ActiveDoc).FirstFeature(); f != null; f = (Feature)f.GetNextFeature())
                        PrintFeature(f, 0, output);
                    break;
                case "new":
                    objects[words[1]] = CreateObject(words[2], objects, words.Skip(3).ToList());
                    output.WriteLine(words[1] + " = " + words[2]);
                    break;
                case "call": Call(objects, objects[words[1]], words[2], words.Skip(3).ToList(), output); break;
                case "select":
                    bool selected = ((ModelDoc2)app.ActiveDoc).Extension.SelectByID2(words[1], "", 0, 0, 0, false, 0, null, 0);
                    output.WriteLine((selected ? "selected " : "no feature ") + words[1]);
                    break;
                case "ray":
                    var ray = words.Skip(1).Select(w => double.Parse(w, CultureInfo.InvariantCulture)).ToArray();
                    bool hit = ((ModelDoc2)app.ActiveDoc).Extension.SelectByRay(ray[0], ray[1], ray[2], ray[3], ray[4], ray[5], 0.001, 2, false, 0, 0);
                    output.WriteLine(hit ? "picked a face" : "no face");
                    break;
                case "collect":
                    var features = new Microsoft.VisualBasic.Collection();
                    foreach (var name in words.Skip(2)) features.Add(name.StartsWith("$") ? objects[name.Substring(1)] : ((ModelDoc2)app.ActiveDoc).FeatureByName(name));
                    objects[words[1]] = features;
                    break;
                default: output.WriteLine("unknown command: " + words[0]); break;
            }
        }

        static void Open(SldWorks app, string path, TextWriter output)
        {
            int errors = 0, warnings = 0;
            var doc = path == null ? (ModelDoc2)app.NewPart() : app.OpenDoc6(path, 1, 0, "", ref errors, ref warnings);
            output.WriteLine(doc == null ? "cannot open " + path : "part " + doc.GetTitle());
        }

        static void PrintFeature(Feature feature, int depth, TextWriter output)
        {
            output.WriteLine(new string(' ', depth * 2) + feature.GetTypeName() + " " + feature.Name);
            for (var sub = (Feature)feature.GetFirstSubFeature(); sub != null; sub = (Feature)sub.GetNextSubFeature())
                PrintFeature(sub, depth + 1, output);
        }

        /// <summary>What CreateObject does with a ProgId: the loaded class whose ProgId attribute or full name it is.</summary>
        public static object CreateObject(string progId, Dictionary<string, object> objects, List<string> words)
        {
            var type = AppDomain.CurrentDomain.GetAssemblies().SelectMany(LoadableTypes).FirstOrDefault(t =>
                t.FullName == progId || t.GetCustomAttributes(typeof(System.Runtime.InteropServices.ProgIdAttribute), false)
                    .Cast<System.Runtime.InteropServices.ProgIdAttribute>().Any(a => a.Value == progId));
            if (type == null) throw new TypeLoadException("Cannot create ActiveX component " + progId);
            var parameters = type.GetConstructors().First(c => c.GetParameters().Length == words.Count).GetParameters();
            return Activator.CreateInstance(type, words.Select((w, i) => Argument(objects, w, parameters[i].ParameterType.IsByRef ? parameters[i].ParameterType.GetElementType() : parameters[i].ParameterType)).ToArray());
        }

        static IEnumerable<Type> LoadableTypes(Assembly assembly)
        {
            try { return assembly.GetTypes(); }
            catch (ReflectionTypeLoadException ex) { return ex.Types.Where(t => t != null); }
        }

        static void Call(Dictionary<string, object> objects, object target, string name, List<string> words, TextWriter output)
        {
            var method = target.GetType().GetMethods().FirstOrDefault(m => m.Name.Equals(name, StringComparison.OrdinalIgnoreCase) && m.GetParameters().Length == words.Count);
            var field = method == null && name.StartsWith("set_") ? target.GetType().GetField(name.Substring(4)) : null;
            if (field != null)
            {
                // A public field is set as a property would be.
                field.SetValue(target, Argument(objects, words[0], field.FieldType));
                return;
            }
            if (method == null) throw new MissingMethodException(target.GetType().FullName, name);
            var parameters = method.GetParameters();
            var values = new object[words.Count];
            for (int i = 0; i < words.Count; i++)
                values[i] = Argument(objects, words[i], parameters[i].ParameterType.IsByRef ? parameters[i].ParameterType.GetElementType() : parameters[i].ParameterType);
            var result = method.Invoke(target, values);
            objects["result"] = result;
            output.WriteLine(method.Name + " -> " + Show(result));
            for (int i = 0; i < parameters.Length; i++)
                if (parameters[i].ParameterType.IsByRef && !(values[i] is SldWorks) && !(values[i] is ModelDoc2))
                    output.WriteLine("  " + parameters[i].Name + " = " + Show(values[i]));
        }

        static object Argument(Dictionary<string, object> objects, string word, Type type)
        {
            if (word == "nothing") return null;
            if (word.StartsWith("$") && type.IsArray && objects[word.Substring(1)] is Microsoft.VisualBasic.Collection items)
            {
                var array = Array.CreateInstance(type.GetElementType(), items.Count);
                items.Cast<object>().ToArray().CopyTo(array, 0);
                return array;
            }
            if (word.StartsWith("$")) return objects[word.Substring(1)];
            if (word.StartsWith("\"")) word = word.Trim('"');
            if (type.IsEnum) return Enum.Parse(type, word, true);
            if (type == typeof(object)) return word;
            if (type == typeof(Feature)) return ((ModelDoc2)objects["doc"]).FeatureByName(word);
            return Convert.ChangeType(word, type, CultureInfo.InvariantCulture);
        }

        static string Show(object value) => value == null ? "(nothing)" : Convert.ToString(value, CultureInfo.InvariantCulture);
    }
}
