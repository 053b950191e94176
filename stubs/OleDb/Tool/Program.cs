// The build step of the Access engine's stand-in (stubs/OleDb), run under Mono by OleDb.targets:
//   OleDbTool.exe PART.dll DIR...     points the compiled part's System.Data.OleDb type references
//                                     at the stand-in assembly OleDb.StandIn (same type names); DIR:
//                                     the folders of the part's references;
//   OleDbTool.exe FILE.mdb A.sql...   makes the SQLite database FILE.mdb from the scripts, in order.
using System.IO;
using System.Linq;
using Mono.Cecil;
using Mono.Data.Sqlite;

static class Program
{
    static void Main(string[] args)
    {
        if (args[0].EndsWith(".mdb"))
        {
            File.Delete(args[0]);
            using (var connection = new SqliteConnection("Data Source=" + args[0]))
            {
                connection.Open();
                foreach (var script in args.Skip(1))
                    using (var command = new SqliteCommand(File.ReadAllText(script), connection)) command.ExecuteNonQuery();
            }
            return;
        }
        var standIn = new AssemblyNameReference("OleDb.StandIn", new System.Version(0, 0, 0, 0));
        var resolver = new DefaultAssemblyResolver();
        foreach (var folder in args.Skip(1)) resolver.AddSearchDirectory(folder);
        using (var module = ModuleDefinition.ReadModule(args[0], new ReaderParameters { ReadWrite = true, AssemblyResolver = resolver, ReadSymbols = File.Exists(Path.ChangeExtension(args[0], ".pdb")) }))
        {
            var types = module.GetTypeReferences().Where(t => t.Namespace == "System.Data.OleDb" && t.Scope.Name == "System.Data").ToList();
            if (types.Count == 0) return;
            module.AssemblyReferences.Add(standIn);
            foreach (var type in types) type.Scope = standIn;
            module.Write(new WriterParameters { WriteSymbols = module.HasSymbols });
        }
    }
}
