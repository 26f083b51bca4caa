// Stand-in for the Teigha drawing SDK (see Database.cs): runtime services and class information.
using System;

namespace Teigha.Runtime
{
    public class RXObject : IDisposable
    {
        /// <summary>Objects live as long as their database; disposing a wrapper only closes it.</summary>
        public virtual void Dispose()
        {
        }
    }

    public sealed class RXClass
    {
        internal RXClass(string name, string dxfName) { Name = name; DxfName = dxfName; }
        public string Name { get; }
        public string DxfName { get; }
    }

    /// <summary>
    /// The SDK's runtime. The stand-in does no licensing: activation takes the strings it is given
    /// and checks nothing, since it holds none of the SDK's own code.
    /// </summary>
    public class Services : RXObject
    {
        public static void odActivate(string userInfo, string userSignature)
        {
        }
    }

    public static class SystemObjects
    {
        public static DynamicLinker DynamicLinker { get; } = new DynamicLinker();
    }

    /// <summary>The stand-in's modules are all built in, so loading one only succeeds.</summary>
    public class DynamicLinker
    {
        public bool LoadApp(string moduleName, bool silent, bool ignoreErrors) => true;
    }

    public enum ErrorStatus
    {
        NullObjectId,
        WasErased,
        KeyNotFound,
        DuplicateRecordName,
        FileNotFound,
        BadDwgFile,
        InvalidInput
    }

    public class Exception : System.Exception
    {
        public Exception(ErrorStatus status, string message = null) : base(message ?? status.ToString()) { ErrorStatus = status; }
        public ErrorStatus ErrorStatus { get; }
    }
}
