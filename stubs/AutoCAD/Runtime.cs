// Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.Runtime): command registration attributes,
// the extension-application interface and the runtime exception. Not Autodesk's code.
using System;

namespace Autodesk.AutoCAD.Runtime
{
    [Flags]
    public enum CommandFlags
    {
        Modal = 0,
        Transparent = 1,
        UsePickSet = 2,
        Session = 0x200000,
    }

    /// <summary>Marks a method as a command; the host registers it under GlobalName.</summary>
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class CommandMethodAttribute : Attribute
    {
        public string GlobalName { get; }
        public CommandFlags Flags { get; }
        public CommandMethodAttribute(string globalName) : this(globalName, CommandFlags.Modal) { }
        public CommandMethodAttribute(string globalName, CommandFlags flags) { GlobalName = globalName; Flags = flags; }
    }

    /// <summary>Initialize runs when the host loads the assembly; Terminate when the host ends.</summary>
    public interface IExtensionApplication
    {
        void Initialize();
        void Terminate();
    }

    public enum ErrorStatus
    {
        OK = 0,
        NullObjectId,
        InvalidInput,
        KeyNotFound,
        WasErased,
        NotOpenForWrite,
        DuplicateKey,
        FileNotFound,
        BadDwgFile,
        NoActiveTransactions,
        WrongDatabase,
        UserBreak,
        UnknownHandle,
        OnLockedLayer,
    }

    public class Exception : System.Exception
    {
        public ErrorStatus ErrorStatus { get; }
        public Exception(ErrorStatus status) : base(status.ToString()) { ErrorStatus = status; }
        public Exception(ErrorStatus status, string message) : base(message) { ErrorStatus = status; }
    }
}
