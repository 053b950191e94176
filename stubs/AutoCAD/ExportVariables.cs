// Stand-in additions for 004 DrameTix and 040 HyDrawCAD_ManifoldInterface (the export to MDTools). Not Autodesk's code.
namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static partial class Application
    {
        /// <summary>LWDISPLAY (lineweights shown or not), which the cavity browser switches while it highlights nets.</summary>
        [System.Runtime.CompilerServices.ModuleInitializer]
        internal static void AddExportVariables() => variables["LWDISPLAY"] = (short)0;
    }
}

namespace System.Runtime.CompilerServices
{
    /// <summary>The compiler's marker for a method run when the assembly loads (not in .NET Framework 4.8).</summary>
    [AttributeUsage(AttributeTargets.Method, Inherited = false)]
    internal sealed class ModuleInitializerAttribute : Attribute { }
}
